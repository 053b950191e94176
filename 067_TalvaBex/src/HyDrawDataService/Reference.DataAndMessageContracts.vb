Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports System.ServiceModel
Imports System.Xml.Serialization

Namespace HyDrawDataService
    
    ''' <summary>
    ''' Data contract for one linked drawing file entry, named LinkedGeometry in the service's
    ''' schema namespace. The contract name and namespace must match what the service sends, or the
    ''' serializer will not map incoming elements to this type. It is the element type of
    ''' DTOAccessories.LinkedCADFilesAccesories. Each setter stores the value and raises
    ''' PropertyChanged only when the value changes, so bindings stay in step with edits.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="LinkedGeometry", [Namespace]:="http://schemas.datacontract.org/2004/07/HyDrawDataService"),  _
     System.SerializableAttribute()>  _
    Public Class LinkedGeometry
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Holds XML elements received from the service that this class has no member for. The
        ''' serializer fills it on read and writes its contents back on write, so a round trip keeps
        ''' data this class does not model. NonSerialized keeps it out of the classic runtime
        ''' serialization enabled by the Serializable attribute, which stores only the typed fields.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' OptionalField lets classic runtime deserialization accept a stream that lacks this
        ''' field, leaving it Nothing instead of failing. The same holds for every backing field
        ''' marked this way in the classes below.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private DiscriptionField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private FileNameField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private FolderPathField As String
        
        ''' <summary>
        ''' Browsable(false) hides this from property grids and designers, because it holds opaque
        ''' round-trip data rather than a value a user should edit. Replacing or clearing it drops
        ''' any unknown elements that would otherwise be sent back to the service.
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
        ''' The wire element name comes from the property name, so renaming Discription breaks the
        ''' match with the service's element. Data members without an explicit Order are written in
        ''' alphabetical order. A missing element leaves the field Nothing, because IsRequired
        ''' defaults to false.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Discription() As String
            Get
                Return Me.DiscriptionField
            End Get
            Set
                ' Compares references, not text. Assigning a different string instance with the
                ' same characters still counts as a change and raises the event. Assigning the
                ' same instance, or Nothing over Nothing, raises nothing.
                If (Object.ReferenceEquals(Me.DiscriptionField, value) <> true) Then
                    Me.DiscriptionField = value
                    Me.RaisePropertyChanged("Discription")
                End If
            End Set
        End Property
        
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
                If (Object.ReferenceEquals(Me.FolderPathField, value) <> true) Then
                    Me.FolderPathField = value
                    Me.RaisePropertyChanged("FolderPath")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Handlers run synchronously inside the property setter, on whatever thread made the
        ''' assignment.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Each setter passes its own property name as a string literal, so renaming a property
        ''' also needs the literal changed, or listeners will watch the wrong name. VB's RaiseEvent
        ''' does nothing when no handler is attached, so calling this before anyone subscribes is
        ''' harmless.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' Data contract for one accessory record. It carries model identity fields (ModelCodeID,
    ''' ModelCode, ModelFamily, Manufacturer), a component type as both an id and text, a
    ''' description and a quantity. It also holds two arrays of linked files: LinkedGeometry entries
    ''' and LinkedDocument entries. Every property uses the same change-notifying setter pattern as
    ''' LinkedGeometry.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="DTOAccessories", [Namespace]:="http://schemas.datacontract.org/2004/07/HyDrawDataService"),  _
     System.SerializableAttribute()>  _
    Public Class DTOAccessories
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' Integer fields default to 0. A record whose element was absent on the wire therefore
        ''' looks the same here as one the service sent with 0.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ComponenetTypeIDField As Integer
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ComponentTypeField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private DescriptionField As String
        
        ''' <summary>
        ''' Setters assign the array directly, so the record and the caller share one array. A
        ''' caller that keeps the array it assigned can still change the elements this record sees.
        ''' Nothing and an empty array are both possible and are distinct values.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private LinkedCADFilesAccesoriesField() As LinkedGeometry
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private LinkedDocsAccesoriesField() As LinkedDocument
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ManufacturerField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ModelCodeField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ModelCodeIDField As Integer
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ModelFamilyField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private QuantityField As Integer
        
        ''' <summary>
        ''' Same round-trip store as in LinkedGeometry, one per record, so unknown elements stay
        ''' with the accessory they arrived on.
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
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property ComponenetTypeID() As Integer
            Get
                Return Me.ComponenetTypeIDField
            End Get
            Set
                ' Integers are compared by value. Assigning the number already held, such as 5
                ' over 5, raises no event; 5 over 0 raises one.
                If (Me.ComponenetTypeIDField.Equals(value) <> true) Then
                    Me.ComponenetTypeIDField = value
                    Me.RaisePropertyChanged("ComponenetTypeID")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property ComponentType() As String
            Get
                Return Me.ComponentTypeField
            End Get
            Set
                If (Object.ReferenceEquals(Me.ComponentTypeField, value) <> true) Then
                    Me.ComponentTypeField = value
                    Me.RaisePropertyChanged("ComponentType")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Description() As String
            Get
                Return Me.DescriptionField
            End Get
            Set
                If (Object.ReferenceEquals(Me.DescriptionField, value) <> true) Then
                    Me.DescriptionField = value
                    Me.RaisePropertyChanged("Description")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property LinkedCADFilesAccesories() As LinkedGeometry()
            Get
                Return Me.LinkedCADFilesAccesoriesField
            End Get
            Set
                ' The change check looks only at the array reference. Replacing an element inside
                ' the current array, or setting the same array back, raises no PropertyChanged.
                ' Listeners see a changed list only when a different array instance is assigned.
                If (Object.ReferenceEquals(Me.LinkedCADFilesAccesoriesField, value) <> true) Then
                    Me.LinkedCADFilesAccesoriesField = value
                    Me.RaisePropertyChanged("LinkedCADFilesAccesories")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property LinkedDocsAccesories() As LinkedDocument()
            Get
                Return Me.LinkedDocsAccesoriesField
            End Get
            Set
                If (Object.ReferenceEquals(Me.LinkedDocsAccesoriesField, value) <> true) Then
                    Me.LinkedDocsAccesoriesField = value
                    Me.RaisePropertyChanged("LinkedDocsAccesories")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Manufacturer() As String
            Get
                Return Me.ManufacturerField
            End Get
            Set
                If (Object.ReferenceEquals(Me.ManufacturerField, value) <> true) Then
                    Me.ManufacturerField = value
                    Me.RaisePropertyChanged("Manufacturer")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property ModelCode() As String
            Get
                Return Me.ModelCodeField
            End Get
            Set
                If (Object.ReferenceEquals(Me.ModelCodeField, value) <> true) Then
                    Me.ModelCodeField = value
                    Me.RaisePropertyChanged("ModelCode")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property ModelCodeID() As Integer
            Get
                Return Me.ModelCodeIDField
            End Get
            Set
                If (Me.ModelCodeIDField.Equals(value) <> true) Then
                    Me.ModelCodeIDField = value
                    Me.RaisePropertyChanged("ModelCodeID")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property ModelFamily() As String
            Get
                Return Me.ModelFamilyField
            End Get
            Set
                If (Object.ReferenceEquals(Me.ModelFamilyField, value) <> true) Then
                    Me.ModelFamilyField = value
                    Me.RaisePropertyChanged("ModelFamily")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Quantity() As Integer
            Get
                Return Me.QuantityField
            End Get
            Set
                ' No range check is made, so zero or negative quantities are stored and sent
                ' exactly as given.
                If (Me.QuantityField.Equals(value) <> true) Then
                    Me.QuantityField = value
                    Me.RaisePropertyChanged("Quantity")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Each class declares its own event and helper, because it inherits only from Object.
        ''' Changes to the notification pattern must be repeated in every class.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' Data contract pairing one model code with the drawing files linked to it; each file is a
    ''' CADFile with a name and a path. Its only key-like member is the ModelCode string, and
    ''' nothing here checks that it is set or unique.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="DTOModelCodeAndCAD", [Namespace]:="http://schemas.datacontract.org/2004/07/HyDrawDataService"),  _
     System.SerializableAttribute()>  _
    Public Class DTOModelCodeAndCAD
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' Nothing when the service omitted the element, so read it with a Nothing test before
        ''' iterating.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private LinkedCADFilesField() As CADFile
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ModelCodeField As String
        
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
        Public Property LinkedCADFiles() As CADFile()
            Get
                Return Me.LinkedCADFilesField
            End Get
            Set
                ' As with the accessory arrays, only assigning a new array instance notifies
                ' listeners; in-place element edits pass silently.
                If (Object.ReferenceEquals(Me.LinkedCADFilesField, value) <> true) Then
                    Me.LinkedCADFilesField = value
                    Me.RaisePropertyChanged("LinkedCADFiles")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property ModelCode() As String
            Get
                Return Me.ModelCodeField
            End Get
            Set
                If (Object.ReferenceEquals(Me.ModelCodeField, value) <> true) Then
                    Me.ModelCodeField = value
                    Me.RaisePropertyChanged("ModelCode")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' Data contract for one linked file location, split into FileName and Path. The two are stored
    ''' separately, and nothing here joins them or checks that either is set.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="CADFile", [Namespace]:="http://schemas.datacontract.org/2004/07/HyDrawDataService"),  _
     System.SerializableAttribute()>  _
    Public Class CADFile
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private FileNameField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private PathField As String
        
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
        
        ''' <summary>
        ''' Inside this class the simple name Path refers to this property, which hides
        ''' System.IO.Path. Code added here must write the full name System.IO.Path to reach the
        ''' framework type.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Path() As String
            Get
                Return Me.PathField
            End Get
            Set
                ' A path string that matches the current one in content but is a different
                ' instance still raises PropertyChanged.
                If (Object.ReferenceEquals(Me.PathField, value) <> true) Then
                    Me.PathField = value
                    Me.RaisePropertyChanged("Path")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
