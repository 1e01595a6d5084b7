' Holds the fields of one project record and derives totals, a split phone pair and a cached
' status enumeration from them. Angebotssumme and Rechnungssumme use a nonzero PauschPreis if
' there is one, and otherwise add up the Soll or Ist figures. The Status setter trims the text and
' clears the cached ProjektStatus, so the next read maps the text again. Unterkategorie shows the
' name of that mapped value. HTelefon can only be written, and it fills HTelefon1 and HTelefon2.
Namespace SuchMasken.Classes
Public Class Dokument
    Public Property AktVariante As Integer
    Public Property Bestellzeichen As String = ""
    Public Property GutschriftNr As String = ""
    Public Property HEMail As String = ""
    Public Property HMobil As String = ""
    Public Property HMobil2 As String = ""
    Public Property HName1 As String = ""
    Public Property HName2 As String = ""
    Public Property HNr As String = ""
    ''' <summary>
    ''' Only the HTelefon setter writes these two fields.
    ''' </summary>
    Private _HTelefon1 As String = ""
    Private _HTelefon2 As String = ""
    Public Property HOrt As String = ""
    Public Property HPLZ As String = ""
    Public Property Ist_Ausloese As Double
    Public Property Ist_GewinnGesamt As Double
    Public Property Ist_KostenGesamt As Double
    Public Property PauschPreis As Double
    Public Property PrjBDatum As Date?
    Public Property PrjBName As String = ""
    Public Property PrjEDatum As Date?
    Public Property PrjEName As String = ""
    Public Property PrjNr As String = ""
    Public Property PrjSuchbegriff As String = ""
    Public Property RechnungsNr As String = ""
    Public Property RecordNr As Integer
    Public Property Soll_Ausloese As Double
    Public Property Soll_GewinnGesamt As Double
    Public Property Soll_KostenGesamt As Double
    ''' <summary>
    ''' Nothing means the status text has not been mapped yet; the Status setter sets it back to
    ''' Nothing.
    ''' </summary>
    Private _ProjektStatus As EnumProjektStatus? = Nothing
    Private _Status As String = ""

    Public ReadOnly Property Angebotssumme As Double
        Get
            ' A zero PauschPreis means there is no flat price, so costs 1000, profit 200 and
            ' Ausloese 50 give 1250; a PauschPreis of 900 gives 900 whatever the sums are.
            If PauschPreis = 0 Then
                Return Soll_KostenGesamt + Soll_GewinnGesamt + Soll_Ausloese
            Else
                Return PauschPreis
            End If
        End Get
    End Property

    Public ReadOnly Property Hauptkategorie As String
        Get
            Return "Projekt-Übersicht"
        End Get
    End Property
    Public WriteOnly Property HTelefon As String
        Set(value As String)
            ' A null value is treated as empty, so no phone number is stored and no split takes
            ' place.
            Dim InitValue As String = If(value, "")
            Dim p As Integer = InitValue.IndexOf("»")
            If p >= 0 Then
                ' Mid counts from 1, so p + 2 starts just after "»". For "0711»0170", p is 4, so
                ' HTelefon1 becomes "0170" and HTelefon2 becomes "0711". The text after the
                ' separator is therefore the first number.
                _HTelefon1 = Mid(InitValue, p + 2)
                _HTelefon2 = Left(InitValue, p)

            Else
                ' Without a separator, the whole value becomes the first number and the second is
                ' cleared.
                _HTelefon1 = InitValue
                _HTelefon2 = ""
            End If
        End Set
    End Property
    Public ReadOnly Property HTelefon1 As String
        Get
            Return _HTelefon1
        End Get
    End Property
    Public ReadOnly Property HTelefon2 As String
        Get
            Return _HTelefon2
        End Get
    End Property

    Public ReadOnly Property ProjektStatus As EnumProjektStatus
        Get
            ' The mapping runs at most once after each Status assignment.
            If _ProjektStatus Is Nothing Then
                Select Case Status
                    Case "Erfassung" : _ProjektStatus = EnumProjektStatus.Erfassung
                    Case "Akquise" : _ProjektStatus = EnumProjektStatus.Akquise
                    Case "Erfassung beendet" : _ProjektStatus = EnumProjektStatus.ErfassungBeendet
                    Case "Anfrage" : _ProjektStatus = EnumProjektStatus.Anfrage
                    Case "Angebot gedruckt" : _ProjektStatus = EnumProjektStatus.Angebot
                    Case "Auftragsbestätigung gedruckt" : _ProjektStatus = EnumProjektStatus.Auftragsbestätigung
                    Case "Arbeitsvorbereitung" : _ProjektStatus = EnumProjektStatus.Arbeitsvorbereitung
                    Case "Arbeitsauftrag gedruckt" : _ProjektStatus = EnumProjektStatus.Arbeitsauftrag
                    Case "in Bearbeitung" : _ProjektStatus = EnumProjektStatus.Bearbeitung
                    Case "Lieferschein gedruckt" : _ProjektStatus = EnumProjektStatus.Lieferschein
                    Case "Aufmaß" : _ProjektStatus = EnumProjektStatus.Aufmaß
                    Case "Teilrechnung gedruckt" : _ProjektStatus = EnumProjektStatus.Teilrechnung
                    Case "Arbeiten abgeschlossen" : _ProjektStatus = EnumProjektStatus.ArbeitenAbgeschlossen
                    Case "Schlußrechnung gedruckt" : _ProjektStatus = EnumProjektStatus.Schlußrechnung
                    ' Both final-invoice texts map to the same Schlußrechnung value.
                    Case "Rechnung gedruckt" : _ProjektStatus = EnumProjektStatus.Schlußrechnung
                    Case "Gutschrift gedruckt" : _ProjektStatus = EnumProjektStatus.Gutschrift
                    Case "Absage" : _ProjektStatus = EnumProjektStatus.Absage
                    ' Any text not listed, including the empty default, gives Kein.
                    Case Else : _ProjektStatus = EnumProjektStatus.Kein
                End Select
            End If
            ' Every branch above assigns the field, so it always has a value here.
            Return _ProjektStatus.Value
        End Get
    End Property

    Public ReadOnly Property Rechnungssumme As Double
        Get
            ' This uses the same flat-price rule as Angebotssumme, applied to the Ist figures.
            If PauschPreis = 0 Then
                Return Ist_KostenGesamt + Ist_GewinnGesamt + Ist_Ausloese
            Else
                Return PauschPreis
            End If
        End Get
    End Property
    Public Property Status As String
        Get
            Return _Status
        End Get
        Set(value As String)
            Dim InitValue As String = If(value, "")
            Dim p As Integer = InitValue.IndexOf("|")
            ' Only the part before the first "|" is kept, so "Anfrage|x" becomes "Anfrage" and
            ' "|x" becomes empty.
            If p >= 0 Then
                InitValue = Left(InitValue, p)
            End If
            _Status = InitValue
            ' Without this reset, ProjektStatus would keep returning the mapping of the previous
            ' text.
            _ProjektStatus = Nothing
        End Set
    End Property

    Public ReadOnly Property Unterkategorie As String
        Get
            ' This gives the enumeration member name, such as "ErfassungBeendet", not the original
            ' status text.
            Return Me.ProjektStatus.ToString
        End Get
    End Property

    Public Sub New()

    End Sub


End Class
End Namespace
