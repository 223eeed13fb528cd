#Region "Imports"

Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

#End Region

''' <summary>
''' Encrypt and Decrypt derive the AES key the same way, from the password and salt settings, so
''' text from Encrypt decrypts only when Decrypt gets the same key size. Each method stores its
''' result in a field that a property exposes.
''' </summary>
Public Class CCrypt

#Region "My Fields"

    ''' <summary>
    ''' Set only by Encrypt. It holds the Base64 of the 16-byte IV followed by the ciphertext.
    ''' </summary>
    Private EncryptedString_ As String
    Private DecryptedString_ As String

#End Region

    Public Sub Encrypt(ByVal AESKeySize As Integer, ByVal DecryptedString As String)
        Dim saltValueBytes As Byte() = Encoding.UTF8.GetBytes(My.Settings.CryptSaltWert)
        Dim rfc2898 As New Rfc2898DeriveBytes(My.Settings.CryptPassword, saltValueBytes)
        Dim AES As New AesManaged()
        AES.KeySize = AESKeySize ' AES128, AES256
        AES.BlockSize = 128 ' CBC-AES128
        ' The key length in bytes is the bit size divided by 8. For example, 256 \ 8 takes 32
        ' derived bytes.
        AES.Key = rfc2898.GetBytes(AES.KeySize \ 8)
        AES.GenerateIV() ' a new IV for each value, stored before the encrypted bytes

        Dim memStream As New MemoryStream
        ' The IV is written ahead of the ciphertext so that Decrypt can read it back from the
        ' first block.
        memStream.Write(AES.IV, 0, AES.IV.Length)
        Dim encryptStream As New CryptoStream(memStream, AES.CreateEncryptor, CryptoStreamMode.Write)

        ' AES encryption
        Dim decryptedBytes As Byte() = Encoding.UTF8.GetBytes(DecryptedString)
        encryptStream.Write(decryptedBytes, 0, decryptedBytes.Length)
        ' Writes the final padded block, so memStream holds the complete ciphertext before ToArray
        ' reads it.
        encryptStream.FlushFinalBlock()
        encryptStream.Close()

        EncryptedString_ = Convert.ToBase64String(memStream.ToArray)

        memStream.Close()
        AES.Clear()
    End Sub

    Public Sub Decrypt(ByVal AESKeySize As Integer, ByVal EncryptedString As String)
        Dim saltValueBytes As Byte() = Encoding.UTF8.GetBytes(My.Settings.CryptSaltWert)
        Dim rfc2898 As New Rfc2898DeriveBytes(My.Settings.CryptPassword, saltValueBytes)
        Dim AES As New AesManaged()
        AES.KeySize = AESKeySize ' AES128, AES256
        AES.BlockSize = 128 ' CBC-AES128
        AES.Key = rfc2898.GetBytes(AES.KeySize \ 8)

        Dim memStream As New MemoryStream
        Dim decryptStream As CryptoStream

        Try
            ' AES decryption
            Dim encryptedBytes As Byte() = Convert.FromBase64String(EncryptedString)
            ' The first 128 \ 8 = 16 decoded bytes are the IV that Encrypt wrote. Decryption
            ' starts after them.
            AES.IV = encryptedBytes.Take(AES.BlockSize \ 8).ToArray()
            decryptStream = New CryptoStream(memStream, AES.CreateDecryptor, CryptoStreamMode.Write)
            decryptStream.Write(encryptedBytes, AES.IV.Length, encryptedBytes.Length - AES.IV.Length)
            decryptStream.FlushFinalBlock()
            decryptStream.Close()

            DecryptedString_ = Encoding.UTF8.GetString(memStream.ToArray)

            memStream.Close()
            AES.Clear()

        Catch ex As Exception
            ' On any exception, such as bad Base64 or a padding error, this fixed message is
            ' stored instead of the exception propagating.
            DecryptedString_ = "Ungültiges Passwort!"
        End Try
    End Sub

    Public ReadOnly Property EncryptedString() As String
        Get
            Return EncryptedString_
        End Get
    End Property

    Public ReadOnly Property DecryptedString() As String
        Get
            ' Nothing until Decrypt has run at least once.
            Return DecryptedString_
        End Get
    End Property
End Class
