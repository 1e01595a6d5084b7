' Encrypts and decrypts strings with TripleDES. CreateDES hashes the UTF-16 bytes of the key
' string with MD5 to get the 16-byte key, and gives it a fixed IV. Encryption turns UTF-16
' plaintext into cipher bytes, Encrypt wraps them in Base64, and Decrypt reverses both steps. Key
' and IV depend only on the key string, so Encrypt and Decrypt need the same key, and equal
' plaintexts give equal Base64 text.
Imports System
Imports System.Security.Cryptography
Imports System.Text

Namespace Common.VB.Classes.Cryptography
Public Class Coding

    Private Shared Function CreateDES(ByVal pstrKey As String) As TripleDES

        Dim objMD5 As New MD5CryptoServiceProvider
        Dim objDES As New TripleDESCryptoServiceProvider

        objDES.Key = objMD5.ComputeHash(Encoding.Unicode.GetBytes(pstrKey))
        ' BlockSize is in bits and is 64 for TripleDES, so the upper bound is 64 / 8 - 1 = 7 and
        ' the IV is 8 bytes long.
        objDES.IV = New Byte((objDES.BlockSize / 8) - 1) {}

        Return objDES
    End Function

    Public Shared Function Decrypt(ByVal pstrIn As String,
                               ByVal pstrKey As String) As String

        ' A pstrIn that is not valid Base64 throws FormatException here. A different key string
        ' gives different key bytes, so the text does not come back or padding removal fails with
        ' CryptographicException.
        Dim btData As Byte() = Convert.FromBase64String(pstrIn)
        Dim btDecrypted As Byte() =
        CreateDES(pstrKey).
        CreateDecryptor().
        TransformFinalBlock(btData, 0, btData.Length)

        Return Encoding.Unicode.GetString(btDecrypted)
    End Function

    Public Shared Function Encrypt(ByVal pstrIn As String,
                               ByVal pstrKey As String) As String

        Return Convert.ToBase64String(Encryption(pstrIn, pstrKey))
    End Function
    Private Shared Function Encryption(ByVal pstrPlainText As String,
                                 ByVal pstrKey As String) As Byte()

        Dim ic As ICryptoTransform = CreateDES(pstrKey).CreateEncryptor()
        Dim data As Byte() = Encoding.Unicode.GetBytes(pstrPlainText)
        Dim btEncrypted() As Byte = ic.TransformFinalBlock(data, 0, data.Length)
        Return btEncrypted

    End Function
End Class
End Namespace
