' Declares a reminder kind enumeration and a COM-visible module enumeration with fixed numeric
' codes.
Namespace Common.VB.Data.Entities
	''' <summary>
	''' Members have implicit values 0 to 7 in declaration order, so inserting one shifts every
	''' later value; Keine is the default.
	''' </summary>
	Public Enum EnumErinnerungsart
		Keine
		Wiedervorlage
		Zuschlag
		Abgabe
		Auftragsbeginn
		Auftragsende
		Archiv
		Wartung
	End Enum
End Namespace

Namespace Common.VB.Classes
	''' <summary>
	''' COM clients see these numbers, so an existing member's value must not change.
	''' </summary>
	<System.Runtime.InteropServices.ComVisible(True)>
	Public Enum EnumModul
		''' <summary>
		''' Zero is the value of an unset EnumModul.
		''' </summary>
		Unbekannt = 0
		VelveLor = 100
		ProjektHolzliste = 101
		VelveLorStandard = 102
		Outlook = 103
		VariantenRechnung = 104
		OeNorm = 105
		BRZSchnittstelle = 106
		WinCAD3DImport = 107
		GBG = 108
		GoBD = 109
		GAEB = 110
        Akkordlohn = 111
        WinZeit = 112
        CaldeCalc = 113
        ChefInfoSystem = 114
		CodexApp = 115
		Immo = 116
        TelBuchCD = 117
        TomTomWebfleet = 118
        DiTime = 119
		LANNOVEL = 120
        AusschreibenDE = 121
        WinAusbau = 122
        Rapport = 123
		Mareon = 124
        LeistungenDach = 125
        QuickLohn = 126
		Lodas = 127
        LohnUndGehalt = 128
        XRechnung = 129
        SageHRSuiteImportExport = 130
        ''' <summary>
        ''' Numbering jumps here from 130 to steps of 100, some followed by next values such as 301
        ''' or 503.
        ''' </summary>
        WinBZP = 200
        WinPlaner = 300
        ProjektStundenNachweis = 301
        WinArchiv = 400
        WinOpos = 500
        Budgetplanung = 501
        DATEV = 502
        SIMBA = 503
        WinJournal = 600
        WinMemo = 700
        WordMakro = 800
        WinTelefonie = 900
        WinFotoPlus = 1000
        WinControl = 1100
        WinMail = 1200
        WinBarcode = 1300
        WinTelefoniePlus = 1400
        WinArchivDMS = 1500
    End Enum
End Namespace
