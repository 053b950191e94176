Imports Autodesk.AutoCAD.ApplicationServices

Partial Class FModifyMasterSubSys

    ''' <summary>
    ''' Saves the edited symbol drawing over the library drawing (MModifySymbol.mvrDwgPath), makes
    ''' its preview anew and closes the dialog. The symbol document is let go before it closes, so
    ''' its close does not run this form's close handlers on it a second time.
    ''' </summary>
    Private Sub cmdSave_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSave.Click
        Dim oSymbolDoc As Document = acDoc
        acDoc = Nothing
        If oSymbolDoc IsNot Nothing Then
            If oSymbolDoc.CommandInProgress = "" Then
                oSymbolDoc.CloseAndSave(mvrDwgPath)
            Else
                oSymbolDoc.SendStringToExecute(Chr(3) & Chr(3), True, False, False)
                oSymbolDoc.SendStringToExecute("_CLOSE ", True, False, False)
            End If
        End If
        Try
            SaveImage()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        End Try
        acDoc = Nothing
        Me.Close()
    End Sub

    ''' <summary>Fills listProps with the display names (column 2 of the display-property table).</summary>
    Private Sub LocadDisplayProperty()
        Dim oExtPort As New TalvaBex.ExternalPortData
        oDisplayPropTable = oExtPort.GetDisplayProperties
        oExtPort.Dispose()
        For nRowIndex As Integer = 0 To oDisplayPropTable.Rows.Count - 1
            listProps.Items.Add(oDisplayPropTable.Rows(nRowIndex).Item(2))
        Next
    End Sub

End Class
