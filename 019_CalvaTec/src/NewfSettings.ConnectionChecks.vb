Imports System.Data.OleDb
Imports System.Windows.Forms
Partial Public Class NewfSettings
    Inherits System.Windows.Forms.Form

#Region "Non event Code"
    ''' <summary>
    ''' Tests the library connection chosen in DataPathCtl1 by opening an OLE DB connection and
    ''' disposing it straight away; returns True only when Open succeeds, and on failure shows the
    ''' error in a message box titled with the form's caption and returns False.
    ''' </summary>
    Private Function Checkconnection() As Boolean
        Dim sSQLServerName As String
        Dim sUserName As String
        Dim sPWD As String
        Dim sDatabase As String

        ' Any state other than the Local radio button being checked falls through to the corporate
        ' fields, so exactly one set of four values is used.
        If DataPathCtl1.RBtnLocal.Checked = True Then
            sSQLServerName = DataPathCtl1.TxtLocalServerNameSQL.Text.Trim()
            sUserName = DataPathCtl1.TxtLocalUserNameSQL.Text.Trim()
            sPWD = DataPathCtl1.TxtLocalPwdSQL.Text.Trim()
            sDatabase = DataPathCtl1.TxtLocalDatabasenameSQL.Text.Trim()
        Else
            sSQLServerName = DataPathCtl1.TxtCorporateServerNameSQL.Text.Trim()
            sUserName = DataPathCtl1.TxtCorporateUserNameSQL.Text.Trim()
            sPWD = DataPathCtl1.TxtCorporatePwdSQL.Text.Trim()
            sDatabase = DataPathCtl1.TxtCorporateDatabasenameSQL.Text.Trim()
        End If

        ' All values are trimmed before they are joined; for example server SRV1 and database Lib
        ' give Data Source=SRV1;Initial Catalog=Lib, with the provider name taken from the shared
        ' utility.
        Dim sConn As String = "Provider=" + CommonFunc.oUtility.SQLProvider + ";Data Source=" + sSQLServerName + ";Initial Catalog=" + sDatabase + ";User ID=" + sUserName + ";Password=" + sPWD + ";"

        Dim dbCon As OleDbConnection = New OleDbConnection(sConn)

        Try
            dbCon.Open()
        Catch ex As Exception
            ' Only an exact match of the server's login-failure text, built with the trimmed user
            ' name, adds the credentials hint; any other failure, such as an unreachable server,
            ' shows the raw message alone.
            If ex.Message.Equals("Login failed for user '" + sUserName + "'.") Then
                MsgBox("Error : " & ex.Message & vbNewLine & "Either user name or password is incorrect. ", MsgBoxStyle.OkOnly, Text)
            Else
                MsgBox("Error : " & ex.Message, MsgBoxStyle.OkOnly, Text)
            End If

            Return False
        Finally
            ' Finally runs after both the Return False and the normal path, so the connection is
            ' released whether or not Open succeeded.
            dbCon.Dispose()
            dbCon = Nothing
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Checks the tools library by opening three catalogs, named by TextMDInch, TextMDMM and
    ''' TextMDCommon, on one server with one set of credentials; all three must open for the result
    ''' to be True.
    ''' </summary>
    Private Function Checkconnectionformdtools() As Boolean
        Dim sSQLServerName As String
        Dim sUserName As String
        Dim sPWD As String
        sSQLServerName = MdToolsLibraryCtl1.TxtMDToolsServerNameSQL.Text.Trim()
        sUserName = MdToolsLibraryCtl1.TxtMDToolsUserNameSQL.Text.Trim()
        sPWD = MdToolsLibraryCtl1.TxtMDToolsPwdSQL.Text.Trim()

        Dim sConnString As String = "Provider=" + CommonFunc.oUtility.SQLProvider + ";Data Source=" + sSQLServerName + ";Initial Catalog=" + MdToolsLibraryCtl1.TextMDInch.Text.Trim() + ";User ID=" + sUserName + ";Password=" + sPWD + ";"

        Dim sDbMDMM As String = "Provider=" + CommonFunc.oUtility.SQLProvider + ";Data Source=" + sSQLServerName + ";Initial Catalog=" + MdToolsLibraryCtl1.TextMDMM.Text.Trim() + ";User ID=" + sUserName + ";Password=" + sPWD + ";"


        Dim sDbCommon As String = "Provider=" + CommonFunc.oUtility.SQLProvider + ";Data Source=" + sSQLServerName + ";Initial Catalog=" + MdToolsLibraryCtl1.TextMDCommon.Text.Trim() + ";User ID=" + sUserName + ";Password=" + sPWD + ";"



        Dim dbCon1 As OleDbConnection = New OleDbConnection(sConnString)
        Dim dbCon2 As OleDbConnection = New OleDbConnection(sDbMDMM)
        Dim dbCon3 As OleDbConnection = New OleDbConnection(sDbCommon)

        Try
            ' Connections open in order, so the first failure skips the rest and its message is
            ' the one shown; the Finally block still disposes all three, including any that never
            ' opened.
            dbCon1.Open()
            dbCon2.Open()
            dbCon3.Open()

        Catch ex As Exception
            If ex.Message.Equals("Login failed for user '" + sUserName + "'.") Then
                MsgBox("Error : " & ex.Message & vbNewLine & "Either user name or password is incorrect. ", MsgBoxStyle.OkOnly, Text)
            Else
                MsgBox("Error : " & ex.Message, MsgBoxStyle.OkOnly, Text)
            End If
            Return False
        Finally
            dbCon1.Dispose()
            dbCon2.Dispose()
            dbCon3.Dispose()
            dbCon1 = Nothing
            dbCon2 = Nothing
            dbCon3 = Nothing
        End Try
        Return True
    End Function

