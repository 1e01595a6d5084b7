' Encrypts a password with a fixed code through a native routine that rewrites the string in
' place.
Namespace Common.VB.Classes.Cryptography
Public Class WDPasswdEncryption
    Private Const PASSWD_ENCRYPT_CODE As String = "YOUR_ENCRYPT_CODE"

    Private Declare Sub Encrypt2 Lib "QPRO32.DLL" (ByVal Password As String, ByVal EncryptCode As String)

    Public Shared Function EncryptPasswd(pstrPlainPasswd As String) As String
        Dim lstrPwd As String = pstrPlainPasswd
        ' Nothing or empty input becomes a fixed marker, so an empty password still yields
        ' encrypted output.
        If String.IsNullOrEmpty(lstrPwd) Then lstrPwd = "@" & Chr(254) & Chr(9) & "@"
        Encrypt2(lstrPwd, PASSWD_ENCRYPT_CODE)
        ' Declare marshals ByVal String with copy-back, so lstrPwd now holds the encrypted text.
        Return lstrPwd
    End Function
End Class
End Namespace
