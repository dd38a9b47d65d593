' Stand-in for MedicalSupport.Common.Base.LegacyDecrypter of a shared library that is not in this
' repository: a reversible cipher of its own (AES with a fixed key, Base64 out), not the original one.
Imports System.Security.Cryptography
Imports System.Text

Namespace MedicalSupport.Common.Base
    Public Class LegacyDecrypter
        Private Shared ReadOnly Key As Byte() = SHA256.Create().ComputeHash(Encoding.UTF8.GetBytes("ResetDefaultAccount"))

        Private Shared Function CreateAes() As Aes
            Dim aes As Aes = Aes.Create()
            aes.Key = Key
            aes.IV = Key.Take(16).ToArray()
            Return aes
        End Function

        Public Shared Function Encrypt(plainText As String) As String
            Using aes As Aes = CreateAes(), enc As ICryptoTransform = aes.CreateEncryptor()
                Dim data As Byte() = Encoding.UTF8.GetBytes(plainText)
                Return Convert.ToBase64String(enc.TransformFinalBlock(data, 0, data.Length))
            End Using
        End Function

        Public Shared Function Decrypt(cipherText As String) As String
            Using aes As Aes = CreateAes(), dec As ICryptoTransform = aes.CreateDecryptor()
                Dim data As Byte() = Convert.FromBase64String(cipherText)
                Return Encoding.UTF8.GetString(dec.TransformFinalBlock(data, 0, data.Length))
            End Using
        End Function
    End Class
End Namespace
