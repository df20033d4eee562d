' Replacement of the maker's RenleTro library (stand-in written for this project): RenleTro.Utility,
' the Security helpers (AES string encryption and HMAC-SHA256 hashing).
Imports System.Security.Cryptography

Namespace RenleTro.Utility

    Public NotInheritable Class Security
        Private Sub New()
        End Sub

        ''' <summary>AES (CBC, PKCS7) encryption of the text's UTF-8 bytes; Nothing counts as "".</summary>
        Public Shared Function EncryptStringAES(text As String, key() As Byte, iv() As Byte) As Byte()
            Using aes As Aes = Aes.Create(), enc = aes.CreateEncryptor(key, iv)
                Dim data = Encoding.UTF8.GetBytes(If(text, ""))
                Return enc.TransformFinalBlock(data, 0, data.Length)
            End Using
        End Function

        ''' <summary>The reverse of EncryptStringAES; no bytes give "".</summary>
        Public Shared Function DecryptStringAES(data() As Byte, key() As Byte, iv() As Byte) As String
            If data Is Nothing OrElse data.Length = 0 Then Return ""
            Using aes As Aes = Aes.Create(), dec = aes.CreateDecryptor(key, iv)
                Return Encoding.UTF8.GetString(dec.TransformFinalBlock(data, 0, data.Length))
            End Using
        End Function

        ''' <summary>Base64 of HMAC-SHA256 over the text, keyed with the key's UTF-8 bytes.</summary>
        Public Shared Function EncryptStringHMACSHA256AsBase64(text As String, key As String) As String
            Using h As New HMACSHA256(Encoding.UTF8.GetBytes(If(key, "")))
                Return Convert.ToBase64String(h.ComputeHash(Encoding.UTF8.GetBytes(If(text, ""))))
            End Using
        End Function
    End Class

End Namespace
