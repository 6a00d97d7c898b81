Imports System.IO
Imports System.Security
Imports System.Security.Cryptography

Namespace Encryption
Public Class TripleDES

    ''' <summary>
    ''' For ASCII-only text this class produces the same bytes that the ASCII class Base64-encodes,
    ''' since key, IV and encoded bytes all agree.
    ''' </summary>
    Private key() As Byte = System.Text.Encoding.ASCII.GetBytes("REPLACE-WITH-24-BYTE-KEY")

    Private iv() As Byte = {65, 110, 68, 26, 69, 178, 200, 219}

    Public Function Encrypt(ByVal plainText As String) As Byte()
        Dim Encryptor As ICryptoTransform
        Dim cs As CryptoStream
        Dim utf8 As New System.Text.UTF8Encoding
        ' UTF-8 covers every character, so non-ASCII text round-trips through Decrypt.
        Dim inputInBytes() As Byte = utf8.GetBytes(plainText)
        Dim desProvider As New TripleDESCryptoServiceProvider
        Encryptor = desProvider.CreateEncryptor(key, iv)
        Dim ms As New MemoryStream()
        cs = New CryptoStream(ms, Encryptor, CryptoStreamMode.Write)
        cs.Write(inputInBytes, 0, inputInBytes.Length)
        ' An empty string still encrypts to one 8-byte block of padding.
        cs.FlushFinalBlock()
        ms.Position = 0
        Dim outputBytes(CInt(ms.Length - 1)) As Byte
        ms.Read(outputBytes, 0, CInt(ms.Length))
        ' The MemoryStream closes with the CryptoStream, which is why outputBytes was filled
        ' first.
        cs.Close()
        Return outputBytes
    End Function

    Public Function Decrypt(ByVal inputInBytes() As Byte) As String
        Dim utf8 As New System.Text.UTF8Encoding
        Dim Decryptor As ICryptoTransform
        Dim cs As CryptoStream
        Dim desProvider As New TripleDESCryptoServiceProvider
        Decryptor = desProvider.CreateDecryptor(key, iv)
        Dim ms As New MemoryStream()
        cs = New CryptoStream(ms, Decryptor, CryptoStreamMode.Write)
        cs.Write(inputInBytes, 0, inputInBytes.Length)
        ' Wrong key, IV or truncated input makes this throw CryptographicException.
        cs.FlushFinalBlock()
        ms.Position = 0
        ' When decryption yields no bytes the bound is -1, giving an empty array and an empty
        ' string.
        Dim outputBytes(CInt(ms.Length - 1)) As Byte
        ms.Read(outputBytes, 0, CInt(ms.Length))
        cs.Close()
        Return utf8.GetString(outputBytes)
    End Function

End Class
End Namespace
