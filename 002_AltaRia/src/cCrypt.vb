Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Encrypts a text with AES: the key, of keySize bits, is derived from the password with a random
''' salt. EncryptedString holds salt, IV and cipher text as Base64.
''' </summary>
Public Class cCrypt
    Public EncryptedString As String = ""

    Public Sub Encrypt(ByVal keySize As Integer, ByVal text As String, ByVal password As String)
        Dim salt(15) As Byte
        Using rng As New RNGCryptoServiceProvider()
            rng.GetBytes(salt)
        End Using
        Using aes As New RijndaelManaged()
            aes.KeySize = keySize
            aes.Key = New Rfc2898DeriveBytes(password, salt).GetBytes(keySize \ 8)
            aes.GenerateIV()
            Dim plain() As Byte = Encoding.UTF8.GetBytes(text)
            Dim cipher() As Byte = aes.CreateEncryptor().TransformFinalBlock(plain, 0, plain.Length)
            EncryptedString = Convert.ToBase64String(salt.Concat(aes.IV).Concat(cipher).ToArray())
        End Using
    End Sub
End Class
