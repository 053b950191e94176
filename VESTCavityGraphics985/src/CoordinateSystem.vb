Imports SolidWorks.Interop.sldworks

''' <summary>
''' A temporary coordinate system (triad) at a point of a face: its Z axis is the face normal. It
''' stays in the part's view until CleanUP.
''' </summary>
Public Class CoordinateSystem

    Private ReadOnly oApp As SldWorks
    Private ReadOnly oPartDoc As ModelDoc2
    Public Origin As MathPoint
    ''' <summary>The Z axis (x, y, z); Nothing until read from a face.</summary>
    Public ZAxis() As Double
    ''' <summary>The flags of the triad parts that are not shown.</summary>
    Public HiddenParts As Integer
    Public IsShown As Boolean

    Public Sub New(ByVal swApp As SldWorks, ByVal oDoc As ModelDoc2)
        oApp = swApp
        oPartDoc = oDoc
    End Sub

    ''' <summary>Takes the axes from the face (its normal at the point); False without a face.</summary>
    Public Function GetCoordinateSystemFromFace(ByVal oFace As Face2, ByVal oPoint As MathPoint, ByVal bReverse As Boolean) As Boolean
        If oFace Is Nothing Then Return False
        Dim dNormal() As Double = oFace.Normal
        ZAxis = If(bReverse, New Double() {-dNormal(0), -dNormal(1), -dNormal(2)}, dNormal)
        Origin = oPoint
        Return True
    End Function

    Public Sub DoNotShow(ByVal nParts As Integer)
        HiddenParts = nParts
    End Sub

    Public Sub showTriad()
        IsShown = Origin IsNot Nothing
    End Sub

    Public Sub CleanUP()
        IsShown = False
    End Sub

End Class
