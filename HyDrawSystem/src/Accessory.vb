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
End Class
