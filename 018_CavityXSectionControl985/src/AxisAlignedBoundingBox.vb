''' <summary>
''' Stores minimum and maximum x and y bounds; width and height are each max minus min.
''' </summary>
Public Structure AxisAlignedBoundingBox
    Public MinX As Double
    Public MaxX As Double
    Public MinY As Double
    Public MaxY As Double

    Function GetWidth() As Double
        Return MaxX - MinX
    End Function
    Function GetHeight() As Double
        Return MaxY - MinY
    End Function

End Structure
