''' <summary>
''' The XData value kinds a symbol's attribute details are stored under: the balloon attributes
''' are XML text kept as binary chunks.
''' </summary>
Public Class AttributeDetails
    Public Enum AttributeDataType As Short
        tSymbolAttributes = Autodesk.AutoCAD.DatabaseServices.DxfCode.ExtendedDataBinaryChunk
    End Enum
End Class
