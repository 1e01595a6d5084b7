' Derives a password that changes with the date. The day, month and year pairs are each reduced to
' a digit sum, and the three sums are added. The total is reduced again to a single digit, which
' selects one of nine fixed strings. StringCutPos consumes the date string from the front through
' ByRef, so the order of the cuts matters.
Namespace Classes
Public Class GeneralPwd
    Public Shared Function CreateGeneralPwd() As String
        Dim lstrDatum As String = Format(Now, "dd.MM.yy")
        Dim lstrTemp As String = StringCutPos(lstrDatum, 2)
        Dim lintQuersumme As Integer = Quersumme(lstrTemp)
        ' Drops the separator dot so that the next cut starts at the month.
        StringCutPos(lstrDatum, 1)
        lstrTemp = StringCutPos(lstrDatum, 2)
        lintQuersumme += Quersumme(lstrTemp)
        StringCutPos(lstrDatum, 1)
        lstrTemp = StringCutPos(lstrDatum, 2)
        lintQuersumme += Quersumme(lstrTemp)

        ' Str puts a leading space before positive numbers, and taking Len minus one characters
        ' from the right removes it, e.g. 19 becomes "19".
        lstrTemp = Right(Str(lintQuersumme), Len(Str(lintQuersumme)) - 1)
        lintQuersumme = Quersumme(lstrTemp)

        Select Case lintQuersumme
            Case 1
                Return "8278287351"
            Case 2
                Return "6268721562"
            Case 3
                Return "7950587713"
            Case 4
                Return "3539246931"
            Case 5
                Return "8336877292"
            Case 6
                Return "0244622129"
            Case 7
                Return "5346623281"
            Case 8
                Return "1534711514"
            Case 9
                Return "4344805325"
            Case Else
                Throw New ArgumentOutOfRangeException("lintQuersumme nicht zwischen 1 und 9 " &
                                                      "(lintQuersumme = " & lintQuersumme.ToString & ")")
        End Select
    End Function

    Private Shared Function Quersumme(ByRef Zahlenstring As String) As Integer
        Dim lintQuersumme As Integer
        lintQuersumme = Val(Zahlenstring)

        ' Each round adds only the first and last digit, which is the digit sum for two-digit
        ' strings: a pair 27 gives 9, and a total of 19 gives 10, then 1. A single-character input
        ' returns Val unchanged.
        While Len(Zahlenstring) <> 1
            lintQuersumme = Val(Left(Zahlenstring, 1)) + Val(Right(Zahlenstring, 1))
            Zahlenstring = Right(Str(lintQuersumme), Len(Str(lintQuersumme)) - 1)
        End While
        Return lintQuersumme
    End Function

    Private Shared Function StringCutPos(ByRef Text As String, ByVal Position As Integer) As String
        On Error Resume Next
        If Position < 1 Then
            Return ""
        End If
        StringCutPos = Left(Text, Position)
        Text = Right(Text, Len(Text) - Position)
    End Function
End Class
End Namespace
