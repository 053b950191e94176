' Holds the SQL Server library connection settings as a serializable object: server, three
' database names, login, password and a library mode. Login and password are stored as Base64 text
' produced by a Rijndael CBC transform that the constructor builds once per instance. The setters
' keep whatever string they receive, so callers must run EncryptText first. The UserName and
' Password getters decrypt on each read unless IsSaveSetting is True, in which case they return
' the stored text unchanged. Setting LibraryMode also updates the shared
' Common_Data.UseSqlConnection flag.
Imports System.Windows.Forms
Imports System.IO
Imports System.Security.Cryptography
Imports Microsoft.VisualBasic
Imports System.Text
Imports System.Math
Imports IxmeMex.VESTMDToolsSqlSetting

<Serializable()> _
Public Class VESTMDToolsSqlSetting

    Private enc As New System.Text.UTF8Encoding
    ''' <summary>
    ''' Created once in New and reused by every EncryptText and DecryptText call on this instance.
    ''' </summary>
    Private encryptor, decryptor As ICryptoTransform
    ''' <summary>
    ''' When True, UserName and Password return the stored text as is instead of decrypting it;
    ''' Friend, so only code in this assembly can toggle it.
    ''' </summary>
    Friend IsSaveSetting As Boolean = False
    Private _DataSource As String
    Private _InchDatabase As String
    Private _MMDatabase As String
    Private _CommonDatabase As String
    Private _UserName As String
    Private _Password As String
    Private _LibraryMode As Integer


    Public Property DataSource() As String
        Get
            Return _DataSource
        End Get
        Set(ByVal Value As String)
            _DataSource = Value
        End Set
    End Property

    Public Property UserName() As String
        Get
            If IsSaveSetting Then Return _UserName

            ' The stored value is expected to be Base64 ciphertext from EncryptText; it is
            ' decrypted again on every read.
            Return DecryptText(_UserName)
        End Get
        Set(ByVal Value As String)
            _UserName = Value
        End Set
    End Property
    Public Property Password() As String
        Get
            If IsSaveSetting Then Return _Password

            Return DecryptText(_Password)

        End Get
        Set(ByVal Value As String)
            _Password = Value
        End Set
    End Property

    Public Property InchDatabase() As String
        Get
            Return _InchDatabase
        End Get
        Set(ByVal Value As String)
            _InchDatabase = Value
        End Set
    End Property
    Public Property MMDatabase() As String
        Get
            Return _MMDatabase
        End Get
        Set(ByVal Value As String)
            _MMDatabase = Value
        End Set
    End Property

    Public Property CommonDatabase() As String
        Get
            Return _CommonDatabase
        End Get
        Set(ByVal Value As String)
            _CommonDatabase = Value
        End Set
    End Property

    Public Property LibraryMode() As Integer
        Get
            Return _LibraryMode
        End Get
        Set(ByVal Value As Integer)
            _LibraryMode = Value
            ' Any nonzero value enables the SQL connection, for example the 1 that SelectLibrary
            ' assigns when its checkbox is ticked; only 0 disables it.
            If (Value = 0) Then
                Common_Data.UseSqlConnection = False
            Else
                Common_Data.UseSqlConnection = True
            End If
        End Set
    End Property

    Public Sub New()
        ' Placeholder: supply the 32-byte key and 16-byte IV
        Dim Key() As Byte = New Byte(31) {}
        Dim IV() As Byte = New Byte(15) {}
        ' With the default PKCS7 padding, output is rounded up to whole 16-byte blocks, e.g. a
        ' 5-byte UTF-8 string encrypts to 16 bytes, which becomes 24 Base64 characters.
        Dim RMCrypto As New RijndaelManaged
        RMCrypto.Mode = CipherMode.CBC
        enc = New UTF8Encoding
        encryptor = RMCrypto.CreateEncryptor(Key, IV)
        decryptor = RMCrypto.CreateDecryptor(Key, IV)


    End Sub
    ''' <summary>
    ''' Encrypts a string and returns the result as Base64 text
    ''' </summary>
    ''' <param name="sPlainText"></param>
    ''' <remarks></remarks>

    Friend Function EncryptText(ByVal sPlainText As String) As String
        ' Null or whitespace-only input yields an empty string rather than ciphertext, so blank
        ' credentials stay empty and DecryptText returns empty for them too.
        If sPlainText Is Nothing Then
            Return String.Empty
        End If
        If sPlainText.Trim() = "" Then
            Return String.Empty
        End If
        Dim msEncrypt As New MemoryStream
        Dim csEncrypt As New CryptoStream(msEncrypt, encryptor, CryptoStreamMode.Write)
        Dim bPlain() As Byte = enc.GetBytes(sPlainText)
        csEncrypt.Write(bPlain, 0, bPlain.Length)
        ' Writes the final padded block into msEncrypt; reading the stream before this would drop
        ' that block.
        csEncrypt.FlushFinalBlock()
        Dim sEncText As String = Convert.ToBase64String(msEncrypt.ToArray)
        msEncrypt.Close()
        csEncrypt.Close()
        Return sEncText

    End Function

    ''' <summary> Decrypts a Base64 encrypted string  </summary>
    ''' <param name="CpherText"></param>
    ''' <remarks></remarks>

    Friend Function DecryptText(ByVal CpherText As String) As String

        If CpherText Is Nothing Then
            Return String.Empty
        End If
        If CpherText.Trim() = "" Then
            Return String.Empty
        End If

        ' Throws FormatException if the text is not valid Base64, for example a plain value
        ' assigned without going through EncryptText.
        Dim bCypher As Byte() = Convert.FromBase64String(CpherText)

        Dim msEncrypt As New MemoryStream(bCypher)
        Dim csDecrypt As New CryptoStream(msEncrypt, decryptor, CryptoStreamMode.Read)
        ' VB array bounds are upper indexes, so this buffer holds bCypher.Length + 1 bytes;
        ' plaintext with padding removed is never longer than the ciphertext, and only the Read
        ' count of bytes is decoded.
        Dim bText(bCypher.Length) As Byte
        Dim Read As Integer = csDecrypt.Read(bText, 0, bText.Length)
        msEncrypt.Close()
        csDecrypt.Close()
        Return enc.GetString(bText, 0, Read)
    End Function

    ''' <summary>
    ''' Public entry point to EncryptText, which is Friend and otherwise unreachable outside the
    ''' assembly.
    ''' </summary>
    Public Function EncryptTextfromMDToolsSettings(ByVal sPlainText As String) As String

        Return EncryptText(sPlainText)

    End Function

End Class
