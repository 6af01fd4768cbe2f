''' <summary>
''' Decrypts the connection string kept in DBConnect.ini: AES-256 (Rijndael with 128-bit blocks),
''' CBC mode, PKCS7 padding, under the project's own fixed key and IV; the cipher text is Base64
''' and the plain text UTF-8. The README gives the openssl command that makes such a value.
''' </summary>
Public Class Rijndael
    Friend Shared ReadOnly Key As Byte() = Global.System.Text.Encoding.ASCII.GetBytes("SmartGenerate-DBConnect-Key-2016")
    Friend Shared ReadOnly IV As Byte() = Global.System.Text.Encoding.ASCII.GetBytes("SmartGenerate-IV")

    ''' <summary>Throws when the text is not Base64 or was not encrypted under this key.</summary>
    Public Shared Function Decrypt(ByVal text As String) As String
        Using aes As New Global.System.Security.Cryptography.RijndaelManaged
            Dim cipher As Byte() = Convert.FromBase64String(text)
            Dim plain As Byte() = aes.CreateDecryptor(Key, IV).TransformFinalBlock(cipher, 0, cipher.Length)
            Return Global.System.Text.Encoding.UTF8.GetString(plain)
        End Using
    End Function
End Class
