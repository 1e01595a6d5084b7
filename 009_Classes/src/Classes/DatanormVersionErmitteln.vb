' Picks the Datanorm version from a file's first line. If a semicolon appears after the first
' character, the split fields go to LiesVersionAusZeile, which returns Datanorm5; otherwise the
' file counts as Datanorm4.
Imports Common.VB.Classes

Namespace Classes
Public Class DatanormVersionErmitteln

    Public Shared Function GetDatanormVersion(pstrDatanormDateiPfad As String) As String
        Dim strVorlaufzeile As String = CsvDateiReader.CsvErsteZeileEinlesen(pstrDatanormDateiPfad)
        Dim strVersion As String = String.Empty

        If strVorlaufzeile.IndexOf(";") > 0 Then
            strVersion = LiesVersionAusZeile(strVorlaufzeile.Split(";"c))
        Else
            strVersion = "Datanorm4"
        End If

        Return strVersion
    End Function

    Public Shared Function LiesVersionAusZeile(pstrVorlaufzeile As String()) As String
        Dim strVersion As String = "Datanorm5"

        Return strVersion
    End Function

End Class
End Namespace
