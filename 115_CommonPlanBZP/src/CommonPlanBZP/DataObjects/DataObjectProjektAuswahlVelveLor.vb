' Holds one project selection row with the client's address fields and builds a postal address
' block from them. HName1VornameVorNachname reorders a "surname, first name" value. GetAnschrift
' stacks the non-empty address parts as separate lines.
Namespace CommonPlanBZP.DataObjects
Public Class DataObjectProjektAuswahlVelveLor

    Public Property AktVariante As Integer
    Public Property ArchAdresse As String
    Public Property BaustellePLZ As String
    Public Property BNr As String
    Public Property HAnrede As String
    Public Property HName1 As String
    Public ReadOnly Property HName1VornameVorNachname As String
        Get
            ' Appending "" turns a Nothing HName1 into an empty string, so the InStr and Trim
            ' calls below work on it.
            Dim result As String = HName1 & ""
            Dim intComma As Integer = InStr(result, ",")
            ' Only the first comma counts. "Nachname, Vorname" has its comma at position 9, so
            ' nachname becomes "Nachname" and the result is "Vorname Nachname". A value without a
            ' comma comes back only trimmed.
            If intComma > 0 Then
                Dim nachname As String = Trim(Left(result, intComma - 1))
                result = Trim(Mid(result, intComma + 1)) + " " + nachname
            End If
            Return Trim(result)
        End Get
    End Property
    Public Property HName2 As String
    Public Property HNKZ As String
    Public Property HNr As String
    Public Property HOrt As String
    Public Property HPLZ As String
    Public Property HStraße As String
    Public Property HTelefon As String

    Public Property PrjBezeichnung As String
    Public Property PrjNr As String
    Public Property PrjSuchbegriff As String
    Public Property Reparatur As Boolean
    Public Property Sachbearbeiter As String

    Public Property SelectAll As String

    Public Function GetAnschrift() As String
        Dim result As String = ""

        Dim letzteZeile As String = ""
        letzteZeile = ""
        ' Builds the last line as "NKZ-PLZ Ort" and skips missing parts. With HNKZ "D", HPLZ
        ' "12345" and no HOrt, this gives "D-12345 ", and the trailing space is trimmed before it
        ' is appended.
        If Not String.IsNullOrEmpty(HNKZ) Then letzteZeile = letzteZeile + HNKZ + "-"
        If Not String.IsNullOrEmpty(HPLZ) Then letzteZeile = letzteZeile + HPLZ + " "
        If Not String.IsNullOrEmpty(HOrt) Then letzteZeile = letzteZeile + HOrt

        ' Each non-empty part ends with vbNewLine, so a filled result ends with a line break and
        ' the result stays empty when every field is empty.
        If Not String.IsNullOrEmpty(HAnrede) Then result = result + HAnrede + vbNewLine
        If Not String.IsNullOrEmpty(HName1VornameVorNachname) Then result = result + HName1VornameVorNachname + vbNewLine
        If Not String.IsNullOrEmpty(HName2) Then result = result + HName2 + vbNewLine
        If Not String.IsNullOrEmpty(HStraße) Then result = result + HStraße + vbNewLine
        If Not String.IsNullOrEmpty(letzteZeile) Then result = result + letzteZeile.Trim() + vbNewLine

        Return result
    End Function

End Class
End Namespace
