' Stand-in for the maker's CoUtility library (its Security text cipher), which can't be had here.
' Encrypt gives AES (System.Security.Cryptography) of the UTF-8 text under a key derived from a fixed
' pass phrase, with a fresh IV put in front, as Base64; Decrypt reverses it.
Imports System.Security.Cryptography
Imports System.Text

Namespace CoUtility

    Public Class Security
        Private Shared ReadOnly mbyKey As Byte() = New Rfc2898DeriveBytes("CoUtility.Security", Encoding.UTF8.GetBytes("RALNETEC"), 1000).GetBytes(32)

        Public Function Encrypt(ByVal psText As String) As String
            Using lobjAes As Aes = Aes.Create()
                lobjAes.Key = mbyKey
                lobjAes.GenerateIV()
                Dim lbyPlain As Byte() = Encoding.UTF8.GetBytes(If(psText, ""))
                Dim lbyCipher As Byte() = lobjAes.CreateEncryptor().TransformFinalBlock(lbyPlain, 0, lbyPlain.Length)
                Dim lbyOut(lobjAes.IV.Length + lbyCipher.Length - 1) As Byte
                lobjAes.IV.CopyTo(lbyOut, 0)
                lbyCipher.CopyTo(lbyOut, lobjAes.IV.Length)
                Return Convert.ToBase64String(lbyOut)
            End Using
        End Function

        Public Function Decrypt(ByVal psText As String) As String
            Dim lbyIn As Byte() = Convert.FromBase64String(psText)
            Using lobjAes As Aes = Aes.Create()
                lobjAes.Key = mbyKey
                Dim lbyIV(15) As Byte
                Array.Copy(lbyIn, lbyIV, 16)
                lobjAes.IV = lbyIV
                Dim lbyPlain As Byte() = lobjAes.CreateDecryptor().TransformFinalBlock(lbyIn, 16, lbyIn.Length - 16)
                Return Encoding.UTF8.GetString(lbyPlain)
            End Using
        End Function
    End Class

End Namespace
