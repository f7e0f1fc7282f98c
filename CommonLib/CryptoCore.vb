Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Encrypts the passwords that the data layer stores (AES; the text goes out as Base64) and
''' decrypts them again.
''' </summary>
Public Class CryptoCore
    ''' <summary>
    ''' The salt feeds the key derivation in CreateAes, so changing it makes every stored password
    ''' undecryptable.
    ''' </summary>
    Private Shared ReadOnly Salt As Byte() = Encoding.UTF8.GetBytes("CommonLib.CryptoCore")

    Private Shared Function CreateAes() As Aes
        Dim aes As Aes = Aes.Create()
        ' The key and IV are taken in order from one derived byte stream (32 bytes, then 16), so
        ' each call yields the same pair that EncryptString and DecryptString must share.
        Using derive As New Rfc2898DeriveBytes("CommonLib.CryptoCore", Salt, 1000)
            aes.Key = derive.GetBytes(32)
            aes.IV = derive.GetBytes(16)
        End Using
        Return aes
    End Function

    Public Function EncryptString(ByVal text As String) As String
        Using aes As Aes = CreateAes(), encryptor As ICryptoTransform = aes.CreateEncryptor()
            Dim plain As Byte() = Encoding.UTF8.GetBytes(text)
            ' Even empty text encrypts to one padded block.
            Return Convert.ToBase64String(encryptor.TransformFinalBlock(plain, 0, plain.Length))
        End Using
    End Function

    Public Function DecryptString(ByVal text As String) As String
        Using aes As Aes = CreateAes(), decryptor As ICryptoTransform = aes.CreateDecryptor()
            Dim cipher As Byte() = Convert.FromBase64String(text)
            ' Text that EncryptString did not write throws an exception here.
            Return Encoding.UTF8.GetString(decryptor.TransformFinalBlock(cipher, 0, cipher.Length))
        End Using
    End Function
End Class
