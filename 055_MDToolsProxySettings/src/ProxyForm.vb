' Edits proxy connection settings and stores them in a small text file. When the form is shown,
' FetchProxysettings finds the file through LocalSettingsPath, records that location in path,
' decodes the file and fills the controls. SaveBtn_Click validates the controls, encodes them
' again and overwrites the same file. The file holds two 0/1 flags for proxy use and
' authentication, then host, port, user name and password joined by semicolons and ended by an
' asterisk, with each character written as eight 0/1 characters. LongToBinary and BinaryToLong do
' the per-character bit conversion in each direction.
Imports System.IO

Public Class ProxyForm
    ''' <summary>
    ''' Settings file location. It is assigned only by FetchProxysettings, which the Shown handler
    ''' calls before any save can happen.
    ''' </summary>
    Public path As String
    Private CAPTION As String = "Proxy Settings"
    ''' <summary>
    ''' Loaded proxy and authentication flags. FetchProxysettings sets them, and the Shown handler
    ''' turns them into radio button and check box states. They keep their previous values when
    ''' reading fails.
    ''' </summary>
    Private IsProxyConn As Boolean
    Private IsProxyAuth As Boolean

#Region "Constructor"
    Public Sub New()
        InitializeComponent()
    End Sub
#End Region

#Region "Methods"
    ''' <summary>
    ''' Host and port are editable only in proxy mode. Both radio buttons' CheckedChanged handlers
    ''' call this, so switching either one ends in the same state.
    ''' </summary>
    Public Sub ProxyRadSettings()

        If (RadDirectConn.Checked = True) Then
            TxtHost.Enabled = False
            TxtPort.Enabled = False
        Else
            TxtHost.Enabled = True
            TxtPort.Enabled = True
        End If
    End Sub
#End Region

#Region "EventHandlers"
    Private Sub SaveBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveBtn.Click
        If Not validateFeilds() Then
            Exit Sub
        End If
        Dim host, port, username, pwd As String
        Dim ProxySettings As String = String.Empty
        host = String.Empty : port = String.Empty : username = String.Empty
        Dim str As String = String.Empty
        Dim sPwd As String = String.Empty

        ' The two flags come first as 1 or 0, each followed by a semicolon, and FetchProxysettings
        ' reads them back as the first two split fields.
        If RadProxy.Checked Then
            ProxySettings = (1) & ";"
        Else
            ProxySettings = (0) & ";"
        End If
        If ChkAuth.Checked Then
            ProxySettings += (1) & ";"
        Else
            ProxySettings += (0) & ";"
        End If
        host = TxtHost.Text.Trim & ";"
        port = TxtPort.Text.Trim & ";"
        username = TxtUserName.Text.Trim & ";"
        ' The asterisk marks the end of the password, so the reader can cut at its last
        ' occurrence. Values are trimmed, so surrounding spaces are not kept.
        pwd = TxtPwd.Text.Trim & "*"

        str = host + port + username + pwd
        Dim str2 As String = String.Empty

        Dim i As String
        ' Each character becomes exactly eight 0/1 characters. LongToBinary returns 64 bits in
        ' eight space-separated groups, and the last eight characters are the low byte, e.g.
        ' Asc("A") = 65 gives hex 41 and the group 01000001. The encoded text has no semicolons,
        ' so the reader's first split leaves it whole as the third field.
        For index As Integer = 0 To str.Length - 1
            i = LongToBinary(Asc(str.Substring(index, 1)), True)
            str2 += (i.Substring(i.Length - 8))
        Next

        ProxySettings += str2
        Try
            ' False overwrites the whole file. WriteLine plus vbCrLf leaves line-break characters
            ' after the bits, and ConvertBinaryToHex stops when it reaches them.
            Using sWriter As New StreamWriter(path, False)
                sWriter.WriteLine(ProxySettings & vbCrLf)
                sWriter.Close()
            End Using
        Catch ex As Exception
            ' On a write error the message is shown and the form stays open, so the user can try
            ' again.
            MsgBox(ex.Message, , CAPTION)
            Exit Sub
        End Try
        Me.Close()
    End Sub

    ''' <summary>
    ''' Checks run in order, and the first failure shows its message, focuses the offending box and
    ''' returns False. Proxy mode requires host and port, any host requires a numeric port, and
    ''' authentication requires both user name and password.
    ''' </summary>
    Private Function validateFeilds() As Boolean

        If RadProxy.Checked Then
            If TxtHost.Text.Trim = "" Then
                MsgBox("Enter host.", , CAPTION)
                TxtHost.Focus() : Return False
            ElseIf TxtPort.Text.Trim = "" Then
                MsgBox("Enter port.", , CAPTION)
                TxtPort.Focus() : Return False
            End If
        End If
        If TxtHost.Text.Trim <> "" Then
            If TxtPort.Text.Trim = "" Then
                MsgBox("Enter port.", , CAPTION)
                TxtPort.Focus() : Return False
            End If
            If Not (IsNumeric(TxtPort.Text.Trim())) Then
                MsgBox("Port should be numeric.", , CAPTION)
                TxtPort.Focus() : Return False
            End If
        End If
        ' A port entered in direct mode is still checked. It needs a host and must be a number
        ' from 1 to 65535, so 70000 fails here.
        If TxtPort.Text.Trim <> "" Then
            If TxtHost.Text.Trim = "" Then
                MsgBox("Enter host.", , CAPTION)
                TxtHost.Focus() : Return False
            End If
            If Not (IsNumeric(TxtPort.Text.Trim())) Then
                MsgBox("Port should be numeric.", , CAPTION)
                TxtPort.Focus() : Return False
            End If
            If CDbl(TxtPort.Text.Trim()) < 1 OrElse CDbl(TxtPort.Text.Trim()) > 65535 Then
                MsgBox("Port should be in between 1 to 65535.", , CAPTION)
                TxtPort.Focus() : Return False
            End If
        End If
        If ChkAuth.Checked Then
            If TxtUserName.Text.Trim <> "" Then
                If TxtPwd.Text.Trim = "" Then
                    MsgBox("Enter password.", , CAPTION)
                    TxtPwd.Focus() : Return False
                End If
            Else
                MsgBox("Enter Username.", , CAPTION)
                TxtUserName.Focus() : Return False
            End If

            ' This repeats the pairing check from the password side, so a blank password is
            ' reported even when the user name is present.
            If TxtPwd.Text.Trim <> "" Then
                If TxtUserName.Text.Trim = "" Then
                    MsgBox("Enter Username.", , CAPTION)
                    TxtUserName.Focus() : Return False
                End If
            Else
                MsgBox("Enter password.", , CAPTION)
                TxtPwd.Focus() : Return False
            End If

        End If
        Return True
    End Function

    Public Function FetchProxysettings(ByRef host As String, ByRef port As String, ByRef username As String, ByRef password As String, ByRef IsProxyConnection As Boolean, ByRef IsAuthRequired As Boolean) As Boolean
        ' Setting path before the Try gives SaveBtn_Click its target even when reading fails.
        path = LocalSettingsPath
        Try
            Dim sReader As New StreamReader(path)
            Dim str As String
            str = sReader.ReadToEnd

            sReader.Close()
            Dim strArray() As String
            strArray = (str.Split(";"c))


            ' Comparing a string with 0 converts it to a number, so "0" means off and any other
            ' number means on. An empty, blank or malformed file throws somewhere in these steps,
            ' and the method then returns False.
            If strArray(0) = 0 Then
                IsProxyConn = False
            Else
                IsProxyConn = True
            End If
            If (strArray(1) = 0) Then
                IsProxyAuth = False
            Else
                IsProxyAuth = True
            End If
            str = ConvertBinaryToHex(strArray(2))
            ' Limiting the split to four parts keeps any semicolons in the password inside the
            ' last field. The password then ends just before the last asterisk, and Substring
            ' throws if there is no asterisk.
            strArray = str.Split(New Char() {";"c}, 4)

            host = strArray(0)
            port = strArray(1)
            username = strArray(2)
            password = strArray(3).Substring(0, strArray(3).LastIndexOf("*"c))
            IsProxyConnection = IsProxyConn
            IsAuthRequired = IsProxyAuth
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Reads eight 0/1 characters at a time and appends the character with that code. When fewer
    ''' than eight remain, such as the line-break characters after the saved bits, Substring throws
    ''' and the catch returns the text decoded so far.
    ''' </summary>
    Public Function ConvertBinaryToHex(ByVal Str As String) As String
        Dim ConvertBack As String = String.Empty
        Dim binary_value As String
        Try
            For i As Integer = 0 To Str.Length - 1 Step 8

                binary_value = Str.Substring(i, 8)
                Dim l_value As Long = BinaryToLong(binary_value)
                ConvertBack = ConvertBack & Chr(CInt(l_value))
            Next
        Catch ex As Exception
            Return ConvertBack
        End Try
        Return ConvertBack
    End Function

    ''' <summary>
    ''' Builds 64 bits from the 16-digit hex form, four bits per digit. For example, 65 becomes
    ''' 0000000000000041 and ends in 0100 0001. With separate_bytes, a space follows every eight
    ''' bits, which gives 71 characters.
    ''' </summary>
    Private Function LongToBinary(ByVal long_value As Long, _
     Optional ByVal separate_bytes As Boolean = True) As String
        ' Get the value in hex.
        Dim hex_string As String = long_value.ToString("X")

        ' Add leading 0's so the string
        ' has 16 characters.
        hex_string = hex_string.PadLeft(16, "0"c)

        ' Convert the value into a binary string.
        Dim result As String = ""
        For c As Integer = 0 To 15
            ' Get the character value.
            Dim value As Integer = Integer.Parse( _
                hex_string.Substring(c, 1), _
                Globalization.NumberStyles.HexNumber)

            ' Convert into binary.
            Dim bit_value As Integer = &H8
            Dim bit_string As String = ""
            ' bit_value steps through 8, 4, 2, 1, so each hex digit is written most significant
            ' bit first.
            For b As Integer = 0 To 3
                If (value And bit_value) <> 0 Then
                    bit_string &= "1"
                Else
                    bit_string &= "0"
                End If
                bit_value \= 2
            Next b

            ' Add the bit string to the result.
            result = result & bit_string
        Next c

        ' Split the result into bytes.
        If separate_bytes Then
            Dim result2 As String = ""
            For b As Integer = 0 To result.Length - 8 Step 8
                result2 &= result.Substring(b, 8) & " "
            Next b
            ' Drops the space added after the last byte.
            result = result2.Substring(0, result2.Length - 1)
        End If

        Return result
    End Function

    ''' <summary>
    ''' Reverses LongToBinary. It accepts an optional &amp;B prefix and spaces, left-pads to 64 bits
    ''' and rebuilds the value four bits at a time. Within each group, position 3 counts 1 and
    ''' position 0 counts 8, so 0100 0001 gives hex 41 and returns 65.
    ''' </summary>
    Private Function BinaryToLong(ByVal binary_value As String) As Long
        ' Strip out spaces.
        binary_value = binary_value.Trim.ToUpper()
        If binary_value.StartsWith("&B") Then
            binary_value = binary_value.Substring(2)
        End If
        binary_value = binary_value.Replace(" ", "")

        ' Add leading 0's.
        binary_value = binary_value.PadLeft(64, "0"c)

        ' Convert the value into hexadecimal.
        Dim hex_string As String = ""
        For c As Integer = 0 To 15
            ' Get the character value.
            Dim value As Integer = 0
            Dim bit_multiplier As Integer = 1
            For b As Integer = 3 To 0 Step -1
                If binary_value.Substring(c * 4 + b, 1).Equals("1") Then _
                    value += bit_multiplier
                bit_multiplier *= 2
            Next b

            ' Convert into hex.
            hex_string &= value.ToString("X")
        Next c

        ' Convert back into a long.
        Return Long.Parse(hex_string, Globalization.NumberStyles.HexNumber)
    End Function

    Public ReadOnly Property GlobalSettingsPath() As String
        Get
            Dim CommonAppData As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
            Return CommonAppData & "\Fabrikam\MDTools"
        End Get
    End Property

    ''' <summary>
    ''' Prefers the shared application-data folder: if a test file can be created there, that
    ''' folder's ProxySettings.dat is used whether or not it exists yet. Otherwise, for example when
    ''' that folder is missing or not writable, it falls back to the user's application-data folder,
    ''' creating the folder and an empty settings file when needed.
    ''' </summary>
    Public ReadOnly Property LocalSettingsPath() As String
        Get
            Dim LocalPath As String
            Dim CommonAppPath As String = GlobalSettingsPath
            Try
                Dim TestWriter As New StreamWriter(CommonAppPath & "\TempProxySettings.dat")
                TestWriter.Close()
                TestWriter.Dispose()
                TestWriter = Nothing
                LocalPath = CommonAppPath & "\ProxySettings.dat"
            Catch ex As Exception
                StreamWriter.Null.Close()
                Dim UserAppPath As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\Fabrikam\MDTools"
                If Not Directory.Exists(UserAppPath) Then
                    Directory.CreateDirectory(UserAppPath)
                    createFile(UserAppPath)
                Else
                    createFile(UserAppPath)
                End If
                LocalPath = UserAppPath & "\ProxySettings.dat"
            End Try

            Return LocalPath
        End Get
    End Property

    Public Sub createFile(ByVal LocalPath As String)
        ' An existing file is never overwritten. The single blank line written here has no flags,
        ' so FetchProxysettings returns False for it. Write errors are ignored.
        If Not File.Exists(LocalPath & "\ProxySettings.dat") Then
            Try
                Using sWriter As New StreamWriter(LocalPath & "\ProxySettings.dat", False)
                    sWriter.WriteLine()
                    sWriter.Close()
                End Using
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Closes without writing, so the file keeps its previous content.
    ''' </summary>
    Private Sub cancelBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cancelBtn.Click
        Me.Close()
    End Sub

    Private Sub RadDirectConn_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadDirectConn.CheckedChanged
        ProxyRadSettings()
    End Sub

    ''' <summary>
    ''' Loads the saved values if possible, then applies the flags to the controls. Setting the
    ''' radio buttons raises their CheckedChanged handlers, which update whether host and port can
    ''' be edited.
    ''' </summary>
    Private Sub ProxyForm_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        Dim IsAuthRequired, IsProxyCon As Boolean
        Dim Host As String = String.Empty
        Dim Port As String = String.Empty
        Dim Username As String = String.Empty
        Dim Pwd As String = String.Empty
        If FetchProxysettings(Host, Port, Username, Pwd, IsProxyCon, IsAuthRequired) Then
            TxtHost.Text = Host.Trim
            TxtPort.Text = Port.Trim
            TxtUserName.Text = Username.Trim
            TxtPwd.Text = Pwd.Trim
            Me.IsProxyAuth = IsAuthRequired
            Me.IsProxyConn = IsProxyCon
        End If

        If IsProxyConn = True Then
            RadDirectConn.Checked = False
            RadProxy.Checked = True
        Else
            RadDirectConn.Checked = True
            RadProxy.Checked = False
        End If
        ' Enabled is set here as well because CheckedChanged is not raised when ChkAuth already
        ' has the requested value.
        If IsProxyAuth = True Then
            ChkAuth.Checked = True
            TxtUserName.Enabled = True
            TxtPwd.Enabled = True
        Else
            ChkAuth.Checked = False
            TxtUserName.Enabled = False
            TxtPwd.Enabled = False
        End If
    End Sub

    Private Sub RadProxy_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadProxy.CheckedChanged
        ProxyRadSettings()
    End Sub

    Private Sub ChkAuth_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkAuth.CheckedChanged
        If ChkAuth.Checked Then
            TxtUserName.Enabled = True
            TxtPwd.Enabled = True
        Else
            TxtUserName.Enabled = False
            TxtPwd.Enabled = False
        End If
    End Sub
#End Region

    Private Sub HelpBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpBtn.Click
        Try
            ' Opens the help document from the application folder with the program associated with
            ' it. Any failure, such as a missing file, is ignored.
            System.Diagnostics.Process.Start(My.Application.Info.DirectoryPath & "\Help\FluiPowerToolsConn.pdf")
        Catch ex As Exception
        End Try
    End Sub
End Class
