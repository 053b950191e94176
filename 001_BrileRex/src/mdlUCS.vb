' Packs three separate coordinates into the three-element array that MathUtility's CreatePoint and
' CreateVector take, and returns the point or vector it builds.
Imports SolidWorks.Interop.sldworks

''' <summary>Makes MathUtility points and vectors from three coordinates.</summary>
Module mdlUCS
    Public Function CreatePoint(ByVal oMathUtil As MathUtility, ByVal X As Double, ByVal Y As Double, ByVal Z As Double) As MathPoint
        Dim arrData() As Double = {X, Y, Z}
        Return oMathUtil.CreatePoint(arrData)
    End Function

    Public Function CreateVector(ByVal oMathUtil As MathUtility, ByVal X As Double, ByVal Y As Double, ByVal Z As Double) As MathVector
        Dim arrData() As Double = {X, Y, Z}
        Return oMathUtil.CreateVector(arrData)
    End Function
End Module
