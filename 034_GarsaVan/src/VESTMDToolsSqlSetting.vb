' Holds the SQL library settings (server, login, password, three database names and library mode)
' and the symmetric encryption used for the login and password. The constructor builds one
' Rijndael CBC encryptor and decryptor pair from its key and IV arrays, and EncryptText and
' DecryptText reuse that pair for the life of the instance. Login and password are kept as Base64
' ciphertext, and their getters decrypt them unless IsSaveSetting is True. Setting LibraryMode
' also updates the shared Common_Data.UseSqlConnection flag.
Imports System
Imports System.Text
Imports System.IO
Imports System.Security.Cryptography

<Serializable()> _
Public Class VESTMDToolsSqlSetting
    ''' <summary>
    ''' Converts text to bytes before encryption and back after decryption; the constructor assigns
    ''' it again.
    ''' </summary>
    Dim enc As New UTF8Encoding()
    Dim encryptor As ICryptoTransform
    Dim decryptor As ICryptoTransform

    ''' <summary>
    ''' When False (the default), the UserName and Password getters decrypt the stored value; when
    ''' True, they return the stored ciphertext unchanged.
    ''' </summary>
    Friend IsSaveSetting As Boolean = False

    Public Enum LIBRARY_MODE
        LOCAL_LIBRARY = 0
        USING_SQL_LIBRARY = 1
    End Enum

#Region "Page 1: select library flag"

    Private _DataSource As String

    Public Property DataSource() As String
        Get
            Return _DataSource
        End Get
        Set(ByVal value As String)
            _DataSource = value
        End Set
    End Property

    ''' <summary>
    ''' The setter stores the value as given, so callers must pass text already encrypted with
    ''' EncryptText; with IsSaveSetting False, a value that is not Base64 ciphertext makes the
    ''' getter throw.
    ''' </summary>
    Public Property UserName() As String
        Get
            If IsSaveSetting Then
                Return _UserName
            Else
                Return DecryptText(_UserName)
            End If
        End Get
        Set(ByVal value As String)
            _UserName = value
        End Set
    End Property

    Public Property Password() As String
        Get
            If IsSaveSetting Then
                Return _Password
            Else
                Return DecryptText(_Password)
            End If
        End Get
        Set(ByVal value As String)
            _Password = value
        End Set
    End Property

    Public Property InchDatabase() As String
        Get
            Return _InchDatabase
        End Get
        Set(ByVal value As String)
            _InchDatabase = value
        End Set
    End Property

    Public Property MMDatabase() As String
        Get
            Return _MMDatabase
        End Get
        Set(ByVal value As String)
            _MMDatabase = value
        End Set
    End Property

    Public Property CommonDatabase() As String
        Get
            Return _CommonDatabase
        End Get
        Set(ByVal value As String)
            _CommonDatabase = value
        End Set
    End Property

#End Region

    Private _InchDatabase As String
    Private _MMDatabase As String
    Private _CommonDatabase As String
    Private _UserName As String
    Private _Password As String
    Private _LibraryMode As Integer

    ''' <summary>
    ''' Stored as an Integer; the setter compares against LOCAL_LIBRARY, so 0 clears
    ''' Common_Data.UseSqlConnection and any other value, not just 1, sets it.
    ''' </summary>
    Public Property LibraryMode() As Integer
        Get
            Return _LibraryMode
        End Get
        Set(ByVal Value As Integer)
            _LibraryMode = Value
            If Value = VESTMDToolsSqlSetting.LIBRARY_MODE.LOCAL_LIBRARY Then
                Common_Data.UseSqlConnection = False
            Else
                Common_Data.UseSqlConnection = True
            End If
        End Set

    End Property

    ''' <summary>
    ''' Builds the transforms once per instance; ciphertext can only be decrypted with the same key
    ''' and IV, and every instance builds its transforms from the same arrays.
    ''' </summary>
    Public Sub New()
        ' Placeholder key (32 bytes) and IV (16 bytes); supply the deployment's own values.
        Dim SimpleKey(31) As Byte
        Dim SimpleIV(15) As Byte

        Dim rm As New RijndaelManaged()

        rm.Mode = CipherMode.CBC
        enc = New UTF8Encoding()
        encryptor = rm.CreateEncryptor(SimpleKey, SimpleIV)
        decryptor = rm.CreateDecryptor(SimpleKey, SimpleIV)

    End Sub

    ''' <summary>
    ''' Returns String.Empty for Nothing or whitespace-only text. Otherwise the UTF-8 bytes go
    ''' through the encryptor, and FlushFinalBlock pads them to the 16-byte block, so "admin" (5
    ''' bytes) becomes 16 bytes of ciphertext and a 24-character Base64 string.
    ''' </summary>
    Friend Function EncryptText(ByVal sPlainText As String) As String

        Dim plainText() As Byte

        If sPlainText Is Nothing Then
            Return String.Empty
        End If
        If sPlainText.Trim() = "" Then
            Return String.Empty
        End If

        Dim memStream As New MemoryStream()
        Dim cryptStream As New CryptoStream(memStream, encryptor, CryptoStreamMode.Write)

        plainText = enc.GetBytes(sPlainText)
        cryptStream.Write(plainText, 0, plainText.Length)
        cryptStream.FlushFinalBlock()
        EncryptText = Convert.ToBase64String(memStream.ToArray())

        memStream.Close()
        cryptStream.Close()

    End Function

    ''' <summary>
    ''' Empty or whitespace input returns String.Empty; other input must be valid Base64, or
    ''' Convert.FromBase64String throws.
    ''' </summary>
    Friend Function DecryptText(ByVal CpherText As String) As String

        Dim memStream As MemoryStream
        Dim cryptStream As CryptoStream

        Dim plainTextBytes As Integer
        Dim decryptedBytes(-1) As Byte
        Dim cipherText() As Byte

        If CpherText Is Nothing Then
            Return String.Empty
        End If
        If CpherText.Trim() = "" Then
            Return String.Empty
        End If

        cipherText = Convert.FromBase64String(CpherText)
        memStream = New MemoryStream(cipherText)
        cryptStream = New CryptoStream(memStream, decryptor, CryptoStreamMode.Read)
        ' ReDim takes an upper bound, so the buffer has cipherText.Length + 1 bytes; padding makes
        ' the plaintext shorter than the ciphertext, so it always fits, e.g. 16 cipher bytes give
        ' a 17-byte buffer holding 5 plain bytes.
        ReDim decryptedBytes(cipherText.Length)
        Dim readCount As Integer
        plainTextBytes = 0
        ' Read may return fewer bytes than asked, so the loop keeps reading at the running offset
        ' until it returns 0.
        Do
            readCount = cryptStream.Read(decryptedBytes, plainTextBytes, decryptedBytes.Length - plainTextBytes)
            plainTextBytes += readCount
        Loop While readCount > 0

        memStream.Close()
        cryptStream.Close()

        ' Only the first plainTextBytes bytes are decoded, dropping the unused tail of the buffer.
        DecryptText = enc.GetString(decryptedBytes, 0, plainTextBytes)

    End Function

End Class
