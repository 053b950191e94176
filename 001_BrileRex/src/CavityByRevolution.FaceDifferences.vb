Imports SolidWorks.Interop.sldworks
Imports VESTCavityStructure985

Partial Public Class CavityByRevolution

    ''' <summary>
    ''' The offset of an engraving from its cavity's centre (measured on the side strFromSide the
    ''' cavity was placed on) turned onto the side strToSide it is placed on now: the same side
    ''' keeps it, an adjacent side turns it by 90 degrees, the opposite side by 180.
    ''' </summary>
    Private Sub CalculateFaceDifferences(ByVal strFromSide As String, ByVal strToSide As String, ByVal oStamp As stampinfo, ByRef vPoints() As Double)
        Dim d() As Double = {oStamp.DiffInXCor, oStamp.DiffInYcor, oStamp.DiffInZcor}
        Dim a() As Double = SideNormal(strFromSide), b() As Double = SideNormal(strToSide)
        vPoints = d
        If a Is Nothing OrElse b Is Nothing OrElse a.SequenceEqual(b) Then Exit Sub
        Dim k() As Double = {a(1) * b(2) - a(2) * b(1), a(2) * b(0) - a(0) * b(2), a(0) * b(1) - a(1) * b(0)}
        If k.All(Function(v) v = 0) Then
            ' Opposite sides: half a turn about an axis lying in the side.
            k = If(a(0) = 0, New Double() {1, 0, 0}, New Double() {0, 1, 0})
            Dim dDot As Double = k(0) * d(0) + k(1) * d(1) + k(2) * d(2)
            vPoints = {2 * dDot * k(0) - d(0), 2 * dDot * k(1) - d(1), 2 * dDot * k(2) - d(2)}
        Else
            ' Adjacent sides: a quarter turn about k = a x b.
            Dim dDot As Double = k(0) * d(0) + k(1) * d(1) + k(2) * d(2)
            vPoints = {k(1) * d(2) - k(2) * d(1) + dDot * k(0), k(2) * d(0) - k(0) * d(2) + dDot * k(1), k(0) * d(1) - k(1) * d(0) + dDot * k(2)}
        End If
    End Sub

    ''' <summary>The outward normal of a block side as FenleVio's DecideFaceSide names it (A=+Y, B=+Z, C=-Y, D=-X, E=+X, F=-Z).</summary>
    Private Shared Function SideNormal(ByVal strSide As String) As Double()
        Select Case Trim(strSide)
            Case "A" : Return {0, 1, 0}
            Case "B" : Return {0, 0, 1}
            Case "C" : Return {0, -1, 0}
            Case "D" : Return {-1, 0, 0}
            Case "E" : Return {1, 0, 0}
            Case "F" : Return {0, 0, -1}
        End Select
        Return Nothing
    End Function

End Class

Partial Public Class EditCavity

    ''' <summary>Draws the envelope of the cavity structure around the sketch point into the sketch open in the part.</summary>
    Private Function CreateEnvelope(ByVal oCavStruct As CCavityStructure, ByVal oRefPt As SketchPoint, ByVal oDoc As ModelDoc2, ByVal oSelData As SelectData, ByVal FpBodyName As String) As Boolean
        Return New CavityByRevolution(swApp, oDoc, LengthUnit).CreateEnvelope(oCavStruct.EnvelopDimensions, oRefPt)
    End Function

End Class

Partial Public Class frmInsertCavity

    ''' <summary>Selects the library named in the list (ignoring case), else the first one.</summary>
    Private Sub SetActiveLibrary(ByVal lstLibraries As ListBox, ByVal strLibraryName As String)
        For nIndex As Integer = 0 To lstLibraries.Items.Count - 1
            If String.Equals(CStr(lstLibraries.Items(nIndex)), strLibraryName, StringComparison.OrdinalIgnoreCase) Then
                lstLibraries.SetSelected(nIndex, True)
                Exit Sub
            End If
        Next
        If lstLibraries.Items.Count > 0 Then lstLibraries.SetSelected(0, True)
    End Sub

End Class