#End Region
    Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnCancel.Click
        ' Setting DialogResult before Close lets a caller that used ShowDialog read Cancel.
        DialogResult = DialogResult.Cancel
        Close()
    End Sub

    Private Sub BtnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnHelp.Click
        Try

            ' An empty path from the configuration file means nothing is launched and no message
            ' appears; a non-empty path goes to the shell, so a missing file or an unassociated
            ' file type ends in the Catch block.
            Dim strPath As String = HyDrawCAD2024_Utility.CUtility.GetUserManualFromConfigurationFile()
            If Not strPath = "" Then
                System.Diagnostics.Process.Start(strPath)
            End If
        Catch ex As Exception
            MsgBox(CommonFunc.resManager.GetString("FollowingErrorInUserManual") & Environment.NewLine & ex.Message, , CommonFunc.msgCaption)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a semicolon-separated list of the checked shapes in the fixed order Circle, Oval,
    ''' Rectangle, Square, DoubleLine, Custom; for example Oval and Custom checked give
    ''' "Oval;Custom", and nothing checked gives an empty string. A separator is added only when the
    ''' list already has an entry, so the result never starts or ends with a semicolon.
    ''' </summary>
    Private Function GetCheckedPortTypes() As String
        Dim activePortTypes As String = String.Empty
        Try
            If ExtrnalPortCtl1.chkCircle.Checked = True Then
                activePortTypes = "Circle"
            End If
            If ExtrnalPortCtl1.chkOval.Checked = True Then
                If Not activePortTypes = String.Empty Then
                    activePortTypes = activePortTypes & ";" & "Oval"
                Else
                    activePortTypes = "Oval"
                End If
            End If
            If ExtrnalPortCtl1.ChkRectangle.Checked = True Then
                If Not activePortTypes = String.Empty Then
                    activePortTypes = activePortTypes & ";" & "Rectangle"
                Else
                    activePortTypes = "Rectangle"
                End If
            End If
            If ExtrnalPortCtl1.ChkSquare.Checked = True Then
                If Not activePortTypes = String.Empty Then
                    activePortTypes = activePortTypes & ";" & "Square"
                Else
                    activePortTypes = "Square"
                End If
            End If
            If ExtrnalPortCtl1.ChkDline.Checked = True Then
                If Not activePortTypes = String.Empty Then
                    activePortTypes = activePortTypes & ";" & "DoubleLine"
                Else
                    activePortTypes = "DoubleLine"
                End If
            End If
            If ExtrnalPortCtl1.ChkCustom.Checked = True Then
                If Not activePortTypes = String.Empty Then
                    activePortTypes = activePortTypes & ";" & "Custom"
                Else
                    activePortTypes = "Custom"
                End If
            End If

        Catch ex As Exception

        End Try
        Return activePortTypes
    End Function

    Private Sub ExtrnalPortCtl1_PortChanged() Handles ExtrnalPortCtl1.PortChanged
        ' Each checkbox change reloads the gauge port options from the full current selection, not
        ' just from the shape that changed.
        Dim sCheckedPortTypes As String = GetCheckedPortTypes()
        GaugePortCtl1.LoadGaugePortSettings(sCheckedPortTypes, False)

    End Sub

    Private Sub NewfSettings_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        ' Runs on Shown rather than Load, so the placement is applied after the form has been
        ' displayed.
        HyDrawCAD2024_Utility.CUtility.GetFormLocationAsPerScreen(Me)
    End Sub
    Private Sub TreeAppSetting_Click(sender As Object, e As EventArgs) Handles TreeAppSetting.Click

    End Sub
End Class
