''' <summary>
''' The hydraulic system of one drawing: its components, ports, connection lines, envelopes and
''' system accessories. Each item is found by the handle of the entity that shows it. A new value of
''' an item's model or design property, and a change the property grids report through the Notify
''' methods, raise the events the drawing side handles to write the change back.
''' </summary>
Public Class HyDSystem

    Public Property Components As New Components
    Public Property Ports As New Ports
    Public Property Connections As New Connections
    Public Property Envelopes As New Envelopes
    Public Property Accessories As New Accessories
    Public Property ModelData As New ModelData
    Public Property DesignData As New DesignData

    Public Event ObjectItemIDChanged As EventHandler(Of ObjectPropertyChangedEventArgs)
    Public Event ObjectAssemblyIDChanged As EventHandler(Of ObjectPropertyChangedEventArgs)
    Public Event ObjectBalloonTypeChanged As EventHandler(Of ObjectPropertyChangedEventArgs)
    Public Event ObjectSymbolTypeChanged As EventHandler(Of ObjectPropertyChangedEventArgs)
    Public Event ObjectPhysicalConnectionChanged As EventHandler(Of ObjectPropertyChangedEventArgs)
    Public Event ObjectModelDataValeChanged As EventHandler(Of ObjectPropertyChangedEventArgs)
    Public Event ObjectDesignDataValeChanged As EventHandler(Of ObjectPropertyChangedEventArgs)
    Public Event ObjectDisplayStateChanged As EventHandler(Of ObjectDiaplayStateChangedEventArgs)
    Public Event ObjectAccesryItemIDChanged As EventHandler(Of ObjectAccesryChangedEventArgs)
    Public Event ObjectAccesryModelDataChanged As EventHandler(Of ObjectAccesryChangedEventArgs)
    Public Event SystemAccesryItemIDChanged As EventHandler(Of AccesryPropertyChangedEventArgs)
    Public Event SystemAccesryModelDataChanged As EventHandler(Of AccesryPropertyChangedEventArgs)

    ''' <summary>The systems made so far, so a property's new value reaches the one that holds its item.</summary>
    Private Shared ReadOnly oSystems As New List(Of WeakReference)

    Public Sub New()
        SyncLock oSystems
            oSystems.RemoveAll(Function(w) Not w.IsAlive)
            oSystems.Add(New WeakReference(Me))
        End SyncLock
    End Sub

    ''' <summary>Reports a new model or design value of the item to each system that holds the item; with ReadAgain, to
    ''' each system that holds another item of its entity (the drawing was read again since the item was shown).</summary>
    Friend Shared Sub NotifyValueChanged(ByVal oItem As ComponentBase, ByVal oSpec As PropertySpec, ByVal oldValue As Object, Optional ByVal ReadAgain As Boolean = False)
        Dim oHolders As HyDSystem()
        SyncLock oSystems
            oHolders = oSystems.Select(Function(w) TryCast(w.Target, HyDSystem)).Where(Function(o) o IsNot Nothing AndAlso o.GetItembyID(oItem.Symbol.ShapeID) IsNot Nothing AndAlso
                                                                                            (o.GetItembyID(oItem.Symbol.ShapeID) Is oItem) <> ReadAgain).ToArray()
        End SyncLock
        For Each oSystem As HyDSystem In oHolders
            oSystem.NotifyObjectPropertyChanged(oItem, oSpec, oldValue)
        Next
    End Sub

    ''' <summary>The item shown by the entity of this handle value, or Nothing.</summary>
    Public Function GetItembyID(ByVal shapeID As String) As ComponentBase
        Dim oItem As ComponentBase = Components.GetItembyID(shapeID)
        If oItem Is Nothing Then oItem = Ports.GetItembyID(shapeID)
        If oItem Is Nothing Then oItem = Connections.GetItembyID(shapeID)
        If oItem Is Nothing Then oItem = Envelopes.GetItembyID(shapeID)
        Return oItem
    End Function

    Public Sub RemoveItembyID(ByVal shapeID As String)
        Components.RemoveItembyID(shapeID)
        Ports.RemoveItembyID(shapeID)
        Connections.RemoveItembyID(shapeID)
        Envelopes.RemoveItembyID(shapeID)
    End Sub

    ''' <summary>
    ''' Sets the property's new value on the item and raises the event of its kind: ItemID,
    ''' AssemblyID, BalloonType, SymbolType and PhysicalConnection are the symbol's own; any other
    ''' name is a model or design property.
    ''' </summary>
    Public Sub NotifyObjectPropertyChanged(ByVal oItem As ComponentBase, ByVal oSpec As PropertySpec, ByVal oldValue As Object)
        Dim e As New ObjectPropertyChangedEventArgs(oItem, oSpec, oldValue)
        Select Case oSpec.InternalName
            Case "ItemID" : RaiseEvent ObjectItemIDChanged(Me, e)
            Case "AssemblyID" : RaiseEvent ObjectAssemblyIDChanged(Me, e)
            Case "BalloonType" : RaiseEvent ObjectBalloonTypeChanged(Me, e)
            Case "SymbolType" : RaiseEvent ObjectSymbolTypeChanged(Me, e)
            Case "PhysicalConnection" : RaiseEvent ObjectPhysicalConnectionChanged(Me, e)
            Case Else
                If oItem.DesignData.PropertyExists(oSpec.InternalName) Then
                    RaiseEvent ObjectDesignDataValeChanged(Me, e)
                Else
                    RaiseEvent ObjectModelDataValeChanged(Me, e)
                End If
        End Select
    End Sub

    Public Sub NotifyDisplayStateChanged(ByVal oItem As ComponentBase, ByVal oSpec As DisplayPropertySpec)
        RaiseEvent ObjectDisplayStateChanged(Me, New ObjectDiaplayStateChangedEventArgs(oItem, oSpec))
    End Sub

    ''' <summary>An accessory of an item changed; oItem is Nothing for a system accessory.</summary>
    Public Sub NotifyAccessoryChanged(ByVal oItem As ComponentBase, ByVal oAccessory As Accessory, ByVal oSpec As PropertySpec, ByVal oldValue As Object)
        Dim isItemID As Boolean = oSpec.InternalName = "ItemID"
        If oItem Is Nothing Then
            Dim e As New AccesryPropertyChangedEventArgs(oAccessory, oSpec, oldValue)
            If isItemID Then RaiseEvent SystemAccesryItemIDChanged(Me, e) Else RaiseEvent SystemAccesryModelDataChanged(Me, e)
        Else
            Dim e As New ObjectAccesryChangedEventArgs(oItem, oAccessory, oSpec, oldValue)
            If isItemID Then RaiseEvent ObjectAccesryItemIDChanged(Me, e) Else RaiseEvent ObjectAccesryModelDataChanged(Me, e)
        End If
    End Sub

