''' <summary>The HyDrawCAD ribbon's entry points that the event handler calls.</summary>
Public Class clsRibbonMenu

    ''' <summary>The licence check every command passes at its start (HyDrawCAD2024_LicenseCheck).</summary>
    Public Shared Function LicenseCheck() As Boolean
        Dim strMessage As String = String.Empty
        Return New HyDrawCAD2024_LicenseCheck.CLicenseCheck().CheckLicenseOnCommandRun(strMessage)
    End Function

    ''' <summary>
    ''' Brings the ribbon's buttons up to date with the drawing. The HyDrawCAD ribbon tab is not in
    ''' the repo and the AutoCAD stand-in shows no ribbon, so there is nothing to refresh.
    ''' </summary>
    Public Sub RefreshRibbonMenu()
    End Sub
End Class
