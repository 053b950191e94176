Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports VESTReadCavityData985.Extensions.classes

''' <summary>Picks the objects a command works on from what is selected in the part.</summary>
Public Class Utility

    Public Enum SelectionObject
        oCavity = 1
        oFace = 2
        oPoint = 3
    End Enum

    Private ReadOnly oApp As SldWorks
    Private ReadOnly oPartDoc As ModelDoc2
    Private ReadOnly LengthUnit As swLengthUnit_e

    Public Sub New(ByVal swApp As SldWorks, ByVal oDoc As ModelDoc2, ByVal nLengthUnit As swLengthUnit_e)
        oApp = swApp
        oPartDoc = oDoc
        LengthUnit = nLengthUnit
    End Sub

    ''' <summary>
    ''' The selected objects of the kind: for cavities, the selected features (or the features of
    ''' selected faces) that hold cavity data, each once; for faces and points, those selected.
    ''' </summary>
    Public Function SelectObject(ByVal nKind As SelectionObject, ByVal oPoint As Object, ByVal bMultiple As Boolean, ByVal bShowMessage As Boolean, ByVal bKeepSelection As Boolean,
                                 ByRef strAngle As String, ByVal nMark As Integer, ByVal oFilter As Object, ByVal oExclude As Object) As Collection
        Dim colObjects As New Collection
        Dim oSelection As SelectionMgr = oPartDoc.SelectionManager
        For i As Integer = 1 To oSelection.GetSelectedObjectCount()
            Dim oItem As Object = oSelection.GetSelectedObject5(i)
            Select Case nKind
                Case SelectionObject.oCavity
                    If TypeOf oItem Is Face2 Then oItem = CType(oItem, Face2).GetFeature()
                    If TypeOf oItem Is Feature AndAlso New CavityData(oApp, oItem, oPartDoc, LengthUnit).PrepareCavityForRead() AndAlso Not colObjects.Cast(Of Object)().Contains(oItem) Then colObjects.Add(oItem)
                Case SelectionObject.oFace
                    If TypeOf oItem Is Face2 Then colObjects.Add(oItem)
                Case SelectionObject.oPoint
                    If TypeOf oItem Is SketchPoint Then colObjects.Add(oItem)
            End Select
        Next
        If Not bKeepSelection Then oPartDoc.ClearSelection2(True)
        Return colObjects
    End Function

End Class