End Class

Public Class ObjectPropertyChangedEventArgs
    Inherits EventArgs
    Public ReadOnly Property ObjectChanged As ComponentBase
    Public ReadOnly Property PropertyChanged As PropertySpec
    Public Property OldValue As Object

    Public Sub New(ByVal objectChanged As ComponentBase, ByVal propertyChanged As PropertySpec, ByVal oldValue As Object)
        Me.ObjectChanged = objectChanged
        Me.PropertyChanged = propertyChanged
        Me.OldValue = oldValue
    End Sub
End Class

Public Class ObjectDiaplayStateChangedEventArgs
    Inherits EventArgs
    Public ReadOnly Property ObjectChanged As ComponentBase
    Public ReadOnly Property PropertyChanged As DisplayPropertySpec

    Public Sub New(ByVal objectChanged As ComponentBase, ByVal propertyChanged As DisplayPropertySpec)
        Me.ObjectChanged = objectChanged
        Me.PropertyChanged = propertyChanged
    End Sub
End Class

Public Class AccesryPropertyChangedEventArgs
    Inherits EventArgs
    Public ReadOnly Property AccessryChanged As Accessory
    Public ReadOnly Property PropertyChanged As PropertySpec
    Public ReadOnly Property OldValue As Object

    Public Sub New(ByVal accessryChanged As Accessory, ByVal propertyChanged As PropertySpec, ByVal oldValue As Object)
        Me.AccessryChanged = accessryChanged
        Me.PropertyChanged = propertyChanged
        Me.OldValue = oldValue
    End Sub
End Class

Public Class ObjectAccesryChangedEventArgs
    Inherits AccesryPropertyChangedEventArgs
    Public ReadOnly Property ObjectChanged As ComponentBase

    Public Sub New(ByVal objectChanged As ComponentBase, ByVal accessryChanged As Accessory, ByVal propertyChanged As PropertySpec, ByVal oldValue As Object)
        MyBase.New(accessryChanged, propertyChanged, oldValue)
        Me.ObjectChanged = objectChanged
    End Sub
End Class
