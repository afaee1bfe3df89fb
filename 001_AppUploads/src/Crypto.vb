Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' 文字列の暗号化・復号（AES、鍵はパスワードから導出）
''' </summary>
Public Class Crypto

    Private Const SaltSize As Integer = 16
    Private Const Iterations As Integer = 10000

    Public Function Auto_E2008v2(ByVal text As String, ByVal password As String) As String
        Dim salt(SaltSize - 1) As Byte
        Using rng As New RNGCryptoServiceProvider()
            rng.GetBytes(salt)
        End Using
        Using cipher As Aes = CreateAes(password, salt), ms As New MemoryStream()
            ms.Write(salt, 0, salt.Length)
            Using cs As New CryptoStream(ms, cipher.CreateEncryptor(), CryptoStreamMode.Write)
                Dim data As Byte() = Encoding.UTF8.GetBytes(text)
                cs.Write(data, 0, data.Length)
            End Using
            Return Convert.ToBase64String(ms.ToArray())
        End Using
    End Function

    Public Function DecryptString(ByVal text As String, ByVal password As String) As String
        Dim data As Byte() = Convert.FromBase64String(text)
        Dim salt(SaltSize - 1) As Byte
        Array.Copy(data, salt, SaltSize)
        Using cipher As Aes = CreateAes(password, salt), ms As New MemoryStream()
            Using cs As New CryptoStream(ms, cipher.CreateDecryptor(), CryptoStreamMode.Write)
                cs.Write(data, SaltSize, data.Length - SaltSize)
            End Using
            Return Encoding.UTF8.GetString(ms.ToArray())
        End Using
    End Function

    Private Function CreateAes(ByVal password As String, ByVal salt As Byte()) As Aes
        Using kdf As New Rfc2898DeriveBytes(password, salt, Iterations)
            Dim cipher As Aes = Aes.Create()
            cipher.Key = kdf.GetBytes(32)
            cipher.IV = kdf.GetBytes(16)
            Return cipher
        End Using
    End Function

End Class
