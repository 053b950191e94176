Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports VESTCavityStructure985

''' <summary>
''' The preview of a cavity, slot or undercut before it is made: what is previewed, at which point,
''' moved by a transform; it is shown until CleanUP.
''' </summary>
Public Class CreateGraphics

    Private ReadOnly oApp As SldWorks
    Private ReadOnly oPartDoc As ModelDoc2
    Private ReadOnly LengthUnit As swLengthUnit_e
    ''' <summary>Each previewed item: its kind and its sizes, as text.</summary>
    Public ReadOnly Items As New List(Of String)
    Public InsertPoint As MathPoint
    Public Transform As MathTransform
    Public IsShown As Boolean

    Public Sub New(ByVal swApp As SldWorks, ByVal oDoc As ModelDoc2, ByVal nLengthUnit As swLengthUnit_e)
        oApp = swApp
        oPartDoc = oDoc
        LengthUnit = nLengthUnit
    End Sub

    ''' <summary>Previews a cavity (and the other cavities of its footprint).</summary>
    Public Sub CreateGraphicsFromData(ByVal oFeature As Feature, ByVal oCavity As CCavityStructure, ByVal colFootprint As CCavityStructs, ByVal oPoint As MathPoint, ByVal oFace As Face2, ByVal bMirror As Boolean, ByVal bShow As Boolean)
        Items.Add("Cavity " & oCavity.CavityType & " " & oCavity.CavityID)
        If colFootprint IsNot Nothing Then
            For i As Integer = 1 To colFootprint.Count
                Items.Add("Cavity " & colFootprint.Item(i).CavityType & " " & colFootprint.Item(i).CavityID)
            Next
        End If
        InsertPoint = oPoint
        If bShow Then showGraphics()
    End Sub

    Public Sub CreateSlotGraphics(ByVal dDiameter As Double, ByVal dDepth As Double, ByVal dWidth As Double, ByVal dRotation As Double, ByVal dAlpha As Double, ByVal dBeta As Double, ByVal oPoint As MathPoint, ByVal oFace As Face2, ByVal bShow As Boolean)
        Items.Add(String.Join(" ", "Slot", dDiameter, dDepth, dWidth, dRotation, dAlpha, dBeta))
        InsertPoint = oPoint
        IsShown = True
    End Sub

    Public Sub CreateUndercutGraphics(ByVal dDiameter As Double, ByVal dDepth As Double, ByVal dHeight As Double, ByVal dRotation As Double, ByVal dOffset As Double, ByVal dAlpha As Double, ByVal dBeta As Double, ByVal oPoint As MathPoint, ByVal oFace As Face2, ByVal bShow As Boolean)
        Items.Add(String.Join(" ", "Undercut", dDiameter, dDepth, dHeight, dRotation, dOffset, dAlpha, dBeta))
        InsertPoint = oPoint
        IsShown = True
    End Sub

    ''' <summary>Moves the preview: the transform is applied after any earlier one.</summary>
    Public Sub TransformGraphics(ByVal oTransform As MathTransform)
        Transform = If(Transform Is Nothing, oTransform, CType(Transform.Multiply(oTransform), MathTransform))
    End Sub

    Public Sub showGraphics()
        IsShown = True
    End Sub

    Public Sub CleanUP()
        Items.Clear()
        IsShown = False
    End Sub

End Class
