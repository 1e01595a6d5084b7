' Runs a combined project and repair search dialog and returns what the user picked as one string.
' ProjektReparaturSuche creates the user's settings store and a
' ProjektReparaturSucheErweitertViewModel, configures its find list, loads items and shows the
' mask through the base class. It then maps the selected items to prefixed project numbers joined
' by semicolons. BeforeShowDialogHook copies a window size saved for plain project search into the
' repair or combined mode when that mode has none saved. InitFieldInfosBySucheIni is marked
' obsolete; it rebuilds column visibility and sort order from a per-user ini file. Failures are
' reported through _LastError with an empty string as the result, never as a thrown exception.
Imports System.ComponentModel
Imports Common.VB.Classes
Imports Common.VB.UserControls.FindListUserControl
Imports SuchMasken.ViewModels
Imports SuchMasken.Classes

Namespace SuchMasken.Classes
''' <summary>
''' Search mask for projects and repairs; it adds only the hook override and the search entry point
''' to SuchMaskeBase.
''' </summary>
Public Class SuchMaskeProjekteReparaturen
	Inherits SuchMaskeBase

#Region "Konstruktor"

	''' <summary>
	''' The settings object goes straight to the base class; Einstellungen, which supplies the theme
	''' later on, is read from the base.
	''' </summary>
	Public Sub New(pEinstellungen As SuchMaskenEinstellungen)
		MyBase.New(pEinstellungen)
	End Sub

