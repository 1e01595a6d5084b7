' Holds descriptive data for one archived document: a main category and subcategory as text, an
' internal category from the enum, a keyword and a description. The properties store values as
' given, with no checks.
Namespace Classes
Public Class DokumentInfo

	''' <summary>
	''' Values are set explicitly with gaps: 0 to 17, then 50 to 59, then 60. No member has a value
	''' from 18 to 49.
	''' </summary>
	Public Enum enumWinArchivKategorienIntern
		KATEGORIE_PREVIEW = 0
		KATEGORIE_ANGEBOT = 1
		KATEGORIE_AUFTRAGSBESTAETIGUNG = 2
		KATEGORIE_ARBEITSAUFTRAG = 3
		KATEGORIE_LIEFERSCHEIN = 4
		KATEGORIE_RECHNUNG = 5
		KATEGORIE_GUTSCHRIFT = 6
		KATEGORIE_BESTELLUNG = 7
		KATEGORIE_ZEITVORGABELISTE = 8
		KATEGORIE_MATERIALAUSZUG = 9
		KATEGORIE_EINZELMATERIALAUFLISTUNG = 10
		KATEGORIE_AUFMASSZAEHLLISTE = 11
		KATEGORIE_AUFMASSERGEBNIS = 12
		KATEGORIE_SUBUNTERNEHMER = 13
		KATEGORIE_KALKULATION = 14
		KATEGORIE_EFBPREISBLATT = 15
		KATEGORIE_DECKUNGSBEITRAG = 16
		KATEGORIE_BETEILIGTENLISTE = 17

		KATEGORIE_NOTIZ = 50
		KATEGORIE_TELEFONNOTIZ = 51
		KATEGORIE_SPRACHNOTIZ = 52
		KATEGORIE_OPMAHNUNG = 53
		KATEGORIE_BILD = 54
		KATEGORIE_MAIL = 55
		KATEGORIE_BRIEF = 56
		KATEGORIE_BAUTAGEBUCH = 57
		KATEGORIE_BESUCH = 58
		KATEGORIE_CAD = 59

		KATEGORIE_DOKAUSDOKUAPP = 60
	End Enum

    ''' <summary>
    ''' The string fields start as empty strings, not Nothing.
    ''' </summary>
    Dim _HauptKategorie As String = ""
    Public Property Hauptkategorie() As String
        Get
            Return _HauptKategorie
        End Get
        Set(ByVal Value As String)
            _HauptKategorie = Value
        End Set
    End Property

    Dim _UnterKategorie As String = ""
    Public Property UnterKategorie() As String
    Get
        Return _UnterKategorie
    End Get
    Set(ByVal Value As String)
            _UnterKategorie = Value
        End Set
    End Property

	''' <summary>
	''' It has no initializer, so it starts at 0, which is KATEGORIE_PREVIEW.
	''' </summary>
	Dim _InterneKategorie As enumWinArchivKategorienIntern
	Public Property InterneKategorie() As enumWinArchivKategorienIntern
		Get
			Return _InterneKategorie
		End Get
		Set(ByVal Value As enumWinArchivKategorienIntern)
			_InterneKategorie = Value
		End Set
	End Property

	Dim _Schlagwort As String = ""
	Public Property Schlagwort() As String
		Get
			Return _Schlagwort
		End Get
		Set(ByVal Value As String)
			_Schlagwort = Value
		End Set
	End Property

	Dim _Bezeichnung As String = ""
	Public Property Bezeichnung() As String
		Get
			Return _Bezeichnung
		End Get
		Set(ByVal Value As String)
			_Bezeichnung = Value
		End Set
	End Property

End Class
End Namespace
