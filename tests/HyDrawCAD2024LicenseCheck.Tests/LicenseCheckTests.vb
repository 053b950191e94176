' Runs the licence check and its two forms against a licensing service that refuses every request,
' and checks that each path refuses with its own message. The forms are shown and pumped with
' DoEvents, so their load code runs before any control is read or clicked.
Imports System.IO
Imports HyDrawCAD2024_LicenseCheck
Imports Xunit

' The FlexNet stand-in (stubs/FlexNet) always refuses: these tests show each path refusing with its own message.
Public Class LicenseCheckTests

    ''' <summary>
    ''' Searches every nested control by name and takes the first match; with no match the index
    ''' throws, and a control of another type fails the cast.
    ''' </summary>
    Private Shared Function Find(Of T As Control)(form As Form, name As String) As T
        Return DirectCast(form.Controls.Find(name, True)(0), T)
    End Function

    <Fact>
    Public Sub CheckLicenseOnCommandRunRefusesWithItsMessage()
        Dim message As String = String.Empty
        Assert.False(New CLicenseCheck().CheckLicenseOnCommandRun(message))
        Assert.Contains("HyDrawCAD2024", message)
        Assert.Contains("No licence", message)
    End Sub

    <Fact>
    Public Sub AuthorizationWizardOffersNoTrialAndRefusesTheActivationResponse()
        ' The stand-alone lock is set before the form is built, and the settings test reads it
        ' back as the checked radio button.
        MLicenseCheck.oUtility.LockIsStandAlone = True
        LicenseAuthorization.SetResourceManager(New VestLocalization.ResManager)
        ' GetTempFileName creates the file; its path is typed into the licence code box as the
        ' response to submit.
        Dim responseFile As String = Path.GetTempFileName()
        File.WriteAllText(responseFile, "<Response>Activation</Response>")
        Using wizard As New LicenseAuthorization(ActivityModes.Activation, False)
            wizard.Show()
            Application.DoEvents()
            ' A disabled RunHyDraw after load means no trial run is offered.
            Assert.False(wizard.RunHyDraw.Enabled)
            wizard.BtnNextFrameServer.PerformClick()
            wizard.TextLicenseCode.Text = responseFile
            wizard.RadEnter.Checked = True
            wizard.CommandNextSubmitAuthorize.PerformClick()
            Assert.Contains("not accepted", Find(Of Label)(wizard, "LblLable").Text)
            wizard.Close()
        End Using
        File.Delete(responseFile)
    End Sub

    <Fact>
    Public Sub LicenseSettingsShowsEmptyTrustedStorage()
        MLicenseCheck.oUtility.LockIsStandAlone = True
        Using settings As New FLicenseSettings()
            settings.Show()
            Application.DoEvents()
            Assert.True(Find(Of RadioButton)(settings, "RadioButtonStandAlone").Checked)
            Assert.Equal(String.Empty, Find(Of TextBox)(settings, "TxtLicenseStatus").Text)
            settings.Close()
        End Using
    End Sub

End Class
