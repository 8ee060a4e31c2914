''' <summary>
''' The encryption of the CRM protocol and of the log: TripleDES, its key and IV taken
''' from a SHA-256 hash of the key string, base64 text out.
''' </summary>
Public Class SimpleEncClass
    Private TripleDes As New Security.Cryptography.TripleDESCryptoServiceProvider

    Public Sub New(ByVal key As String)
        Dim hash As Byte() = Security.Cryptography.SHA256.Create().ComputeHash(Text.Encoding.UTF8.GetBytes(key))
        TripleDes.Key = hash.Take(24).ToArray
        TripleDes.IV = hash.Skip(24).Take(8).ToArray
    End Sub

    Public Function EncryptData(ByVal plaintext As String) As String
        Dim plaintextBytes As Byte() = Text.Encoding.UTF8.GetBytes(plaintext)
        Return Convert.ToBase64String(TripleDes.CreateEncryptor().TransformFinalBlock(plaintextBytes, 0, plaintextBytes.Length))
    End Function

    Public Function DecryptData(ByVal encryptedtext As String) As String
        Dim encryptedBytes As Byte() = Convert.FromBase64String(encryptedtext)
        Return Text.Encoding.UTF8.GetString(TripleDes.CreateDecryptor().TransformFinalBlock(encryptedBytes, 0, encryptedBytes.Length))
    End Function
End Class