End Namespace
Namespace HyDrawDataService
    
    ''' <summary>
    ''' Message contract for the request of the service operation FetchUpdatedVisioFiles_2025. With
    ''' IsWrapped, the body is one element with the wrapper name and namespace, holding the public
    ''' fields in Order sequence. The wrapper name, namespace, field names and orders must all match
    ''' the service's contract for the fields to be read. It differs from
    ''' FetchNewVisioFiles_2025Request only in the name of its DTOMenuData array field.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="FetchUpdatedVisioFiles_2025", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class FetchUpdatedVisioFiles_2025Request
        
        ''' <summary>
        ''' Order 0 puts this first in the wrapper, and orders 0 to 4 fix the element sequence. A
        ''' new field must take the position the service expects rather than simply being appended.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public LibraryName As String
        
        ''' <summary>
        ''' Elements are typed Object, so each one is written with its runtime type for the reader
        ''' to rebuild it. An element whose type the serializer does not know fails when the message
        ''' is written.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=1)>  _
        Public DrawingNames() As Object
        
        ''' <summary>
        ''' Sent in the request and returned in the response, so the service can send back a
        ''' different value. After the call, the reply's copy holds the service's value.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=2)>  _
        Public IsWholeLibraryUpdated As Boolean
        
        ''' <summary>
        ''' The element name on the wire is this field name exactly, including case.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=3)>  _
        Public tempTableModifyListofDTOMenuData() As DTOMenuData
        
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=4)>  _
        Public IsVisioUpdate As Boolean
        
        ''' <summary>
        ''' Lets a caller set the public fields one at a time. Every field starts at its default:
        ''' Nothing for strings and arrays, False for the flags.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Assigns each argument to the field of the same name. Me. is required because the
        ''' parameters share the field names and would otherwise shadow them. Arrays are stored by
        ''' reference, not copied.
        ''' </summary>
        Public Sub New(ByVal LibraryName As String, ByVal DrawingNames() As Object, ByVal IsWholeLibraryUpdated As Boolean, ByVal tempTableModifyListofDTOMenuData() As DTOMenuData, ByVal IsVisioUpdate As Boolean)
            MyBase.New
            Me.LibraryName = LibraryName
            Me.DrawingNames = DrawingNames
            Me.IsWholeLibraryUpdated = IsWholeLibraryUpdated
            Me.tempTableModifyListofDTOMenuData = tempTableModifyListofDTOMenuData
            Me.IsVisioUpdate = IsVisioUpdate
        End Sub
    End Class
    
    ''' <summary>
    ''' Reply for FetchUpdatedVisioFiles_2025. It holds the VisioFilesData array and the
    ''' IsWholeLibraryUpdated flag as the service returns it, at Order 0 and 1 inside the wrapper.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="FetchUpdatedVisioFiles_2025Response", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class FetchUpdatedVisioFiles_2025Response
        
        ''' <summary>
        ''' May arrive as Nothing or as an empty array, and this class does not tell these apart or
        ''' normalise them.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public FetchUpdatedVisioFiles_2025Result() As VisioFilesData
        
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=1)>  _
        Public IsWholeLibraryUpdated As Boolean
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Stores both arguments as given, with no validation and no copying of the array.
        ''' </summary>
        Public Sub New(ByVal FetchUpdatedVisioFiles_2025Result() As VisioFilesData, ByVal IsWholeLibraryUpdated As Boolean)
            MyBase.New
            Me.FetchUpdatedVisioFiles_2025Result = FetchUpdatedVisioFiles_2025Result
            Me.IsWholeLibraryUpdated = IsWholeLibraryUpdated
        End Sub
    End Class
    
    ''' <summary>
    ''' Request for FetchNewVisioFiles_2025, with the same fields in the same order as the
    ''' updated-files request, except that Order 3 is tempTableNew. Because the wrapper names
    ''' differ, the two requests cannot be used in place of each other even though their shapes
    ''' match.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="FetchNewVisioFiles_2025", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class FetchNewVisioFiles_2025Request
        
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public LibraryName As String
        
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=1)>  _
        Public DrawingNames() As Object
        
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=2)>  _
        Public IsWholeLibraryUpdated As Boolean
        
        ''' <summary>
        ''' The field name becomes the element name, so it must stay tempTableNew, even though the
        ''' updated-files request uses a different name for the DTOMenuData array in the same slot.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=3)>  _
        Public tempTableNew() As DTOMenuData
        
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=4)>  _
        Public IsVisioUpdate As Boolean
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal LibraryName As String, ByVal DrawingNames() As Object, ByVal IsWholeLibraryUpdated As Boolean, ByVal tempTableNew() As DTOMenuData, ByVal IsVisioUpdate As Boolean)
            MyBase.New
            Me.LibraryName = LibraryName
            Me.DrawingNames = DrawingNames
            Me.IsWholeLibraryUpdated = IsWholeLibraryUpdated
            Me.tempTableNew = tempTableNew
            Me.IsVisioUpdate = IsVisioUpdate
        End Sub
    End Class
    
    ''' <summary>
    ''' Reply for FetchNewVisioFiles_2025. Its layout matches the updated-files reply except for the
    ''' result field's name, which must match the service's element.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="FetchNewVisioFiles_2025Response", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class FetchNewVisioFiles_2025Response
        
        ''' <summary>
        ''' Read this together with IsWholeLibraryUpdated from the same reply, since both come back
        ''' in one message.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public FetchNewVisioFiles_2025Result() As VisioFilesData
        
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=1)>  _
        Public IsWholeLibraryUpdated As Boolean
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal FetchNewVisioFiles_2025Result() As VisioFilesData, ByVal IsWholeLibraryUpdated As Boolean)
            MyBase.New
            Me.FetchNewVisioFiles_2025Result = FetchNewVisioFiles_2025Result
            Me.IsWholeLibraryUpdated = IsWholeLibraryUpdated
        End Sub
    End Class
    
    ''' <summary>
    ''' Request for GetLinkedCompDataNew, with 22 body members at Order 0 through 21. Most are
    ''' strings, so values such as compTypeId go over the wire as text. libraryID and MaxData are
    ''' integers, and UnitType is the SettingsEnumUnitType enum. Only MaxData also appears in the
    ''' response.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="GetLinkedCompDataNew", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class GetLinkedCompDataNewRequest
        
        ''' <summary>
        ''' A plain string; this class applies no format or presence check before sending.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public HydrawSerialNo As String
        
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=1)>  _
        Public compTypeId As String
        
        ''' <summary>
        ''' The only array in this request; each manufacturer string is written as one item under
        ''' this member. Both Nothing and an empty array can be sent.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=2)>  _
        Public manufacturer() As String
        
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=3)>  _
        Public modelCode As String
        
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=4)>  _
        Public symbolName As String
        
        ''' <summary>
        ''' Defaults to 0 if the parameterless constructor is used and the field is never set.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=5)>  _
        Public libraryID As Integer
        
        ''' <summary>
        ''' param1 through Param3Cond form three numbered groups of four strings each: a name, two
        ''' values and a condition. Each string is sent as its own element. Nothing here ties a
        ''' group together or requires a group to be filled.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=6)>  _
        Public param1 As String
        
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=7)>  _
        Public param1value1 As String
        
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=8)>  _
        Public param1value2 As String
        
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=9)>  _
        Public param2 As String
        
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=10)>  _
        Public param2value1 As String
        
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=11)>  _
        Public param2value2 As String
        
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=12)>  _
        Public param3 As String
        
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=13)>  _
        Public param3value1 As String
        
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=14)>  _
        Public param3value2 As String
        
        ''' <summary>
        ''' Note the capital P. Element names are case-sensitive on the wire, so each member must
        ''' keep its exact casing to match the service.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=15)>  _
        Public Param1Cond As String
        
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=16)>  _
        Public Param2Cond As String
        
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=17)>  _
        Public Param3Cond As String
        
        ''' <summary>
        ''' An enum member is written by its member name, not its number. Renaming or adding
        ''' SettingsEnumUnitType members must therefore match the service's enum.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=18)>  _
        Public UnitType As SettingsEnumUnitType
        
        ''' <summary>
        ''' Sent here and also returned in GetLinkedCompDataNewResponse.MaxData, which carries the
        ''' value the service sends back.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=19)>  _
        Public MaxData As Integer
        
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=20)>  _
        Public IsMyOnlineData As Boolean
        
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=21)>  _
        Public DiskID As String
        
        ''' <summary>
        ''' Leaves every field at its default, so all 22 must be set by hand before sending.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Parameters follow the body Order numbers 0 to 21, keeping positional calls aligned with
        ''' the wire layout. Swapping two string arguments, such as param1value1 and param1value2,
        ''' still compiles and sends each value in the other's slot.
        ''' </summary>
        Public Sub New(ByVal HydrawSerialNo As String, ByVal compTypeId As String, ByVal manufacturer() As String, ByVal modelCode As String, ByVal symbolName As String, ByVal libraryID As Integer, ByVal param1 As String, ByVal param1value1 As String, ByVal param1value2 As String, ByVal param2 As String, ByVal param2value1 As String, ByVal param2value2 As String, ByVal param3 As String, ByVal param3value1 As String, ByVal param3value2 As String, ByVal Param1Cond As String, ByVal Param2Cond As String, ByVal Param3Cond As String, ByVal UnitType As SettingsEnumUnitType, ByVal MaxData As Integer, ByVal IsMyOnlineData As Boolean, ByVal DiskID As String)
            MyBase.New
            Me.HydrawSerialNo = HydrawSerialNo
            Me.compTypeId = compTypeId
            Me.manufacturer = manufacturer
            Me.modelCode = modelCode
            Me.symbolName = symbolName
            Me.libraryID = libraryID
            Me.param1 = param1
            Me.param1value1 = param1value1
            Me.param1value2 = param1value2
            Me.param2 = param2
            Me.param2value1 = param2value1
            Me.param2value2 = param2value2
            Me.param3 = param3
            Me.param3value1 = param3value1
            Me.param3value2 = param3value2
            Me.Param1Cond = Param1Cond
            Me.Param2Cond = Param2Cond
            Me.Param3Cond = Param3Cond
            Me.UnitType = UnitType
            Me.MaxData = MaxData
            Me.IsMyOnlineData = IsMyOnlineData
            Me.DiskID = DiskID
        End Sub
    End Class
    
    ''' <summary>
    ''' Reply for GetLinkedCompDataNew. It holds the result table at Order 0 and the MaxData value
    ''' returned by the service at Order 1.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="GetLinkedCompDataNewResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class GetLinkedCompDataNewResponse
        
        ''' <summary>
        ''' A System.Data.DataTable, so its columns come from the schema sent with the data rather
        ''' than from a typed contract. Callers read columns by name, and the table may be Nothing
        ''' when none arrives.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public GetLinkedCompDataNewResult As System.Data.DataTable
        
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=1)>  _
        Public MaxData As Integer
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Stores the table reference and the count as given, with no checks.
        ''' </summary>
        Public Sub New(ByVal GetLinkedCompDataNewResult As System.Data.DataTable, ByVal MaxData As Integer)
            MyBase.New
            Me.GetLinkedCompDataNewResult = GetLinkedCompDataNewResult
            Me.MaxData = MaxData
        End Sub
    End Class
End Namespace
