' Gives each module a fixed integer code, grouped in blocks such as 100–124, 200, 300–301 and 400
' upward, and marks the enum visible to COM clients.
Option Strict On
Imports System.Runtime.InteropServices

Namespace Common.Classes
''' <summary>
''' Enumeration of Codex Moduls
''' </summary>
<ComVisible(True)>
Public Enum EnumModul
	''' <summary>
	''' Zero is the enum's default, so an unassigned EnumModul variable reads as Unbekannt.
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
	AusschreibenDE = 121
	WinAusbau = 122
	Rapport = 123
	Mareon = 124
	WinBZP = 200
	WinPlaner = 300
	ProjektStundenNachweis = 301
	WinArchiv = 400
	WinOpos = 500
	Budgetplanung = 501
	WinJournal = 600
	WinMemo = 700
	WordMakro = 800
	WinTelefonie = 900
	WinFotoPlus = 1000
	WinControl = 1100
	WinMail = 1200
	WinBarcode = 1300
	WinTelefoniePlus = 1400
End Enum
End Namespace
