Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Geometry

Namespace Aen1Helper
Public Class Functions
#Region "執行在AutoCAD一般functions"

    ''' <summary>
    ''' Returns True only when the selection is non-empty, contains only Line objects, and the
    ''' active document's name ends with "Drawing1.dwg". Otherwise it returns False.
    ''' </summary>
    Private Function ShowMyTab(ByVal selObj As Object) As Boolean
        Dim result As Boolean = False
        Dim mySelection As Autodesk.AutoCAD.Windows.Data.Selection = selObj
        ' Or evaluates both operands, so ContainsOnly runs even when Count is zero.
        If mySelection.Count < 1 Or Not mySelection.ContainsOnly("Line") Then
            Return False
        End If

        If Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Name.EndsWith("Drawing1.dwg") Then
            result = True
        Else
            result = False
        End If
        Return result
    End Function

#End Region

End Class
End Namespace
