' Holds one project position as a plain data object in which each text property except Text writes
' its private field through Left with its MaxLen constant. Text only maps Nothing to "".
' Quantities and the completion value are Doubles that start at 0. The creation and edit stamps
' are nullable dates with matching 100-character name fields.
Namespace Models
''' <summary>
''' Project position on the app (one row per position of a web project; mapped from ProjektPosition). Text setters turn Nothing into an empty string and cut
''' the value to its MaxLen constant, as in the other Web* models.
''' </summary>
Public Class WebPosition
    ''' <summary>
    ''' Both IDs start at 0, so an object that has not been filled carries 0 as its position and
    ''' project key.
    ''' </summary>
    Public Property ID_Position As Integer = 0
    Public Property ID_Projekt As Integer = 0
    Public Const KundeNrMaxLen = 10
    Private _KundeNr As String = ""
    Public Property KundeNr As String
        Get
            Return _KundeNr
        End Get
        Set(value As String)
            _KundeNr = Left(If(value, ""), KundeNrMaxLen)
        End Set
    End Property
    Public Property FirmenNr As Integer = 0
    Public Const PrjNrMaxLen = 8
    Private _PrjNr As String = ""
    Public Property PrjNr As String
        Get
            Return _PrjNr
        End Get
        Set(value As String)
            ' A project number keeps at most 8 characters, the same limit as
            ' WebArbeitsfortschritt.PrjNr.
            _PrjNr = Left(If(value, ""), PrjNrMaxLen)
        End Set
    End Property
    Public Property Variante As Integer = 0
    Public Const SchluesselMaxLen = 32
    Private _Schluessel As String = ""
    Public Property Schluessel As String
        Get
            Return _Schluessel
        End Get
        Set(value As String)
            ' The 32-character limit matches WebArbeitsfortschritt.PosSchluessel.
            _Schluessel = Left(If(value, ""), SchluesselMaxLen)
        End Set
    End Property
    Public Const PosNrMaxLen = 20
    Private _PosNr As String = ""
    Public Property PosNr As String
        Get
            Return _PosNr
        End Get
        Set(value As String)
            ' PosNr keeps up to 20 characters, for example a 25-character number loses its last 5.
            _PosNr = Left(If(value, ""), PosNrMaxLen)
        End Set
    End Property
    Public Const PosArtMaxLen = 1
    Private _PosArt As String = ""
    Public Property PosArt As String
        Get
            Return _PosArt
        End Get
        Set(value As String)
            ' Only the first character is kept, so any longer type text is reduced to one letter.
            _PosArt = Left(If(value, ""), PosArtMaxLen)
        End Set
    End Property
    Public Const BezeichnungMaxLen = 255
    Private _Bezeichnung As String = ""
    Public Property Bezeichnung As String
        Get
            Return _Bezeichnung
        End Get
        Set(value As String)
            ' Bezeichnung allows 255 characters here, compared with 80 in WebArtikelLeistung.
            _Bezeichnung = Left(If(value, ""), BezeichnungMaxLen)
        End Set
    End Property
    Private _Text As String = ""
    Public Property Text As String
        Get
            Return _Text
        End Get
        Set(value As String)
            ' Text has no MaxLen constant and no Left call: only Nothing becomes "", and a text of
            ' any length is stored whole.
            _Text = If(value, "")
        End Set
    End Property
    Public Const MengeneinheitMaxLen = 10
    Private _Mengeneinheit As String = ""
    Public Property Mengeneinheit As String
        Get
            Return _Mengeneinheit
        End Get
        Set(value As String)
            _Mengeneinheit = Left(If(value, ""), MengeneinheitMaxLen)
        End Set
    End Property
    ''' <summary>
    ''' These three Doubles start at 0, and nothing in this class links them to each other.
    ''' </summary>
    Public Property SollMenge As Double = 0
    Public Property IstMenge As Double = 0
    Public Property Fertigstellungsgrad As Double = 0
    Public Property ErstelltAm As DateTime? = Nothing
    Public Const ErstelltVonMaxLen = 100
    Private _ErstelltVon As String = ""
    Public Property ErstelltVon As String
        Get
            Return _ErstelltVon
        End Get
        Set(value As String)
            _ErstelltVon = Left(If(value, ""), ErstelltVonMaxLen)
        End Set
    End Property
    Public Property BearbeitetAm As DateTime? = Nothing
    Public Const BearbeitetVonMaxLen = 100
    Private _BearbeitetVon As String = ""
    Public Property BearbeitetVon As String
        Get
            Return _BearbeitetVon
        End Get
        Set(value As String)
            _BearbeitetVon = Left(If(value, ""), BearbeitetVonMaxLen)
        End Set
    End Property
End Class
End Namespace
