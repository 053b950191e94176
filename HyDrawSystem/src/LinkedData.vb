''' <summary>A document (data sheet, drawing, CAD file) linked to a component.</summary>
Public Class LinkedDocument
    Public Property FileName As String = String.Empty
    Public Property FolderPath As String = String.Empty
    Public Property Description As String = String.Empty
End Class

Public Class LinkedDocuments
    Inherits List(Of LinkedDocument)
End Class

''' <summary>The documents and geometries linked to a component.</summary>
Public Class LinkedData
    Public Property LinkedDocuments As New LinkedDocuments
    Public Property LinkedGeometries As New LinkedDocuments
End Class
