' Offers two ways to protect strings. Coding encrypts text with TripleDES and Base64, building the
' key and IV again from the caller's key string on every call, so Decrypt needs the key that
' Encrypt used. WDPasswdEncryption passes passwords through one native routine with a fixed code
' in both directions and uses a sentinel for empty passwords.
Imports System.Security.Cryptography
Imports System.Text

Namespace Common.VB.Classes.Cryptography

Public Class Coding

   Private Shared Function CreateDES(ByVal pstrKey As String) As TripleDES
      Dim objMD5 As New MD5CryptoServiceProvider
      Dim objDES As New TripleDESCryptoServiceProvider
      ' The key is the 16-byte MD5 hash of the key string's UTF-16 bytes, and TripleDES accepts
      ' that as a two-part key.
      objDES.Key = objMD5.ComputeHash(System.Text.Encoding.Unicode.GetBytes(pstrKey))
      ' A BlockSize of 64 gives 64/8 - 1 = 7, an 8-byte IV built the same way on every call, so no
      ' IV is stored with the ciphertext.
      ReDim objDES.IV(CInt(objDES.BlockSize / 8 - 1))
      Return objDES
   End Function

   Public Shared Function Decrypt(ByVal pstrIn As String, ByVal pstrKey As String) As String
      Dim bytCryptedText() As Byte
      Dim bytPlainText() As Byte
      ' Reverses Encrypt step by step: Base64 to bytes, then decryption with padding removed, then
      ' the UTF-16 bytes back to text.
      bytCryptedText = Convert.FromBase64String(pstrIn)
      bytPlainText = CreateDES(pstrKey).CreateDecryptor.TransformFinalBlock(bytCryptedText, 0, bytCryptedText.Length)
      Return System.Text.Encoding.Unicode.GetString(bytPlainText)
   End Function

   Public Shared Function Encrypt(ByVal pstrIn As String, ByVal pstrKey As String) As String
      Return Convert.ToBase64String(Encryption(pstrIn, pstrKey))
   End Function

   Private Shared Function Encryption(ByVal pstrPlainText As String, ByVal pstrKey As String) As Byte()
      Dim objDES As ICryptoTransform = CreateDES(pstrKey).CreateEncryptor()
      Dim bytPlainText() As Byte
      bytPlainText = System.Text.Encoding.Unicode.GetBytes(pstrPlainText)
      Return objDES.TransformFinalBlock(bytPlainText, 0, bytPlainText.Length)
   End Function

End Class

Public Class WDPasswdEncryption

   Private Declare Sub Encrypt2 Lib "QPRO32.DLL" (ByVal Password As String, ByVal EncryptCode As String)

   Private Const EMTPY_PASSWD_ENCRYPTED As String = ")ˆ|À"
   Private Const PASSWD_ENCRYPT_CODE As String = "ENCRYPT_CODE_PLACEHOLDER"

   Public Shared Function DecryptPasswd(ByVal pstrEncryptedPasswd As String) As String
      ' The sentinel is checked before the native call, so a null or empty password stored by
      ' EncryptPasswd comes back as an empty string.
      If String.Equals(pstrEncryptedPasswd, EMTPY_PASSWD_ENCRYPTED) Then
         Return String.Empty
      End If
      ' standard decryption method
      Encrypt2(pstrEncryptedPasswd, PASSWD_ENCRYPT_CODE)
      ' The result is the same string variable that was handed to Encrypt2.
      Return pstrEncryptedPasswd
   End Function

   Public Shared Function EncryptPasswd(ByVal pstrPlainPasswd As String) As String
      If String.IsNullOrEmpty(pstrPlainPasswd) Then
         ' to prevent wrong decryption
         Return EMTPY_PASSWD_ENCRYPTED
      End If
      ' standard encyrption method
      Encrypt2(pstrPlainPasswd, PASSWD_ENCRYPT_CODE)
      Return pstrPlainPasswd
   End Function

End Class

End Namespace
