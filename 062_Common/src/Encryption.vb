' Makes and reads Base64 TripleDES tokens. The keyless Encrypt encrypts a yyyyMMdd date under the
' class key: either today plus _intTageFrei days or the fixed 20991231. Both directions build
' their cipher through CreateDES, so they derive the same key and IV.
Imports System.Security.Cryptography
Imports System.Security

Public Class Encryption
    Const _intTageFrei As Integer = 10

    Private Shared _strDecryptKey = "<DECRYPT_KEY>"

    Public Shared Function Encrypt(Optional ByVal pbolEndless As Boolean = False) As String

        Dim strCode As String = ""
        Dim byteText() As Byte


        If pbolEndless Then
            strCode = "20991231"
        Else
            ' With _intTageFrei = 10, a call on the 1st of a month encodes the 11th.
            strCode = DateAdd(DateInterval.Day, _intTageFrei, Date.Today).ToString("yyyyMMdd")
        End If

        byteText = Encrypt(strCode, _strDecryptKey)

        Return Convert.ToBase64String(byteText)
    End Function

    Public Shared Function Encrypt(ByVal pstrPlainText As String, ByVal pstrKey As String) As Byte()
        'Verschlüsselung
        Dim ret() As Byte
        Dim objDESCryptoService As TripleDES = CreateDES(pstrKey)
        Dim objTransform As ICryptoTransform = objDESCryptoService.CreateEncryptor()
        Dim bytPlainText() As Byte = Text.Encoding.Unicode.GetBytes(pstrPlainText)

        ret = objTransform.TransformFinalBlock(bytPlainText, 0, bytPlainText.Length)

        Return ret
    End Function

    Private Shared Function CreateDES(ByVal pstrKey As String) As TripleDES
        'Verschlüsselung
        Dim objMD5 As New MD5CryptoServiceProvider
        Dim objDESCryptoService As New TripleDESCryptoServiceProvider

        ' MD5 turns the key string into 16 bytes, a key length TripleDES accepts. Text on both
        ' sides is UTF-16.
        objDESCryptoService.Key = objMD5.ComputeHash(Text.Encoding.Unicode.GetBytes(pstrKey))
        ' A 64-bit block gives an upper bound of 64/8-1 = 7, which means an 8-byte IV.
        objDESCryptoService.IV = New Byte _
        ((objDESCryptoService.BlockSize / 8) - 1) {}

        Return objDESCryptoService
    End Function

    Public Shared Function Decrypt(ByVal pstrDecyptionString As String) As String
        Return Decryption(pstrDecyptionString, _strDecryptKey)
    End Function

    Public Shared Function Decryption(ByVal pstrCypherText As String, ByVal pstrKey As String) As String
        'Entschlüsselung

        Dim cypherText() As Byte = Convert.FromBase64String(pstrCypherText)
        Dim objDESCryptoService As TripleDES = CreateDES(pstrKey)
        Dim objTransform As ICryptoTransform = objDESCryptoService.CreateDecryptor()
        Dim bytPlainText() As Byte

        ' Throws on malformed Base64 or on padding that fails under this key.
        bytPlainText = objTransform.TransformFinalBlock(cypherText, 0, cypherText.Length())
        Return Text.Encoding.Unicode.GetString(bytPlainText)
    End Function

End Class