#End Region
#Region " Methods "

	''' <summary>
	''' The cast throws if the context is not a ProjektReparaturSucheErweitertViewModel, so the hook
	''' only fits dialogs created by ProjektReparaturSuche. Only repair search and combined mode are
	''' handled, because plain project search is the source of the size, not the target.
	''' </summary>
	Protected Overrides Sub BeforeShowDialogHook(pDataContext As Common.VB.UserControls.FindListUserControl.IFindListViewModel, pintBenutzerNr As Integer)
		Dim objProjektReparaturDataContext As ProjektReparaturSucheErweitertViewModel = CType(pDataContext, ProjektReparaturSucheErweitertViewModel)

		' Or is not short-circuiting, so both flags are read; for Boolean properties that gives
		' the same result as OrElse.
		If objProjektReparaturDataContext.ProjektReparaturSucheVM.ReparaturSuche Or objProjektReparaturDataContext.ProjektReparaturSucheVM.ProjektReparaturWahl Then
			' Fenstergröße ggf. aus Projektsuchemaske holen
			Dim objProjektReparaturSucheWindowSizeDB As Object = Nothing
			Dim strProjektReparaturSucheWindowSize As String = ""
			' The key depends on the mode, e.g. ProjektReparaturWahl True gives
			' "SuchModul_ProjektReparaturSuchen_ProjektReparatur_ProjektReparaturSucheErweitert"
			' and False gives the same with "Reparatur" in the middle, matching the pattern of the
			' project key read below.
			Dim strProjektReparaturSucheModulname As String = "SuchModul_ProjektReparaturSuchen_" & If(objProjektReparaturDataContext.ProjektReparaturSucheVM.ProjektReparaturWahl, "ProjektReparatur", "Reparatur") & "_ProjektReparaturSucheErweitert"

			' ReadSetting can come back with Nothing when no entry exists; the IsNothing test
			' leaves the string empty in that case.
			objProjektReparaturSucheWindowSizeDB = pDataContext.Settings.ReadSetting(strProjektReparaturSucheModulname, "Window", GetType(String))
			If Not IsNothing(objProjektReparaturSucheWindowSizeDB) Then strProjektReparaturSucheWindowSize = CType(objProjektReparaturSucheWindowSizeDB, String)

			' Only a missing or empty size for this mode triggers the fallback, so a size already
			' stored for repair or combined mode is never overwritten.
			If String.IsNullOrEmpty(strProjektReparaturSucheWindowSize) Then

				' The key of the plain project search mode, whose window size serves as the
				' default.
				objProjektReparaturSucheWindowSizeDB = pDataContext.Settings.ReadSetting("SuchModul_ProjektReparaturSuchen_Projekt_ProjektReparaturSucheErweitert", "Window", GetType(String))
				If Not IsNothing(objProjektReparaturSucheWindowSizeDB) Then strProjektReparaturSucheWindowSize = CType(objProjektReparaturSucheWindowSizeDB, String)
				' The borrowed size is written under this mode's own key, so the next dialog finds
				' it directly and the fallback runs only once; if the project key is empty too,
				' nothing is written.
				If Not String.IsNullOrEmpty(strProjektReparaturSucheWindowSize) Then pDataContext.Settings.WriteSetting(strProjektReparaturSucheModulname, "Window", strProjektReparaturSucheWindowSize)

			End If
		End If

	End Sub

	''' <summary>
	''' Does nothing when the ini file for this user does not exist, leaving all field infos
	''' untouched. Otherwise it clears all filters and search flags, then re-enables columns and
	''' sorting from the ini in a repair section and a project section.
	''' </summary>
	<Obsolete> Protected Sub InitFieldInfosBySucheIni(pDataContext As Common.VB.UserControls.FindListUserControl.IFindListViewModel, pintBenutzerNr As Integer)

		Dim ProjektReparaturDataContext As ProjektReparaturSucheErweitertViewModel = CType(pDataContext, ProjektReparaturSucheErweitertViewModel)
		Dim objProjektReparaturSucheFieldInfos As ProjektReparaturFieldInfos = ProjektReparaturDataContext.ProjektReparaturSucheVM.ProjektReparaturFieldInfos
		Dim IniFile As SucheIni
		IniFile = New SucheIni(pintBenutzerNr)

		If IO.File.Exists(IniFile.IniFilePath) Then

			' All filters are reset first, so only what the ini enables below stays in effect.
			objProjektReparaturSucheFieldInfos.FieldInfos.ForEach(Sub(ByVal fi As FieldInfo)
																	  fi.IsFilterActive = False
																  End Sub)
			' These search flags are cleared unconditionally; nothing in this method sets them
			' back to True.
			objProjektReparaturSucheFieldInfos.AktVarianteSuchen = False
			objProjektReparaturSucheFieldInfos.AngebotssummeSuchen = False
			objProjektReparaturSucheFieldInfos.ArchAdresseSuchen = False
			objProjektReparaturSucheFieldInfos.AngebotAdresseSuchen = False
			objProjektReparaturSucheFieldInfos.RechnungsAdresseSuchen = False
			objProjektReparaturSucheFieldInfos.HEMailSuchen = False
			objProjektReparaturSucheFieldInfos.HMobilSuchen = False
			objProjektReparaturSucheFieldInfos.HMobil2Suchen = False
			objProjektReparaturSucheFieldInfos.HTelefon2Suchen = False
			objProjektReparaturSucheFieldInfos.NotizenSuchen = False
			objProjektReparaturSucheFieldInfos.PrjBezeichnungSuchen = False
			objProjektReparaturSucheFieldInfos.RechnungssummeSuchen = False
			objProjektReparaturSucheFieldInfos.EndwertSuchen = False
			objProjektReparaturSucheFieldInfos.AuszuführendeArbeitenSuchen = False
			objProjektReparaturSucheFieldInfos.BemerkungSuchen = False

			' Repair settings apply in repair search and also in combined mode.
			If ProjektReparaturDataContext.ProjektReparaturSucheVM.ReparaturSuche Or ProjektReparaturDataContext.ProjektReparaturSucheVM.ProjektReparaturWahl Then

				If IniFile.ReparaturPrjNrSuchen Then
					objProjektReparaturSucheFieldInfos.PrjNrAnzeigen = True
				End If
				' Each sort lambda sets the named field to Ascending and every other field to
				' Nothing, so one Sortieren flag replaces the whole sort order. When several flags
				' are set, the last one processed wins, e.g. ReparaturPrjNrSortieren and
				' ReparaturEndwertSortieren both True leave only Endwert sorted.
				If IniFile.ReparaturPrjNrSortieren Then objProjektReparaturSucheFieldInfos.FieldInfos.ForEach(Sub(ByVal fi As FieldInfo)
																												  fi.SortDirection = If(fi.FieldName = "PrjNr", ListSortDirection.Ascending, CType(Nothing, ListSortDirection?))
																											  End Sub)
				' The Anzeigen flags are only ever set to True here, never cleared, so visibility
				' accumulates across both sections.
				If IniFile.ReparaturPrjSuchbegriffSuchen Then
					objProjektReparaturSucheFieldInfos.PrjSuchbegriffAnzeigen = True
				End If
				If IniFile.ReparaturPrjSuchbegriffSortieren Then objProjektReparaturSucheFieldInfos.FieldInfos.ForEach(Sub(ByVal fi As FieldInfo)
																														  fi.SortDirection = If(fi.FieldName = "PrjSuchbegriff", ListSortDirection.Ascending, CType(Nothing, ListSortDirection?))
																													  End Sub)
				If IniFile.ReparaturPrjEDatumSortieren Then objProjektReparaturSucheFieldInfos.FieldInfos.ForEach(Sub(ByVal fi As FieldInfo)
																													  fi.SortDirection = If(fi.FieldName = "PrjEDatum", ListSortDirection.Ascending, CType(Nothing, ListSortDirection?))
																												  End Sub)
				If IniFile.ReparaturPrjBDatumSortieren Then objProjektReparaturSucheFieldInfos.FieldInfos.ForEach(Sub(ByVal fi As FieldInfo)
																													  fi.SortDirection = If(fi.FieldName = "PrjBDatum", ListSortDirection.Ascending, CType(Nothing, ListSortDirection?))
																												  End Sub)
				If IniFile.ReparaturStatusSuchen Then
					objProjektReparaturSucheFieldInfos.StatusAnzeigen = True
				End If
				If IniFile.ReparaturStatusSortieren Then objProjektReparaturSucheFieldInfos.FieldInfos.ForEach(Sub(ByVal fi As FieldInfo)
																												   fi.SortDirection = If(fi.FieldName = "Status", ListSortDirection.Ascending, CType(Nothing, ListSortDirection?))
																											   End Sub)
				If IniFile.ReparaturHNrSuchen Then
					objProjektReparaturSucheFieldInfos.HNrAnzeigen = True
				End If
				If IniFile.ReparaturHNrSortieren Then objProjektReparaturSucheFieldInfos.FieldInfos.ForEach(Sub(ByVal fi As FieldInfo)
																												fi.SortDirection = If(fi.FieldName = "HNr", ListSortDirection.Ascending, CType(Nothing, ListSortDirection?))
																											End Sub)
				If IniFile.ReparaturHName1Suchen Then
					objProjektReparaturSucheFieldInfos.HName1Anzeigen = True
				End If
				If IniFile.ReparaturHName1Sortieren Then objProjektReparaturSucheFieldInfos.FieldInfos.ForEach(Sub(ByVal fi As FieldInfo)
																												   fi.SortDirection = If(fi.FieldName = "HName1", ListSortDirection.Ascending, CType(Nothing, ListSortDirection?))
																											   End Sub)
				If IniFile.ReparaturHPLZSuchen Then
					objProjektReparaturSucheFieldInfos.HPLZAnzeigen = True
				End If
				If IniFile.ReparaturHPLZSortieren Then objProjektReparaturSucheFieldInfos.FieldInfos.ForEach(Sub(ByVal fi As FieldInfo)
																												 fi.SortDirection = If(fi.FieldName = "HPLZ", ListSortDirection.Ascending, CType(Nothing, ListSortDirection?))
																											 End Sub)
				If IniFile.ReparaturAuszuführendeArbeitenSuchen Then
					objProjektReparaturSucheFieldInfos.AuszuführendeArbeitenAnzeigen = True
				End If
				If IniFile.ReparaturAuszuführendeArbeitenSortieren Then objProjektReparaturSucheFieldInfos.FieldInfos.ForEach(Sub(ByVal fi As FieldInfo)
																																 fi.SortDirection = If(fi.FieldName = "AuszuführendeArbeiten", ListSortDirection.Ascending, CType(Nothing, ListSortDirection?))
																															 End Sub)
				If IniFile.ReparaturBestellzeichenSuchen Then
					objProjektReparaturSucheFieldInfos.BestellzeichenAnzeigen = True
				End If
				If IniFile.ReparaturBestellzeichenSortieren Then objProjektReparaturSucheFieldInfos.FieldInfos.ForEach(Sub(ByVal fi As FieldInfo)
																														   fi.SortDirection = If(fi.FieldName = "Bestellzeichen", ListSortDirection.Ascending, CType(Nothing, ListSortDirection?))
																													   End Sub)
				If IniFile.ReparaturBemerkungSuchen Then
					objProjektReparaturSucheFieldInfos.BemerkungAnzeigen = True
				End If
				If IniFile.ReparaturBemerkungSortieren Then objProjektReparaturSucheFieldInfos.FieldInfos.ForEach(Sub(ByVal fi As FieldInfo)
																													   fi.SortDirection = If(fi.FieldName = "Bemerkung", ListSortDirection.Ascending, CType(Nothing, ListSortDirection?))
																												   End Sub)
				If IniFile.ReparaturRechnungsNrSuchen Then
					objProjektReparaturSucheFieldInfos.RechnungsNrAnzeigen = True
				End If
				If IniFile.ReparaturRechnungsNrSortieren Then objProjektReparaturSucheFieldInfos.FieldInfos.ForEach(Sub(ByVal fi As FieldInfo)
																														fi.SortDirection = If(fi.FieldName = "RechnungsNr", ListSortDirection.Ascending, CType(Nothing, ListSortDirection?))
																													End Sub)
				If IniFile.ReparaturGutschriftNrSuchen Then
					objProjektReparaturSucheFieldInfos.GutschriftNrAnzeigen = True
				End If
				If IniFile.ReparaturGutschriftNrSortieren Then objProjektReparaturSucheFieldInfos.FieldInfos.ForEach(Sub(ByVal fi As FieldInfo)
																														 fi.SortDirection = If(fi.FieldName = "GutschriftNr", ListSortDirection.Ascending, CType(Nothing, ListSortDirection?))
																													 End Sub)
				If IniFile.ReparaturEndwertSuchen Then
					objProjektReparaturSucheFieldInfos.EndwertAnzeigen = True
				End If
				If IniFile.ReparaturEndwertSortieren Then objProjektReparaturSucheFieldInfos.FieldInfos.ForEach(Sub(ByVal fi As FieldInfo)
																													fi.SortDirection = If(fi.FieldName = "Endwert", ListSortDirection.Ascending, CType(Nothing, ListSortDirection?))
																												End Sub)
			End If

			' In combined mode both sections run: columns become the union of both ini sections,
			' while any project sort flag overrides the repair sort chosen above, since this block
			' runs later.
			If (ProjektReparaturDataContext.ProjektReparaturSucheVM.ProjektSuche Or ProjektReparaturDataContext.ProjektReparaturSucheVM.ProjektReparaturWahl) Then

				If IniFile.ProjektPrjNrSuchen Then
					objProjektReparaturSucheFieldInfos.PrjNrAnzeigen = True
				End If
				' Same replace-all sort pattern as in the repair section, keyed by the project ini
				' flags.
				If IniFile.ProjektPrjNrSortieren Then objProjektReparaturSucheFieldInfos.FieldInfos.ForEach(Sub(ByVal fi As FieldInfo)
																											   fi.SortDirection = If(fi.FieldName = "PrjNr", ListSortDirection.Ascending, CType(Nothing, ListSortDirection?))
																										   End Sub)
				If IniFile.ProjektPrjSuchbegriffSuchen Then
					objProjektReparaturSucheFieldInfos.PrjSuchbegriffAnzeigen = True
				End If
				If IniFile.ProjektPrjSuchbegriffSortieren Then objProjektReparaturSucheFieldInfos.FieldInfos.ForEach(Sub(ByVal fi As FieldInfo)
																														  fi.SortDirection = If(fi.FieldName = "PrjSuchbegriff", ListSortDirection.Ascending, CType(Nothing, ListSortDirection?))
																													  End Sub)
				If IniFile.ProjektStatusSuchen Then
					objProjektReparaturSucheFieldInfos.StatusAnzeigen = True
				End If
				If IniFile.ProjektStatusSortieren Then objProjektReparaturSucheFieldInfos.FieldInfos.ForEach(Sub(ByVal fi As FieldInfo)
																												 fi.SortDirection = If(fi.FieldName = "Status", ListSortDirection.Ascending, CType(Nothing, ListSortDirection?))
																											 End Sub)
				If IniFile.ProjektHNrSuchen Then
					objProjektReparaturSucheFieldInfos.HNrAnzeigen = True
				End If
				If IniFile.ProjektHNrSortieren Then objProjektReparaturSucheFieldInfos.FieldInfos.ForEach(Sub(ByVal fi As FieldInfo)
																											  fi.SortDirection = If(fi.FieldName = "HNr", ListSortDirection.Ascending, CType(Nothing, ListSortDirection?))
																										  End Sub)
				If IniFile.ProjektHName1Suchen Then
					objProjektReparaturSucheFieldInfos.HName1Anzeigen = True
				End If
				If IniFile.ProjektHName1Sortieren Then objProjektReparaturSucheFieldInfos.FieldInfos.ForEach(Sub(ByVal fi As FieldInfo)
																												 fi.SortDirection = If(fi.FieldName = "HName1", ListSortDirection.Ascending, CType(Nothing, ListSortDirection?))
																											 End Sub)
				If IniFile.ProjektHName2Suchen Then
					objProjektReparaturSucheFieldInfos.HName2Anzeigen = True
				End If
				If IniFile.ProjektHName2Sortieren Then objProjektReparaturSucheFieldInfos.FieldInfos.ForEach(Sub(ByVal fi As FieldInfo)
																												 fi.SortDirection = If(fi.FieldName = "HName2", ListSortDirection.Ascending, CType(Nothing, ListSortDirection?))
																											 End Sub)
				If IniFile.ProjektHPLZSuchen Then
					objProjektReparaturSucheFieldInfos.HPLZAnzeigen = True
				End If
				If IniFile.ProjektHPLZSortieren Then objProjektReparaturSucheFieldInfos.FieldInfos.ForEach(Sub(ByVal fi As FieldInfo)
																												fi.SortDirection = If(fi.FieldName = "HPLZ", ListSortDirection.Ascending, CType(Nothing, ListSortDirection?))
																											End Sub)
				If IniFile.ProjektHOrtSuchen Then
					objProjektReparaturSucheFieldInfos.HOrtAnzeigen = True
				End If
				If IniFile.ProjektHOrtSortieren Then objProjektReparaturSucheFieldInfos.FieldInfos.ForEach(Sub(ByVal fi As FieldInfo)
																												fi.SortDirection = If(fi.FieldName = "HOrt", ListSortDirection.Ascending, CType(Nothing, ListSortDirection?))
																											End Sub)
				If IniFile.ProjektBestellzeichenSuchen Then
					objProjektReparaturSucheFieldInfos.BestellzeichenAnzeigen = True
				End If
				If IniFile.ProjektBestellzeichenSortieren Then objProjektReparaturSucheFieldInfos.FieldInfos.ForEach(Sub(ByVal fi As FieldInfo)
																														  fi.SortDirection = If(fi.FieldName = "Bestellzeichen", ListSortDirection.Ascending, CType(Nothing, ListSortDirection?))
																													  End Sub)
				If IniFile.ProjektRechnungsNrSuchen Then
					objProjektReparaturSucheFieldInfos.RechnungsNrAnzeigen = True
				End If
				If IniFile.ProjektRechnungsNrSortieren Then objProjektReparaturSucheFieldInfos.FieldInfos.ForEach(Sub(ByVal fi As FieldInfo)
																														  fi.SortDirection = If(fi.FieldName = "RechnungsNr", ListSortDirection.Ascending, CType(Nothing, ListSortDirection?))
																													  End Sub)
				If IniFile.ProjektAngebotssummeSuchen Then
					objProjektReparaturSucheFieldInfos.AngebotssummeAnzeigen = True
				End If
				If IniFile.ProjektAngebotssummeSortieren Then objProjektReparaturSucheFieldInfos.FieldInfos.ForEach(Sub(ByVal fi As FieldInfo)
																														   fi.SortDirection = If(fi.FieldName = "Angebotssumme", ListSortDirection.Ascending, CType(Nothing, ListSortDirection?))
																													   End Sub)
				If IniFile.ProjektGutschriftNrSuchen Then
					objProjektReparaturSucheFieldInfos.GutschriftNrAnzeigen = True
				End If

				' The date sorts come last in this section, so if set they win over every other
				' project or repair sort flag.
				If IniFile.ProjektPrjEDatumSortieren Then objProjektReparaturSucheFieldInfos.FieldInfos.ForEach(Sub(ByVal fi As FieldInfo)
																													fi.SortDirection = If(fi.FieldName = "PrjEDatum", ListSortDirection.Ascending, CType(Nothing, ListSortDirection?))
																												End Sub)
				If IniFile.ProjektPrjBDatumSortieren Then objProjektReparaturSucheFieldInfos.FieldInfos.ForEach(Sub(ByVal fi As FieldInfo)
																													fi.SortDirection = If(fi.FieldName = "PrjBDatum", ListSortDirection.Ascending, CType(Nothing, ListSortDirection?))
																												End Sub)


			End If

			' The rebuilt field list is handed to the find list view model so the grid uses the
			' ini-derived columns and sort order.
			ProjektReparaturDataContext.ProjektReparaturSucheVM.FindListVM.FieldInfos = ProjektReparaturDataContext.ProjektReparaturSucheVM.ProjektReparaturFieldInfos.FieldInfos

		End If

	End Sub

	''' <summary>
	''' The ByRef flag works both ways: on entry it says whether calling position entry is allowed,
	''' and on return it holds the user's choice from the dialog. The result is the joined
	''' selection, or an empty string when an error occurred or nothing was chosen; callers tell the
	''' two apart by checking _LastError.
	''' </summary>
	Public Function ProjektReparaturSuche(penuSettingsDB As EnumSettingsDB, pstrTitle As String, pbolMutliSelection As Boolean, pstrSuchbegriff As String, pstrInfotext As String, pbolProjektSuche As Boolean, pbolReparaturSuche As Boolean, pbolProjektReparaturWahl As Boolean, ByRef prefbolPosErfAufrufen As Boolean, pintBenutzerNr As Integer, pstrAdressgruppeKuerzel As String, pstrKundenNr As String, pbolNurFürAktKunde As Boolean, pbolDirektAnzeigen As Boolean, Optional pintHwndParent As Integer = 0) As String

		' Cleared first so an error from an earlier call cannot be mistaken for a failure of this
		' one.
		_LastError = ""
		Dim strProjektReparaturList As String
		Dim ProjektReparaturResultList As List(Of Object)
		Dim PrjNrs As List(Of String)

		Try
			' Settings are stored in the database chosen by penuSettingsDB and kept per
			' ComputerUser.
			Dim objSettingsDb As New Common.VB.Classes.UserDBSettings(DA, GetDBName(penuSettingsDB), ComputerUser)

			' Fenster-Title für Settings
			Dim strSettingsModulname As String = "SuchModul_ProjektReparaturSuchen_" & If(pbolProjektReparaturWahl, "ProjektReparatur", If(pbolReparaturSuche, "Reparatur", "Projekt"))

			' ViewModel erzeugen
			Dim ProjektReparaturDataContext As New ProjektReparaturSucheErweitertViewModel(DA, objSettingsDb, strSettingsModulname)

			' All view model settings are made before LoadItems and before the dialog is shown, so
			' the loaded items and the first display already reflect them.
			With ProjektReparaturDataContext.ProjektReparaturSucheVM
				' Multi-selection maps to Extended, otherwise Single; the outer CType leaves the
				' value unchanged.
				.FindListVM.SelectionMode = CType(If(pbolMutliSelection, System.Windows.Controls.SelectionMode.Extended, System.Windows.Controls.SelectionMode.Single), System.Windows.Controls.SelectionMode)
				.FindListVM.DisplayGrouping = True
				.FindListVM.DisplayHighlighting = True
				.FindListVM.HighlightingEnabled = True
				.FindListVM.SearchAsYouType = True
				'Window-Title setzen
				.FindListVM.Title = pstrTitle
				' A given search term is used as is. Without one, DirektAnzeigen chooses between
				' String.Empty and Nothing, so the find list receives two different values for
				' those cases.
				If Not String.IsNullOrEmpty(pstrSuchbegriff) Then
					.FindListVM.SearchTerm = pstrSuchbegriff
				Else
					.FindListVM.SearchTerm = If(pbolDirektAnzeigen, String.Empty, Nothing)
				End If
				.ProjektReparaturWahl = pbolProjektReparaturWahl
				' The group abbreviation is put in front of the customer number, e.g. "K" and
				' "1234" give "K1234". With an empty customer number, KundenNr holds the
				' abbreviation alone, and AktKunde stays False.
				.KundenNr = pstrAdressgruppeKuerzel & pstrKundenNr
				' The current-customer filter starts switched on and is shown only when a customer
				' number was passed.
				.ExtraSettingsVM.AktKunde = Not String.IsNullOrEmpty(pstrKundenNr)
				.ExtraSettingsVM.DisplayAktKunde = Not String.IsNullOrEmpty(pstrKundenNr)
				' The lock follows pbolNurFürAktKunde alone and does not depend on whether a
				' customer number was given.
				.ExtraSettingsVM.IsAktKundeLocked = pbolNurFürAktKunde
				.ExtraSettingsVM.AdressenMehrzeilig = True
				.ExtraSettingsVM.NotizenMehrzeilig = True
				' Whether the dialog may offer position entry comes from the incoming value of the
				' ByRef flag.
				.ExtraButtonsVM.PosErfAufrufenErlaubt = prefbolPosErfAufrufen
				'Items laden
				.LoadItems(pbolProjektSuche, pbolReparaturSuche)
			End With

			' Suchmaske anzeigen
			ProjektReparaturResultList = ShowSuchMaske(pintHwndParent, ProjektReparaturDataContext, pstrInfotext, Einstellungen.TelerikTheme, pintBenutzerNr, _LastError)
			' _LastError kann dierch ShowSuchMaske() befüllt werden
			prefbolPosErfAufrufen = ProjektReparaturDataContext.ProjektReparaturSucheVM.PosErfAufrufen
			' The ByRef flag is copied back before this error check, so the caller receives the
			' dialog's choice even when an empty string is returned for an error.
			If Not String.IsNullOrEmpty(_LastError) Then Return String.Empty

			' die "normale" Such-Liste (mit "R17.iv1;P12.ii3" oder "R17.iv1" oder "P12.ii3")
			PrjNrs = (From pr In ProjektReparaturResultList.OfType(Of ProjektReparatur)().ToList Select If(Not IsNothing(pr.Reparatur), "R", "P") & pr.PrjNr).ToList
			' OfType drops results that are not ProjektReparatur. Each remaining item gets "R"
			' when its Reparatur is set and "P" otherwise, in front of PrjNr, e.g. a repair 5 and
			' a project 9 give "R5;P9". An empty selection yields an empty string.
			strProjektReparaturList = String.Join(";", PrjNrs)
			Return strProjektReparaturList

		Catch ex As Exception
			' Any exception, including one from the dialog or from a missing result list, becomes
			' an error message in _LastError, and the caller gets an empty string.
			_LastError = ErrorHelper.GetErrMsg(ex, True)
			Return String.Empty
		End Try

	End Function

#End Region

End Class
End Namespace
