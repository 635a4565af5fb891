' Stand-in for the calculator library's Calculator (ESCal10): the message encryption that the pages use to hand a
' template's or a case's XML to the Excel client and take it back (AES, the key's SHA-256 as its key, Base64 text).
Imports System.Security.Cryptography

Public Class Calculator
    Private Shared Function NewAes(ByVal key As String) As Aes
        Dim a As Aes = Aes.Create()
        Using h As SHA256 = SHA256.Create()
            a.Key = h.ComputeHash(System.Text.Encoding.UTF8.GetBytes(key))
        End Using
        Return a
    End Function

    ''' <summary>text encrypted with key: Base64 of a random IV and the cipher text.</summary>
    Public Function EncryptMessage(ByVal text As String, ByVal key As String) As String
        Using a As Aes = NewAes(key)
            a.GenerateIV()
            Dim plain As Byte() = System.Text.Encoding.UTF8.GetBytes(text)
            Dim c As Byte() = a.CreateEncryptor().TransformFinalBlock(plain, 0, plain.Length)
            Return Convert.ToBase64String(a.IV.Concat(c).ToArray())
        End Using
    End Function

    ''' <summary>The text that EncryptMessage encrypted with key.</summary>
    Public Function DecryptMessage(ByVal message As String, ByVal key As String) As String
        Dim b As Byte() = Convert.FromBase64String(message)
        Using a As Aes = NewAes(key)
            a.IV = b.Take(16).ToArray()
            Return System.Text.Encoding.UTF8.GetString(a.CreateDecryptor().TransformFinalBlock(b, 16, b.Length - 16))
        End Using
    End Function
End Class
