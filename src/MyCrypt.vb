Imports System.Security.Cryptography
Imports System.Text

Namespace Global.LormeNo
    ''' <summary>
    ''' Encrypts the passwords that the forms store in the registry (AES, key from the key text)
    ''' as Base64 text, and decrypts them.
    ''' </summary>
    Public Class MyCrypt
        ''' <summary>
        ''' Encrypt always uses this key text, while Decrypt takes its key as an argument, so text
        ''' encrypted here decrypts only when Decrypt is given this same key text.
        ''' </summary>
        Private Const CryptKey As String = "YOUR_CRYPT_KEY"

        Public Function Encrypt(ByVal text As String) As String
            Using aes As Aes = Create(CryptKey)
                Dim data() As Byte = Encoding.UTF8.GetBytes(text)
                Return Convert.ToBase64String(aes.CreateEncryptor().TransformFinalBlock(data, 0, data.Length))
            End Using
        End Function

        ''' <summary>
        ''' Text that is not valid Base64 throws a FormatException before any decryption is tried.
        ''' </summary>
        Public Function Decrypt(ByVal text As String, ByVal key As String) As String
            Using aes As Aes = Create(key)
                Dim data() As Byte = Convert.FromBase64String(text)
                Return Encoding.UTF8.GetString(aes.CreateDecryptor().TransformFinalBlock(data, 0, data.Length))
            End Using
        End Function

        ''' <summary>
        ''' The AES key is the SHA-256 hash of the key text's UTF-8 bytes, which gives 32 bytes for
        ''' AES-256. The IV is the MD5 hash of that key, which gives 16 bytes, one block. The same
        ''' key text therefore always yields the same key and IV, with the Aes defaults of CBC and
        ''' PKCS7 padding.
        ''' </summary>
        Private Function Create(ByVal key As String) As Aes
            Dim aes As Aes = Aes.Create()
            Dim hash() As Byte = SHA256.Create().ComputeHash(Encoding.UTF8.GetBytes(key))
            aes.Key = hash
            aes.IV = MD5.Create().ComputeHash(hash)
            Return aes
        End Function
    End Class
End Namespace
