' Encrypts and decrypts strings with TripleDES, using a cipher derived from a key string. Encrypt
' turns UTF-16 plaintext into Base64 ciphertext through Encryption, and Decrypt reverses each
' step, so both calls must get the same key string.
Namespace Common.VB.Classes.Cryptography
Public Class Coding

#Region "Crypto-Methoden"

    Private Shared Function CreateDES(ByVal pstrKey As String) As Security.Cryptography.TripleDES

        Dim loMD5 As Security.Cryptography.MD5 = New Security.Cryptography.MD5CryptoServiceProvider()
        Dim loDES As Security.Cryptography.TripleDES = New Security.Cryptography.TripleDESCryptoServiceProvider()

        ' The key is the 16-byte MD5 hash of the key string's UTF-16 bytes, which TripleDES
        ' accepts as a two-part key.
        loDES.Key = loMD5.ComputeHash((New System.Text.UnicodeEncoding).GetBytes(pstrKey))
        ' BlockSize is 64 bits, so the upper bound is 64 / 8 - 1 = 7, giving an 8-byte IV that is
        ' the same on every call; Encrypt and Decrypt therefore agree without storing it.
        loDES.IV = New Byte(((loDES.BlockSize / 8) - 1)) {}

        Return loDES

    End Function

    Public Shared Function Decrypt(pstrIn As String, pstrKey As String) As String

        Dim bytBuffer As Byte() = Convert.FromBase64String(pstrIn)
        Dim bytBufferOut As Byte() = CreateDES(pstrKey).CreateDecryptor.TransformFinalBlock(bytBuffer, 0, bytBuffer.Length)
        Return (New System.Text.UnicodeEncoding).GetString(bytBufferOut)

    End Function

    Public Shared Function Encrypt(pstrIn As String, pstrKey As String) As String

        Return Convert.ToBase64String(Encryption(pstrIn, pstrKey))

    End Function

    Private Shared Function Encryption(pstrPlainText As String, pstrKey As String) As Byte()

        Dim loEncrypt As Security.Cryptography.ICryptoTransform = CreateDES(pstrKey).CreateEncryptor

        Dim bTemp() As Byte
        bTemp = System.Text.Encoding.Unicode.GetBytes(pstrPlainText)

        Return loEncrypt.TransformFinalBlock(bTemp, 0, bTemp.Length)

    End Function

#End Region

End Class
End Namespace
