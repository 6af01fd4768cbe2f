Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Decrypts the settings that SystemConf stores encrypted: TripleDES under the project's own
''' fixed key, the cipher text written as Base64 and the plain text as UTF-8. An empty value stays
''' empty.
''' </summary>
Public Class SimpleTripleDES
    Friend Shared ReadOnly Key As Byte() = Encoding.ASCII.GetBytes("GalsaRia-SystemConf-Key!")
    Friend Shared ReadOnly IV As Byte() = Encoding.ASCII.GetBytes("GalsaRia")

    Public Function DecryptData(ByVal encryptedtext As String) As String
        If encryptedtext = "" Then Return ""
        Using des As New TripleDESCryptoServiceProvider
            Dim cipher As Byte() = Convert.FromBase64String(encryptedtext)
            Dim plain As Byte() = des.CreateDecryptor(Key, IV).TransformFinalBlock(cipher, 0, cipher.Length)
            Return Encoding.UTF8.GetString(plain)
        End Using
    End Function
End Class
