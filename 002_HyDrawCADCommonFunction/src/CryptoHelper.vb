' Converts strings to Base64 AES ciphertext in CBC mode and back, using one encryptor and
' decryptor pair shared by every call. SetEncryptor builds the pair lazily, and both text methods
' call it while any shared field is still Nothing, so callers need not call it first. Text passes
' through a CryptoStream as UTF-8.
Imports HyDrawCAD_CommonFunction
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

Namespace Global.HyDrawCAD_CommonFunction
Public Class CryptoHelper
    'AES加密
    Private Shared enc As UTF8Encoding
    Private Shared encryptor As ICryptoTransform
    Private Shared decryptor As ICryptoTransform

    ''' <summary>
    ''' Setup runs only while enc is Nothing; the 32-byte key selects AES-256 and the IV matches the
    ''' 16-byte block.
    ''' </summary>
    Public Shared Sub SetEncryptor()
        If enc Is Nothing Then
            Dim Key As Byte() = New Byte(31) {}
            Dim IV As Byte() = New Byte(15) {}

            Dim AES As New RijndaelManaged With {
            .Mode = CipherMode.CBC
        }
            enc = New UTF8Encoding()
            encryptor = AES.CreateEncryptor(Key, IV)
            decryptor = AES.CreateDecryptor(Key, IV)
        End If
    End Sub

    Public Shared Function EncryptText(sPlainText As String) As String
        ' Null, empty or whitespace-only input yields String.Empty, so such values do not
        ' round-trip.
        If String.IsNullOrWhiteSpace(sPlainText) Then Return String.Empty
        If encryptor Is Nothing OrElse decryptor Is Nothing OrElse enc Is Nothing Then SetEncryptor()

        Using eMem As New MemoryStream()
            Using eCrypt As CryptoStream = New CryptoStream(eMem, encryptor, CryptoStreamMode.Write)
                Using eWriter As StreamWriter = New StreamWriter(eCrypt, enc)
                    eWriter.Write(sPlainText)
                End Using
            End Using
            ' ToArray runs after the writer and CryptoStream are disposed, which writes the final
            ' padded block.
            Return Convert.ToBase64String(eMem.ToArray())
        End Using
    End Function

    Public Shared Function DecryptText(cipherText As String) As String
        If String.IsNullOrWhiteSpace(cipherText) Then Return String.Empty
        If encryptor Is Nothing OrElse decryptor Is Nothing OrElse enc Is Nothing Then SetEncryptor()

        ' Input that is not valid Base64 throws FormatException here.
        Dim eBytes As Byte() = Convert.FromBase64String(cipherText)
        Using dMem As New MemoryStream(eBytes)
            Using dCrypt As CryptoStream = New CryptoStream(dMem, decryptor, CryptoStreamMode.Read)
                Using decryptReader As StreamReader = New StreamReader(dCrypt, enc)
                    Return decryptReader.ReadToEnd()
                End Using
            End Using
        End Using
    End Function

End Class
End Namespace
