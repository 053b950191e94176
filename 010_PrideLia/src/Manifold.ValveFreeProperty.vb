' Writes a string into one of fifteen numbered Free properties of an untyped object, chosen by a
' 1-based index; Option Strict Off is what lets those property names resolve at run time.
Option Strict Off
Option Explicit On
Imports System.Math
Imports VB = Microsoft.VisualBasic
Imports ADODB
Imports Microsoft.VisualBasic.DateInterval

Partial Public Class Manifold


    ''' <summary>
    ''' Because the object is late-bound, a missing FreeN member fails only when that case runs.
    ''' </summary>
    Private Sub SetValveFreeProperty(ByRef oComProp As Object, ByVal index As Integer, ByVal value As String)
        ' For example, index 3 sets Free3. Index 0, negative numbers or anything above 15 match no
        ' case, so the call does nothing.
        Select Case index
            Case 1
                oComProp.Free1 = value
            Case 2
                oComProp.Free2 = value
            Case 3
                oComProp.Free3 = value
            Case 4
                oComProp.Free4 = value
            Case 5
                oComProp.Free5 = value
            Case 6
                oComProp.Free6 = value
            Case 7
                oComProp.Free7 = value
            Case 8
                oComProp.Free8 = value
            Case 9
                oComProp.Free9 = value
            Case 10
                oComProp.Free10 = value
            Case 11
                oComProp.Free11 = value
            Case 12
                oComProp.Free12 = value
            Case 13
                oComProp.Free13 = value
            Case 14
                oComProp.Free14 = value
            Case 15
                oComProp.Free15 = value
        End Select
    End Sub

End Class
