' Describes one program module by its number and maps module enum values to display names, program
' file names, install folders, registry key names and setup INI file names. Module numbers follow
' a two-level scheme: main module number times 100 plus a submodule number. A multiple of 100 is a
' main module, and GetHauptModulNr, GetUnterModulNr and GetModulEnumByNr split and join these
' parts. An instance stores only the raw integer in _ModulNr; each read-only property converts it
' to EnumModul through ModulEnum and passes it to the matching shared lookup.
#Region "Option, Imports"
Option Strict On
Option Explicit On
#End Region

Namespace Classes

Public Class Modul

#Region "Eigenschaften"

	''' <summary>
	''' The only instance state; it may hold a number not defined in EnumModul, which ModulEnum then
	''' reports as Unbekannt.
	''' </summary>
	Private _ModulNr As Integer

	#Region "Eigenschaften"
	
	#Region "Eigenschaften (ReadOnly)"

	''' <summary>
	''' Unbekannt always reads as False here, whatever its number.
	''' </summary>
	Public ReadOnly Property IstHauptModul As Boolean
		Get
			Return GetIstHauptModul(Me.ModulEnum)
		End Get
	End Property

	Public ReadOnly Property ModulName As String
		Get
			Return GetModulName(Me.ModulEnum)
		End Get
	End Property

	''' <summary>
	''' Throws ArgumentException for modules that GetProgramFileName does not list, so reading it on
	''' an arbitrary instance needs a prior check or a Try.
	''' </summary>
	Public ReadOnly Property ProgramFileName As String
		Get
			Return GetProgramFileName(Me.ModulEnum)
		End Get
	End Property

	Public ReadOnly Property ProgramFolder As String
		Get
			Return GetProgramFolder(Me.ModulEnum)
		End Get
	End Property

	Public ReadOnly Property RegKeyProgramPath As String
		Get
			Return GetProgramKey(Me.ModulEnum)
		End Get
	End Property

	Public ReadOnly Property SetupIniFileName As String
		Get
			Return GetSetupIniFileName(Me.ModulEnum)
		End Get
	End Property

	#End Region

	#Region "Eigenschaften (Set)"

	Public Property ModulEnum As EnumModul
		Get
			' A number not defined in EnumModul reads as Unbekannt, while ModulNr keeps the raw
			' value, for example 1203.
			If [Enum].IsDefined(GetType(EnumModul), Me.ModulNr) Then
				Return CType(Me.ModulNr, EnumModul)
			End If
			Return EnumModul.Unbekannt
		End Get
		Set(value As EnumModul)
			' Setting the enum only stores its integer, so ModulEnum and ModulNr always describe
			' the same backing field.
			Me.ModulNr = CInt(value)
		End Set
	End Property

	Public Property ModulNr As Integer
		Get
			Return _ModulNr
		End Get
		Set(value As Integer)
			_ModulNr = value
		End Set
	End Property

	#End Region

	#End Region

#End Region


	#Region "Konstruktion"
	
	Public Sub New()
		
		' A parameterless instance starts out as Unbekannt through Clear.
		Me.Clear()
		
	End Sub
	Public Sub New(penuModul As EnumModul)
		
		Me.ModulEnum = penuModul
		
	End Sub
	
	#End Region 

	#Region "Operatoren"
	
	Public Shared Operator <>(ByVal pModul1 As Modul, ByVal pModul2 As Modul) As Boolean

		' Defined through = so that both operators always agree.
		Return Not (pModul1 = pModul2)

	End Operator
	Public Shared Operator =(ByVal pModul1 As Modul, ByVal pModul2 As Modul) As Boolean

		' Compares ModulEnum, not ModulNr, so two instances holding different undefined numbers
		' are equal because both read as Unbekannt; both operands must be non-Nothing since each
		' is dereferenced.
		If pModul1.ModulEnum <> pModul2.ModulEnum Then Return False

		Return True

	End Operator
	
	#End Region
	
	#Region "Methoden"

	Public Sub Clear()

		Me.ModulEnum = EnumModul.Unbekannt

	End Sub

	Public Sub Copy(ByVal pSource As Modul)

		' Copies the raw number, so an undefined number is carried over unchanged rather than
		' turned into Unbekannt.
		Me.ModulNr = pSource.ModulNr

	End Sub

	Public Shared Function GetHauptModulEnums() As List(Of EnumModul)

		Dim lListe As New List(Of EnumModul)

		' GetModulEnums includes Unbekannt; GetIstHauptModul rejects it, so it never lands in this
		' list.
		For Each mModul As EnumModul In GetModulEnums

			If GetIstHauptModul(mModul) = True Then
				lListe.Add(mModul)
			End If

		Next

		Return lListe

	End Function

	Public Shared Function GetHauptModulNr(penuModul As EnumModul) As Integer

		' Integer division drops the submodule part: 1203 \ 100 = 12, and 1200 \ 100 = 12 as well.
		Return CInt(CInt(penuModul) \ 100)

	End Function

	Public Shared Function GetIstHauptModul(ByVal penuModulEnum As EnumModul) As Boolean

		' Excluded explicitly so Unbekannt never counts as a main module, whatever number it has.
		If penuModulEnum = EnumModul.Unbekannt Then Return False

		Dim lintModulEnum As Integer = CInt(penuModulEnum)
		Dim istHauptModul As Boolean
		' Main module exactly when the remainder is 0: 1200 gives True, 1203 gives False.
		istHauptModul = (lintModulEnum Mod 100 = 0)

		Return istHauptModul

	End Function
	Public Shared Function GetModulEnumByNr(ByVal pintHauptModulNr As Integer, ByVal pintUnterModulNr As Integer) As EnumModul

		' Inverse of GetHauptModulNr and GetUnterModulNr: 12 and 3 give 1203; a submodule number
		' of 100 or more spills into the main part, so 12 and 105 give 1305.
		Dim lintModulNr As Integer = pintHauptModulNr * 100 + pintUnterModulNr

		' Undefined combinations return Unbekannt instead of an enum value outside the defined
		' set.
		If [Enum].IsDefined(GetType(EnumModul), lintModulNr) = False Then Return EnumModul.Unbekannt

		Return CType(lintModulNr, EnumModul)

	End Function
	Public Shared Function GetModulEnums() As List(Of EnumModul)

		' Every defined value, Unbekannt included, in the order Enum.GetValues yields them, which
		' is sorted by numeric value.
		Return [Enum].GetValues(GetType(EnumModul)).Cast(Of EnumModul)().ToList

	End Function
	Public Shared Function GetModulName(penuModul As EnumModul) As String

		' Modules without a case return an empty string; GetProgramFileName embeds this name in
		' its exception text.
		Dim lstrText As String = ""

		Select Case penuModul

			Case EnumModul.VelveLor
				lstrText = "VelveLor"

			Case EnumModul.GAEB
				lstrText = "GAEB-Schnittstelle"

			Case EnumModul.ProjektHolzliste
				lstrText = "Projekt-Holzliste"

			Case EnumModul.VelveLorStandard
				lstrText = "Velvelor Standard"

			Case EnumModul.Outlook
				lstrText = "Outlook-Anbindung"

			Case EnumModul.Mareon
				lstrText = "Mareon-Schnittstelle"

			Case EnumModul.VariantenRechnung
				lstrText = "Variantenrechnung"

			Case EnumModul.OeNorm
				lstrText = "ÖNorm"

			Case EnumModul.BRZSchnittstelle
				lstrText = "BRZ-Schnittstelle"

			Case EnumModul.WinCAD3DImport
				lstrText = "WinCAD 3D Datenimport"

			Case EnumModul.GBG
				lstrText = "GBG-Schnittstelle"

			Case EnumModul.GoBD
				lstrText = "GoBD-Schnittstelle"

			Case EnumModul.Akkordlohn
				lstrText = "Akkordlohn für Nachkalkulation"

			Case EnumModul.CaldeCalc
				lstrText = "CaldeCalc"

			Case EnumModul.ChefInfoSystem
				lstrText = "ChefInfoSystem"

			Case EnumModul.CodexApp
				lstrText = "Codex-App Anbindung"

			Case EnumModul.Immo
				lstrText = "Immo-Handwerkerportal-Schnittstelle"

			Case EnumModul.TelBuchCD
				lstrText = "Telefonbuch-CD Anbindung"

			Case EnumModul.TomTomWebfleet
				lstrText = "Tom Tom Webfleet Anbindung"

			Case EnumModul.DiTime
				lstrText = "DiTime Anbindung"

			Case EnumModul.AusschreibenDE
				lstrText = "Ausschreiben.de"

			Case EnumModul.WinAusbau
				lstrText = "WinAusbau-Erweiterungen"

			Case EnumModul.Rapport
				lstrText = "Rapport-Erfassung"

			Case EnumModul.LANNOVEL
				lstrText = "LANNOVEL-Schnittstelle"

			Case EnumModul.LeistungenDach
				lstrText = "Leistungen Dach"

			Case EnumModul.WinOpos
				lstrText = "WinOP"

			Case EnumModul.Budgetplanung
				lstrText = "Budget-Planung"

			Case EnumModul.DATEV
				lstrText = "DATEV-Schnittstelle"

			Case EnumModul.WinArchiv
				lstrText = "WinArchiv"

			Case EnumModul.WinJournal
				lstrText = "OneNoteAddIn"

			Case EnumModul.WinPlaner
				lstrText = "WinPlaner"

			Case EnumModul.ProjektStundenNachweis
				lstrText = "Projekt-Stundennachweis"

			Case EnumModul.WinMemo
				lstrText = "WinMemo"

			Case EnumModul.WordMakro
				lstrText = "WordAddIn"

			Case EnumModul.WinTelefonie
				lstrText = "WinTelefonie"

			Case EnumModul.WinZeit
				lstrText = "WinZeit"

			Case EnumModul.WinFotoPlus
				lstrText = "WinFoto+"

			Case EnumModul.WinControl
				lstrText = "WinControl"

			Case EnumModul.WinBZP
				lstrText = "WinBZP"

			Case EnumModul.WinMail
				lstrText = "WinMail"

			Case EnumModul.WinBarcode
				lstrText = "WinBarcode"

			Case EnumModul.WinTelefoniePlus
				lstrText = "WinTelefonie+"

			Case EnumModul.WinArchivDMS
				lstrText = "WinArchivDMS"

		End Select

		Return lstrText

	End Function
	Public Shared Function GetProgramFileName(penuModul As EnumModul) As String

		Dim mstrProgramFilename As String = ""
		Dim mstrExeFileName As String = ""

		' Only listed modules get a file name; any other module throws an ArgumentException naming
		' it.
		Select Case penuModul

			Case EnumModul.VelveLor

				mstrExeFileName = "Velvelor.exe"

			Case EnumModul.WinBZP

				mstrExeFileName = "WinBZP.exe"

			Case EnumModul.WinPlaner

				mstrExeFileName = "WinPlaner.exe"

			Case EnumModul.WinArchiv

				mstrExeFileName = "WinArchiv.exe"

			Case EnumModul.WinOpos

				mstrExeFileName = "op.exe"

			Case EnumModul.WinJournal

				mstrExeFileName = "VelvelorJournal.exe"

			Case EnumModul.WinMemo

				mstrExeFileName = "WinMemo.exe"

			Case EnumModul.WordMakro

				mstrExeFileName = "CopyMacro.exe"

			Case EnumModul.WinTelefonie

				mstrExeFileName = "WinTelefonie.exe"

			Case EnumModul.WinFotoPlus

				mstrExeFileName = "WinFotoKomfortPlus.exe"

			Case EnumModul.WinControl

				mstrExeFileName = "Geräteverwaltung.exe"

			' WinMail has an empty branch, so it returns an empty string instead of reaching Case
			' Else.
			Case EnumModul.WinMail

			Case EnumModul.WinBarcode
				mstrExeFileName = "WinBarcode.exe"

			Case EnumModul.WinTelefoniePlus
				mstrExeFileName = "WinTelefoniePlus.exe"

			Case EnumModul.WinArchivDMS
				mstrExeFileName = "WinArchivDMS.exe"

			Case Else
				Throw New ArgumentException("Fehler: ungültige Modul-Angabe: '" & GetModulName(penuModul) & "' In Modul.GetProgramFileName()")

		End Select

		mstrProgramFilename = mstrExeFileName

		Return mstrProgramFilename

	End Function
	Public Shared Function GetProgramFolder(penuModul As EnumModul) As String

		Dim mstrProgramFolder As String = ""
		' Modules not listed below get an empty folder. Several modules share the Velvelor folder
		' but have their own program file.
		Dim mstrExeFolder As String = ""

		' Unlike GetProgramFileName there is no Case Else, so no module throws here; the result is
		' a bare folder name, not joined to any base path.
		Select Case penuModul

			Case EnumModul.VelveLor
				mstrExeFolder = "Velvelor"

			Case EnumModul.WinBZP
				mstrExeFolder = "WinBZP"

			Case EnumModul.WinPlaner
				mstrExeFolder = "WinPlaner"

			Case EnumModul.WinArchiv
				mstrExeFolder = "WinArchiv"

			Case EnumModul.WinOpos
				mstrExeFolder = "Velvelor"

			Case EnumModul.WinJournal
				mstrExeFolder = "Velvelor"

			Case EnumModul.WinMemo
				mstrExeFolder = "Velvelor"

			Case EnumModul.WordMakro
				mstrExeFolder = "Velvelor"

			Case EnumModul.WinTelefonie
				mstrExeFolder = "Velvelor"

			Case EnumModul.WinFotoPlus
				mstrExeFolder = "Velvelor"

			Case EnumModul.WinControl
				mstrExeFolder = "WinControl"

			Case EnumModul.WinMail

			Case EnumModul.WinBarcode
				mstrExeFolder = "WinBarcode"

			Case EnumModul.WinTelefoniePlus
				mstrExeFolder = "WinTelefoniePlus"

			Case EnumModul.WinArchivDMS
				mstrExeFolder = "WinArchivDMS"

		End Select

		mstrProgramFolder = mstrExeFolder

		Return mstrProgramFolder

	End Function
	Public Shared Function GetProgramKey(penuModul As EnumModul) As String

		Dim mstrRegProgPath As String = ""

		' Each listed module returns its key directly; unlisted modules, and WinMail through its
		' empty case, fall through to the empty string. WinZeit has a key here although
		' GetProgramFileName throws for it.
		Select Case penuModul
			Case EnumModul.VelveLor
				Return "Velvelor"
			Case EnumModul.WinTelefonie
				Return "WinTelefonie"
			Case EnumModul.WinOpos
				Return "OP"
			Case EnumModul.WinPlaner
				Return "WinPlaner"
			Case EnumModul.WinArchiv
				Return "WinArchiv"
			Case EnumModul.WinJournal
				Return "VelvelorJournal"
			Case EnumModul.WordMakro
				Return "WordMacro"
			Case EnumModul.WinMemo
				Return "WinMemo"
			Case EnumModul.WinZeit
				Return "WinZeit"
			Case EnumModul.WinFotoPlus
				Return "WinFoto"
			Case EnumModul.WinBZP
				Return "WinBZP"
			Case EnumModul.WinControl
				Return "WinControl"
			Case EnumModul.WinMail
			Case EnumModul.WinBarcode
				Return "WinBarcode"
			Case EnumModul.WinTelefoniePlus
				Return "WinTelefoniePlus"
			Case EnumModul.WinArchivDMS
				Return "WinArchivDMS"
		End Select

		Return mstrRegProgPath

	End Function
	Public Shared Function GetSetupIniFileName(penuModul As EnumModul) As String

		Dim mstrSetupIniFilename As String = ""

		' Same fall-through pattern as GetProgramKey. The name is cdSetup plus a module name that
		' does not always equal the key: WinOpos has the key OP but the file cdSetupWinOP.ini.
		Select Case penuModul
			Case EnumModul.VelveLor
				Return "cdSetupVelvelor.ini"
			Case EnumModul.WinTelefonie
				Return "cdSetupWinTelefonie.ini"
			Case EnumModul.WinOpos
				Return "cdSetupWinOP.ini"
			Case EnumModul.WinPlaner
				Return "cdSetupWinPlaner.ini"
			Case EnumModul.WinArchiv
				Return "cdSetupWinArchiv.ini"
			Case EnumModul.WinJournal
				Return "cdSetupVelvelorJournal.ini"
			Case EnumModul.WordMakro
				Return "cdSetupWordMacro.ini"
			Case EnumModul.WinMemo
				Return "cdSetupWinMemo.ini"
			Case EnumModul.WinZeit
				Return "cdSetupWinZeit.ini"
			Case EnumModul.WinFotoPlus
				Return "cdSetupWinFoto.ini"
			Case EnumModul.WinBZP
				Return "cdSetupWinBZP.ini"
			Case EnumModul.WinControl
				Return "cdSetupWinControl.ini"
			Case EnumModul.WinMail
			Case EnumModul.WinBarcode
				Return "cdSetupWinBarcode.ini"
			Case EnumModul.WinTelefoniePlus
				Return "cdSetupWinTelefoniePlus.ini"
			Case EnumModul.WinArchivDMS
				Return "cdSetupWinArchivDMS.ini"
		End Select

		Return mstrSetupIniFilename

	End Function
	Public Shared Function GetUnterModulEnums() As List(Of EnumModul)

		Dim lListe As New List(Of EnumModul)

		For Each mModul As EnumModul In GetModulEnums

			' Unbekannt is excluded explicitly because GetIstHauptModul returns False for it and
			' it would otherwise count as a submodule.
			If GetIstHauptModul(mModul) = False And mModul <> EnumModul.Unbekannt Then
				lListe.Add(mModul)
			End If

		Next

		Return lListe

	End Function

	Public Shared Function GetUnterModulNr(penuModul As EnumModul) As Integer

		' The remainder gives the submodule part: 1203 gives 3, and a main module such as 1200
		' gives 0.
		Return CInt(penuModul) Mod 100

	End Function

	#End Region

End Class

End Namespace
