''' <summary>An accessory of a component (a part without a symbol of its own).</summary>
Public Class Accessory
    Public Property NameID As String = String.Empty
    Public Property ItemID As New PropertySpec("ItemID", "Item ID")
    Public Property ComponentType As String = String.Empty
    Public Property ComponentCode As String = String.Empty
    Public Property Application As String = String.Empty
    Public Property ModelData As New ModelData
    Public Property LinkedData As New LinkedData
End Class

Public Class Accessories
    Inherits List(Of Accessory)

    ''' <summary>Adds the accessory; with bReplace it takes the place of one of the same NameID.</summary>
    Public Overloads Sub Add(ByVal oAccessory As Accessory, ByVal bReplace As Boolean)
        If bReplace Then RemoveAll(Function(a) a.NameID = oAccessory.NameID)
        Add(oAccessory)
    End Sub

    ''' <summary>Adds the accessory under the key, replacing the one of that NameID.</summary>
    Public Overloads Sub Add(ByVal oAccessory As Accessory, ByVal NameID As String)
        RemoveAll(Function(a) a.NameID = NameID)
        Add(oAccessory)
    End Sub

    Public Sub RemoveItem(ByVal oAccessory As Accessory)
        Remove(oAccessory)
    End Sub

    Public Overloads Sub RemoveAll()
        Clear()
    End Sub
End Class
