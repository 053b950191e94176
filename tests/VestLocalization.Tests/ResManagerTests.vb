Imports Xunit
Imports VestLocalization

Public Class ResManagerTests

    <Fact>
    Public Sub GetString_GivesEnglishTextForAKeyTheCodeUses()
        Dim oRes As New ResManager()
        Assert.Equal("A part document should be opened for this command to run properly",
                     oRes.GetString("APartDocumentShouldBeOpenedForThisCommandToRunProperly"))
        Assert.Equal("Error", oRes.GetString("Error"))
    End Sub

    <Fact>
    Public Sub GetString_UnknownKeyComesBackAsTheKey()
        Assert.Equal("NoSuchKeyAnywhere", New ResManager().GetString("NoSuchKeyAnywhere"))
    End Sub

    <Fact>
    Public Sub UpdateFromResourceFile_SetsNestedControlTextsAndToolTipsTheFileNames()
        Using oForm As New Form(), oPanel As New Panel(), oLabel As New Label(), oOther As New Label(), oButton As New Button()
            oLabel.Name = "DesignJob" : oLabel.Text = "designer"
            oOther.Name = "NotInFile" : oOther.Text = "designer"
            oButton.Name = "AddNew"
            oPanel.Controls.Add(oLabel) : oForm.Controls.Add(oPanel) : oForm.Controls.Add(oOther) : oForm.Controls.Add(oButton)
            Dim oTip As New ToolTip()
            Dim oRes As New ResManager()
            oRes.UpdateFromResourceFile(oForm.Controls, "Geometry")
            oRes.UpdateToolTipFromResourseFile(oForm.Controls, oTip)
            Assert.Equal("Geometry design job", oLabel.Text)
            Assert.Equal("designer", oOther.Text)
            Assert.Equal("Add new", oTip.GetToolTip(oButton))
        End Using
    End Sub

End Class
