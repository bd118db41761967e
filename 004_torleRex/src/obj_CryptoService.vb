Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Symmetric encryption of text with a key phrase: AES with key and IV hashed from the phrase,
''' the result as Base64 text. Decrypting with another phrase or corrupt text throws
''' CryptographicException.
''' </summary>
Public NotInheritable Class obj_CryptoService
    Implements IDisposable

    Private _Aes As Aes

    Public Sub New(ByVal ivKey As String)
        _Aes = Aes.Create()
        Using lvSha As SHA256 = SHA256.Create(), lvMd5 As MD5 = MD5.Create()
            Dim lvKey As Byte() = Encoding.UTF8.GetBytes(If(ivKey, ""))
            _Aes.Key = lvSha.ComputeHash(lvKey)
            _Aes.IV = lvMd5.ComputeHash(lvKey)
        End Using
    End Sub

    Public Function EncryptData(ByVal ivPlainText As String) As String
        Dim lvBytes As Byte() = Encoding.UTF8.GetBytes(If(ivPlainText, ""))
        Using lvEncryptor As ICryptoTransform = _Aes.CreateEncryptor()
            Return Convert.ToBase64String(lvEncryptor.TransformFinalBlock(lvBytes, 0, lvBytes.Length))
        End Using
    End Function

    Public Function DecryptData(ByVal ivEncryptedText As String) As String
        Dim lvBytes As Byte()
        Try
            lvBytes = Convert.FromBase64String(If(ivEncryptedText, ""))
        Catch ex As FormatException
            Throw New CryptographicException(ex.Message, ex)
        End Try
        Using lvDecryptor As ICryptoTransform = _Aes.CreateDecryptor()
            Return Encoding.UTF8.GetString(lvDecryptor.TransformFinalBlock(lvBytes, 0, lvBytes.Length))
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        _Aes.Dispose()
    End Sub

End Class
