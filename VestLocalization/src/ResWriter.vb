''' <summary>
''' The string table's writer. The manage palettes make one as they start and release it at once;
''' they write nothing through it, so it has no members.
''' </summary>
Public Class ResWriter
End Class
