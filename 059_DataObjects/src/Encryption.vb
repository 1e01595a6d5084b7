Imports Common.VB.Classes

Public Class Encryption
    Const _intTageFrei As Integer = 10
    Private Shared _strDecryptKey = "YOUR_DECRYPT_KEY"

    Public Shared Function Encrypt(Optional ByVal pbolEndless As Boolean = False) As String
        Dim newdate As String = ""
        If pbolEndless = True Then
            newdate = "20991231"
        Else
            ' A code that is not endless expires _intTageFrei (10) days after today, so a code
            ' made today carries the date ten days ahead.
            newdate = DateAdd(DateInterval.Day, _intTageFrei, DateTime.Today).ToString("yyyyMMdd")
        End If
        Return Cryptography.Coding.Encrypt(newdate, _strDecryptKey)
    End Function

    Public Shared Function Decrypt(pstrDecyptionString As String) As String
        Return Cryptography.Coding.Decrypt(pstrDecyptionString, _strDecryptKey)
    End Function
End Class
