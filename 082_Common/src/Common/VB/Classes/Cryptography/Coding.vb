' Encrypts and decrypts Unicode text with Triple DES, carrying the ciphertext as Base64. Both
' directions build their cipher through CreateDES from the key string, so Decrypt only recovers
' text that Encrypt produced with an equal key.
Imports System.Security
Imports System.Security.Cryptography
Imports System.Web

Namespace Common.VB.Classes.Cryptography
Public Class Coding

    Private Shared Function CreateDES(ByVal pstrKey As String) As TripleDES
        Dim myMD5 As MD5
        Dim myDES As TripleDES

        myMD5 = New MD5CryptoServiceProvider
        myDES = New TripleDESCryptoServiceProvider
        ' The key is the 16-byte MD5 hash of the key string's UTF-16 bytes.
        myDES.Key = myMD5.ComputeHash(System.Text.Encoding.Unicode.GetBytes(pstrKey))
        ' For the 64-bit block this allocates 8 bytes left at their default zeros, so the same key
        ' and text always give the same output.
        myDES.IV = New Byte((myDES.BlockSize / 8) - 1) {}
        CreateDES = myDES
    End Function

    Public Shared Function Decrypt(ByVal pstrIn As String, ByVal pstrKey As String) As String
        Dim orig() As Byte
        Dim DesDencrypted() As Byte
        Dim mydes As System.Security.Cryptography.TripleDES

        ' Invalid Base64 throws here. Nothing in this class catches exceptions.
        orig = Convert.FromBase64String(pstrIn)
        mydes = CreateDES(pstrKey)

        DesDencrypted = mydes.CreateDecryptor().TransformFinalBlock(orig, 0, orig.Length)
        ' Decodes as UTF-16 to match the Unicode encoding used in Encryption.
        Return System.Text.Encoding.Unicode.GetString(DesDencrypted)

    End Function


    Public Shared Function Encrypt(ByVal pstrIn As String, ByVal pstrKey As String) As String
        Return (Convert.ToBase64String(Encryption(pstrIn, pstrKey)))
    End Function

    ''' <summary> Encrypts a plainText message </summary>
    ''' <param name="pstrPlainText">The message to encrypt</param>
    ''' <param name="pstrKey">The key for using with the algoritmo</param>
    ''' <returns>The encrypted message</returns>
    Private Shared Function Encryption(ByVal pstrPlainText As String, ByVal pstrKey As String) As Byte()

        Dim myDES As System.Security.Cryptography.TripleDES
        Dim encrypt As System.Security.Cryptography.ICryptoTransform
        Dim plain As Byte()

        myDES = CreateDES(pstrKey)

        encrypt = myDES.CreateEncryptor()
        plain = System.Text.Encoding.Unicode.GetBytes(pstrPlainText)

        Return encrypt.TransformFinalBlock(plain, 0, plain.Length)

    End Function

End Class
End Namespace
