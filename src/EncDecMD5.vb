' Undoes the encryption that the Winlic service puts on its whole reply: Base64 text,
' TripleDES (ECB, PKCS7) keyed with the MD5 hash of the passphrase below.
Public Class EncDecMD5
    Private Const clave As String = "LordaTec ReadMac"

    Public Function DecryptPassword(ByVal texto As String) As String
        Dim md5 As New System.Security.Cryptography.MD5CryptoServiceProvider
        Dim des As New System.Security.Cryptography.TripleDESCryptoServiceProvider
        des.Key = md5.ComputeHash(System.Text.Encoding.ASCII.GetBytes(clave))
        des.Mode = System.Security.Cryptography.CipherMode.ECB
        des.Padding = System.Security.Cryptography.PaddingMode.PKCS7
        Dim cifrado As Byte() = Convert.FromBase64String(texto)
        Dim plano As Byte() = des.CreateDecryptor().TransformFinalBlock(cifrado, 0, cifrado.Length)
        Return System.Text.Encoding.ASCII.GetString(plano)
    End Function
End Class
