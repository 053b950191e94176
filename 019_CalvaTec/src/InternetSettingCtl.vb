Public Class InternetSettingCtl

    ''' <summary>
    ''' Switching the radio choice raises CheckedChanged on both buttons, so this refresh runs
    ''' twice; it only reads RadDirectConn.Checked, so the repeat does no harm.
    ''' </summary>
    Private Sub RadDirectConn_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadDirectConn.CheckedChanged
        ProxyRadSettings()
    End Sub

    ''' <summary>
    ''' Public so a caller can bring the proxy fields into line after setting the radio buttons in
    ''' code. The sign-in boxes are left alone here and follow ChkAuth.Checked only.
    ''' </summary>
    Public Sub ProxyRadSettings()
        If RadDirectConn.Checked = True Then
            TxtHost.Enabled = False
            TxtPort.Enabled = False
            ChkAuth.Enabled = False
        Else
            TxtHost.Enabled = True
            TxtPort.Enabled = True
            ChkAuth.Enabled = True
        End If
    End Sub

    Private Sub RadProxy_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadProxy.CheckedChanged
        ProxyRadSettings()
    End Sub

    Private Sub ChkAuth_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChkAuth.CheckedChanged
        ' Runs only when ChkAuth changes state, so the user name and password boxes keep their
        ' state while the checkbox is unchanged.
        If ChkAuth.Checked = True Then
            TxtUserName.Enabled = True
            TxtPwd.Enabled = True
        Else
            TxtUserName.Enabled = False
            TxtPwd.Enabled = False
        End If
    End Sub

End Class
