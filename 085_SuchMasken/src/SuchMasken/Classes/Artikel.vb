' Holds one article record as plain properties filled from the article master data. Only Kurztext
' does any work: its setter normalizes the stored text so that it is never Nothing and never
' contains line breaks.
Namespace SuchMasken.Classes
Public Class Artikel
    Public Property ArtikelNr As String = ""
    Public Property EAN_Nummer As String = ""
    Public Property Festpreis As Double
    Public Property GeändertWann As Date?
    Public Property Lagerbestand As Double
    Public Property Lagerpreis As Double
    Public Property MatchCode As String = ""
    Public Property Mengeneinheit As String
    Public Property NettoEK As Double
    Public Property RecordNr As Integer
    Public Property Streckenpreis As Double
    Public Property Warengruppe As String = ""
    Private _Kurztext As String = ""
    Public Property Kurztext As String
        Get
            Return _Kurztext
        End Get
        Set(value As String)
            ' Nothing becomes an empty string here, so the getter never returns Nothing. Example:
            ' "Rohr" CR LF "DN 20" becomes "Rohr DN 20". Every break is first folded to CR, so a
            ' CRLF pair yields one space rather than two, and Trim drops breaks at either end.
            Dim mKurztext = If(value, String.Empty)
            If mKurztext.Length > 0 Then

                'Alle möglichen NewLines entfernen
                '13 10	CRLF	Windows
                '10		LF		Linux
                '13		CR
                mKurztext = mKurztext.Replace(vbCrLf, vbCr).Replace(vbLf, vbCr).Replace(vbCr, " ").Trim
            End If
            _Kurztext = mKurztext
        End Set
    End Property


End Class
End Namespace
