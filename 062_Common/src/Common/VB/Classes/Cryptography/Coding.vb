' Encrypts strings to Base64 text and decrypts them back with TripleDES. Both directions build
' their cipher through CreateDES from the same key string, so a text decrypts only with the key it
' was encrypted with. Strings become UTF-16 bytes (Encoding.Unicode) on both sides. No exception
' is caught here.
Imports System.Security.Cryptography

Namespace Common.VB.Classes.Cryptography
Public Class Coding

  Public Sub New()
  End Sub

  Private Shared Function CreateDES(ByVal pstrKey As String) As TripleDES
    Dim ciMD5 As New MD5CryptoServiceProvider
    Dim ciDES As TripleDES
    ciDES = New TripleDESCryptoServiceProvider

    ' The key is the 16-byte MD5 hash of the key string's UTF-16 bytes, which TripleDES accepts as
    ' a two-part key.
    ciDES.Key = ciMD5.ComputeHash(System.Text.Encoding.Unicode.GetBytes(pstrKey))
    ' ReDim assigns a new array of BlockSize/8 bytes; with the 64-bit TripleDES block, that is 8
    ' bytes.
    ReDim ciDES.IV(ciDES.BlockSize / 8 - 1)

    Return ciDES
  End Function

  Public Shared Function Decrypt(ByVal pstrIn As String, ByVal pstrKey As String) As String
    ' Input that is not valid Base64 throws a FormatException to the caller.
    Dim DesIn() As Byte = Convert.FromBase64String(pstrIn)
    Dim objBase As TripleDES = CreateDES(pstrKey)
    Dim ciDesDecrypt As ICryptoTransform = objBase.CreateDecryptor()

    ' A wrong key or damaged ciphertext usually fails the padding check here and throws.
    Dim ciOutBuffer() As Byte = ciDesDecrypt.TransformFinalBlock(DesIn, 0, DesIn.Length)

    Return System.Text.Encoding.Unicode.GetString(ciOutBuffer)
  End Function

  Public Shared Function Encrypt(ByVal pstrIn As String, ByVal pstrKey As String) As String
    Dim DesOut() As Byte = Encryption(pstrIn, pstrKey)

    Return Convert.ToBase64String(DesOut)
  End Function

  Private Shared Function Encryption(ByVal pstrPlainText As String, ByVal pstrKey As String) As Byte()
    Dim objBase As TripleDES
    objBase = CreateDES(pstrKey)
    Dim ciDesEncrypt As ICryptoTransform = objBase.CreateEncryptor()

    Dim ciInBuffer() As Byte = System.Text.Encoding.Unicode.GetBytes(pstrPlainText)

    Dim ciOutBuffer() As Byte
    ciOutBuffer = ciDesEncrypt.TransformFinalBlock(ciInBuffer, 0, ciInBuffer.Length)

    Return ciOutBuffer
  End Function

End Class
End Namespace
