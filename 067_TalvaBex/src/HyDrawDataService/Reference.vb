Namespace HyDrawDataService
    
    <System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="ImageData", [Namespace]:="http://schemas.datacontract.org/2004/07/HyDrawDataService")>  _
    Partial Public Class ImageData
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Holds data-contract members from the service that this class does not declare, so they
        ''' are written back out when the object is sent again. NonSerialized keeps it out of
        ''' [Serializable]-style binary serialization, where only the declared fields travel.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' OptionalField lets binary deserialization of a stream that lacks this field still
        ''' succeed. The field is then left at its default: Nothing for strings and arrays, False
        ''' for Booleans, 0 for integers.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private CompTypeField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private DrawingNameField As String
        
        ''' <summary>
        ''' The getter and setter hand over the array reference itself, so a caller that changes the
        ''' bytes changes what every holder of this object sees.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ImageField() As Byte
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private IsNewSymbolsField As Boolean
        
        ''' <summary>
        ''' IsUpdated and IsUserModify follow the same rule as IsNewSymbols; each flag raises its
        ''' own named notification, so a listener can tell which flag changed.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private IsUpdatedField As Boolean
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private IsUserModifyField As Boolean
        
        ''' <summary>
        ''' Integer here, whereas DTOMenuData carries NodeID as a String, so code moving a node
        ''' between the two contracts must convert it.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private NodeIDField As Integer
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private PathField As String
        
        ''' <summary>
        ''' BrowsableAttribute(false) hides the extension data from property grids; its setter
        ''' raises no PropertyChanged, unlike the data members.
        ''' </summary>
        <Global.System.ComponentModel.BrowsableAttribute(false)>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        ''' <summary>
        ''' A DataMember without a Name uses the property name as the element name, so renaming this
        ''' property changes what the serializer reads and writes and breaks matching with the
        ''' service's ImageData contract.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property CompType() As String
            Get
                Return Me.CompTypeField
            End Get
            Set
                ' ReferenceEquals tests identity, not content. Assigning the same string instance
                ' does nothing, and assigning Nothing over Nothing raises nothing. An equal string
                ' that is a different object, such as one read back from a file, still replaces
                ' the field and raises PropertyChanged.
                If (Object.ReferenceEquals(Me.CompTypeField, value) <> true) Then
                    Me.CompTypeField = value
                    Me.RaisePropertyChanged("CompType")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property DrawingName() As String
            Get
                Return Me.DrawingNameField
            End Get
            Set
                If (Object.ReferenceEquals(Me.DrawingNameField, value) <> true) Then
                    Me.DrawingNameField = value
                    Me.RaisePropertyChanged("DrawingName")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' DataContractSerializer writes a byte array as one base64 text element, so the encoded
        ''' message is about a third larger than the raw image bytes.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Image() As Byte()
            Get
                Return Me.ImageField
            End Get
            Set
                ' Because of the identity test, filling the existing array in place and assigning
                ' it again raises no event, while a new array with identical bytes raises one.
                If (Object.ReferenceEquals(Me.ImageField, value) <> true) Then
                    Me.ImageField = value
                    Me.RaisePropertyChanged("Image")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property IsNewSymbols() As Boolean
            Get
                Return Me.IsNewSymbolsField
            End Get
            Set
                ' Value types compare with Equals, so unlike the string members an unchanged value
                ' never notifies. Setting True when the field is already True does nothing;
                ' setting False then raises one "IsNewSymbols" notification.
                If (Me.IsNewSymbolsField.Equals(value) <> true) Then
                    Me.IsNewSymbolsField = value
                    Me.RaisePropertyChanged("IsNewSymbols")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property IsUpdated() As Boolean
            Get
                Return Me.IsUpdatedField
            End Get
            Set
                If (Me.IsUpdatedField.Equals(value) <> true) Then
                    Me.IsUpdatedField = value
                    Me.RaisePropertyChanged("IsUpdated")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property IsUserModify() As Boolean
            Get
                Return Me.IsUserModifyField
            End Get
            Set
                If (Me.IsUserModifyField.Equals(value) <> true) Then
                    Me.IsUserModifyField = value
                    Me.RaisePropertyChanged("IsUserModify")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property NodeID() As Integer
            Get
                Return Me.NodeIDField
            End Get
            Set
                ' The same value comparison applies to the integer: changing NodeID from 0 to 12
                ' raises one "NodeID" event, and setting 12 again raises none.
                If (Me.NodeIDField.Equals(value) <> true) Then
                    Me.NodeIDField = value
                    Me.RaisePropertyChanged("NodeID")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Path() As String
            Get
                Return Me.PathField
            End Get
            Set
                ' Path is plain text here; nothing checks that it names an existing location.
                If (Object.ReferenceEquals(Me.PathField, value) <> true) Then
                    Me.PathField = value
                    Me.RaisePropertyChanged("Path")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Passes the name string that listeners compare against, so each setter's literal must
        ''' stay identical to its property name, as "CompType" does for CompType.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            ' PropertyChangedEvent is the hidden field VB creates for the PropertyChanged event.
            ' Copying it to a local first means a handler removed by another thread after the
            ' Nothing test cannot leave the invoke calling Nothing.
            Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            ' With no subscribers the field is Nothing and the notification is skipped, so setters
            ' behave the same whether or not anything is bound.
            If (Not (propertyChanged) Is Nothing) Then
                propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class
    
    <System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="DTOMenuData", [Namespace]:="http://schemas.datacontract.org/2004/07/HyDrawDataService")>  _
    Partial Public Class DTOMenuData
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' As in ImageData, keeps unknown members of the service's DTOMenuData contract so they
        ''' survive a round trip.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ApplicationIDField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ComponentTypeIDField As String
        
        ''' <summary>
        ''' Dates travel as text; nothing here parses them or checks a format, so any string,
        ''' including Nothing, is accepted and callers must convert.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private DateCreatedField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private DateModifiedField As String
        
        ''' <summary>
        ''' DisplayOrder is text too, so an ordinal string sort puts "10" before "9" unless the
        ''' values are converted to numbers first.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private DisplayOrderField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private DrawingNameField As String
        
        ''' <summary>
        ''' IsStackable is a string, not a Boolean, and no set of allowed values is enforced here.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private IsStackableField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ModifiedByField As String
        
        ''' <summary>
        ''' Unlike ImageData.NodeID and VisioFilesData.NodeID, which are Integer, this NodeID is a
        ''' String, so comparisons across the contracts need a conversion.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private NodeIDField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private PathField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private VESTModifiedField As String
        
        <Global.System.ComponentModel.BrowsableAttribute(false)>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property ApplicationID() As String
            Get
                Return Me.ApplicationIDField
            End Get
            Set
                ' Notifying on any new reference means a UI bound to ApplicationID refreshes
                ' whenever a different string object is assigned, even one with the same text.
                If (Object.ReferenceEquals(Me.ApplicationIDField, value) <> true) Then
                    Me.ApplicationIDField = value
                    Me.RaisePropertyChanged("ApplicationID")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property ComponentTypeID() As String
            Get
                Return Me.ComponentTypeIDField
            End Get
            Set
                If (Object.ReferenceEquals(Me.ComponentTypeIDField, value) <> true) Then
                    Me.ComponentTypeIDField = value
                    Me.RaisePropertyChanged("ComponentTypeID")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property DateCreated() As String
            Get
                Return Me.DateCreatedField
            End Get
            Set
                If (Object.ReferenceEquals(Me.DateCreatedField, value) <> true) Then
                    Me.DateCreatedField = value
                    Me.RaisePropertyChanged("DateCreated")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property DateModified() As String
            Get
                Return Me.DateModifiedField
            End Get
            Set
                If (Object.ReferenceEquals(Me.DateModifiedField, value) <> true) Then
                    Me.DateModifiedField = value
                    Me.RaisePropertyChanged("DateModified")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property DisplayOrder() As String
            Get
                Return Me.DisplayOrderField
            End Get
            Set
                If (Object.ReferenceEquals(Me.DisplayOrderField, value) <> true) Then
                    Me.DisplayOrderField = value
                    Me.RaisePropertyChanged("DisplayOrder")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property DrawingName() As String
            Get
                Return Me.DrawingNameField
            End Get
            Set
                If (Object.ReferenceEquals(Me.DrawingNameField, value) <> true) Then
                    Me.DrawingNameField = value
                    Me.RaisePropertyChanged("DrawingName")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property IsStackable() As String
            Get
                Return Me.IsStackableField
            End Get
            Set
                If (Object.ReferenceEquals(Me.IsStackableField, value) <> true) Then
                    Me.IsStackableField = value
                    Me.RaisePropertyChanged("IsStackable")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property ModifiedBy() As String
            Get
                Return Me.ModifiedByField
            End Get
            Set
                If (Object.ReferenceEquals(Me.ModifiedByField, value) <> true) Then
                    Me.ModifiedByField = value
                    Me.RaisePropertyChanged("ModifiedBy")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property NodeID() As String
            Get
                Return Me.NodeIDField
            End Get
            Set
                ' Because the test here is on references, not Equals, setting NodeID to "12" twice
                ' from two separately built strings raises two notifications.
                If (Object.ReferenceEquals(Me.NodeIDField, value) <> true) Then
                    Me.NodeIDField = value
                    Me.RaisePropertyChanged("NodeID")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Path() As String
            Get
                Return Me.PathField
            End Get
            Set
                If (Object.ReferenceEquals(Me.PathField, value) <> true) Then
                    Me.PathField = value
                    Me.RaisePropertyChanged("Path")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Serialized under exactly this name, case included, because data-contract member matching
        ''' is case-sensitive.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property VESTModified() As String
            Get
                Return Me.VESTModifiedField
            End Get
            Set
                If (Object.ReferenceEquals(Me.VESTModifiedField, value) <> true) Then
                    Me.VESTModifiedField = value
                    Me.RaisePropertyChanged("VESTModified")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Each contract class has its own copy of this method and its own event, so subscribing to
        ''' one object never reports changes made to another.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            If (Not (propertyChanged) Is Nothing) Then
                propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class
    
    <System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="VisioFilesData", [Namespace]:="http://schemas.datacontract.org/2004/07/HyDrawDataService")>  _
    Partial Public Class VisioFilesData
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Keeps members of the service's VisioFilesData contract that this class does not declare,
        ''' for the return trip to the service.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private DrawingnameField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private NodeIDField As Integer
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private PathField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private VisioFileField() As Byte
        
        <Global.System.ComponentModel.BrowsableAttribute(false)>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Spelled Drawingname with a lower-case n, unlike DrawingName in ImageData and
        ''' DTOMenuData. Contract names are case-sensitive, so this name must match the service's
        ''' VisioFilesData element as written, and code mapping between the classes must use each
        ''' class's spelling.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Drawingname() As String
            Get
                Return Me.DrawingnameField
            End Get
            Set
                If (Object.ReferenceEquals(Me.DrawingnameField, value) <> true) Then
                    Me.DrawingnameField = value
                    Me.RaisePropertyChanged("Drawingname")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property NodeID() As Integer
            Get
                Return Me.NodeIDField
            End Get
            Set
                ' Changing NodeID from 0 to 7 raises one event; setting 7 again raises none.
                If (Me.NodeIDField.Equals(value) <> true) Then
                    Me.NodeIDField = value
                    Me.RaisePropertyChanged("NodeID")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Path() As String
            Get
                Return Me.PathField
            End Get
            Set
                If (Object.ReferenceEquals(Me.PathField, value) <> true) Then
                    Me.PathField = value
                    Me.RaisePropertyChanged("Path")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Holds the whole file as one array, so the entire file is in memory and in the message at
        ''' once. As with ImageData.Image, Nothing is a valid value and is sent as a nil element.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property VisioFile() As Byte()
            Get
                Return Me.VisioFileField
            End Get
            Set
                ' Replacing the file with a new array always notifies, even when the bytes are
                ' identical; editing the current array's bytes does not.
                If (Object.ReferenceEquals(Me.VisioFileField, value) <> true) Then
                    Me.VisioFileField = value
                    Me.RaisePropertyChanged("VisioFile")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            If (Not (propertyChanged) Is Nothing) Then
                propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class
    
    <System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="LinkedDocument", [Namespace]:="http://schemas.datacontract.org/2004/07/HyDrawDataService")>  _
    Partial Public Class LinkedDocument
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Round-trip store for LinkedDocument members sent by the service that this class does not
        ''' declare.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private DiscriptionField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private FileNameField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private FolderPathField As String
        
        <Global.System.ComponentModel.BrowsableAttribute(false)>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Discription is the wire name. Renaming the property, even to another spelling, changes
        ''' the element name, so the value would no longer be read from or written to the service's
        ''' messages.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Discription() As String
            Get
                Return Me.DiscriptionField
            End Get
            Set
                If (Object.ReferenceEquals(Me.DiscriptionField, value) <> true) Then
                    Me.DiscriptionField = value
                    Me.RaisePropertyChanged("Discription")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' FileName and FolderPath are kept as separate strings; nothing here joins or validates
        ''' them.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property FileName() As String
            Get
                Return Me.FileNameField
            End Get
            Set
                If (Object.ReferenceEquals(Me.FileNameField, value) <> true) Then
                    Me.FileNameField = value
                    Me.RaisePropertyChanged("FileName")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property FolderPath() As String
            Get
                Return Me.FolderPathField
            End Get
            Set
                ' Setting FolderPath from a value to Nothing raises one notification; setting
                ' Nothing again raises none, since two Nothing references are equal.
                If (Object.ReferenceEquals(Me.FolderPathField, value) <> true) Then
                    Me.FolderPathField = value
                    Me.RaisePropertyChanged("FolderPath")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Called only from the three setters above; a listener receives this LinkedDocument as the
        ''' sender, together with the member name.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            If (Not (propertyChanged) Is Nothing) Then
                propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class
    
End Namespace
