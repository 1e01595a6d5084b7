Imports System.ComponentModel
Imports System.Windows.Controls
Imports SuchMasken.ViewModels
Imports Common.VB.Classes
Imports Common.VB.Data.Repositories
Imports Common.VB.Interfaces
Imports Common.VB.UserControls

Namespace SuchMasken.Classes
''' <summary>
''' Search mask for articles and services. It returns the chosen keys as a semicolon-joined string.
''' </summary>
Public Class SuchMaskeArtikelLeistungen
	Inherits SuchMaskeBase

	''' <summary>
	''' Suchmaske für Artikel + Leistungen
	''' </summary>
	''' <param name="pEinstellungen"></param>
	''' <remarks></remarks>
	Public Sub New(ByVal pEinstellungen As SuchMaskenEinstellungen)
		MyBase.New(pEinstellungen)
	End Sub


	''' <summary>
	''' Aufruf der Suchoberfläche zur Auswahl von Artikel und/oder Leistungsnummern
	''' </summary>
	''' <param name="penuSettingsDB">[in] Name der Datenbankdatei, in der die Benutzereinstellungen gespeichert werden</param>
	''' <param name="pstrTitle">[in] Dialogtitel</param>
	''' <param name="pbolMutliSelection">[in] Gibt an, ob Mehrfachselektion auf der Ergebnisliste erlaubt ist (True) oder nicht (False, Default).</param>
	''' <param name="pstrSuchbegriff">[in] Suchbegriff</param>
	''' <param name="pstrInfotext">Anzeige im Infotextfeld auf der Suchmaske</param>
	''' <param name="pbolArtikelSuche">Soll die Artikelsuche ein- (True) oder ausgeschaltet (False) sein?</param>
	''' <param name="pbolLeistungsSuche">Soll die Leistungssuche eingeschaltet (True) oder ausgeschaltet (False) sein?</param>
	''' <param name="pbolArtikelLeistungWahl">Sollen Artikel+Leistungen wählbar sein?</param>
	''' <param name="pintBenutzerNr">[in] Das Script sichert erfolgreiche Änderungen IMMER für den aktuell am PC angemeldeten Benutzer. Geben Sie hier eine ID an, um bei einem anderen Benutzer zuzuschlagen</param>
	''' <param name="pintHwndParent">[in] Handle des MDI-Childfenster (create with DotCReportX)</param>
	''' <returns>Liefert eine Liste sämtlicher im Suchfenster selektierten Artikelnummern zurück, jede Artikelnummer wird durch Semikolon getrennt ausgegeben, oder String.Empty im Fehlerfall/Suche abgebrochen</returns>
	''' <remarks>
	''' LastError enthält nach Aufruf dieser Prozedur den aufgetretenen Fehler bei der Verarbeitung.
	'''
	''' ACHTUNG: Die Rückgabeliste wird gemäß der Ergebnistabelle der Datenbank sortiert, nicht nach der Selektionsreihenfolge in der Ergebnisliste!
	''' </remarks>
	Public Function ArtikelLeistungsSuche(ByVal penuSettingsDB As EnumSettingsDB, ByVal pstrTitle As String, ByVal pbolMutliSelection As Boolean, ByVal pstrSuchbegriff As String, ByVal pstrInfotext As String, ByVal pbolArtikelSuche As Boolean, ByVal pbolLeistungsSuche As Boolean, ByVal pbolArtikelLeistungWahl As Boolean, pintBenutzerNr As Integer, Optional pintHwndParent As Integer = 0) As String
		Dim lisSelectedItems As List(Of ArtikelLeistung)
		Dim userDBSettings As UserDBSettings
		Dim strSettingsKey As String
		Dim artikelLeistungsSuchErweitertVM As ArtikelLeistungsSucheErweitertViewModel
		Dim artikelLeistungsSucheVM As ArtikelLeistungsSucheViewModel
		Dim lisSelectedKeys As List(Of String)

		' Cleared first because this field is passed ByRef into ShowSuchMaske, and any non-empty
		' value afterwards is treated as a failure.
		_LastError = ""

		Try
			userDBSettings = New UserDBSettings(DA, GetDBName(penuSettingsDB), ComputerUser)

			' Each mode keeps its own stored settings, and ArtikelLeistungWahl takes priority over
			' the Leistung flag. Wahl False with Leistung True gives
			' "SuchModul_ArtikelLeistungSuchen_Leistung". Both False gives "..._Artikel".
			strSettingsKey = "SuchModul_ArtikelLeistungSuchen_" & If(pbolArtikelLeistungWahl, "ArtikelLeistung", If(pbolLeistungsSuche, "Leistung", "Artikel"))
			artikelLeistungsSuchErweitertVM = New ArtikelLeistungsSucheErweitertViewModel(DA, userDBSettings, strSettingsKey)
			artikelLeistungsSucheVM = artikelLeistungsSuchErweitertVM.ArtikLeistVM

			With artikelLeistungsSucheVM
				.FindListVM.SelectionMode = If(pbolMutliSelection, SelectionMode.Extended, SelectionMode.Single)

				.FindListVM.DisplayGrouping = True
				.FindListVM.DisplayHighlighting = True
				.FindListVM.HighlightingEnabled = True
				.FindListVM.SearchAsYouType = True

				' An empty search term is passed as Nothing, so no initial search is set.
				.FindListVM.SearchTerm = If(String.IsNullOrEmpty(pstrSuchbegriff), Nothing, pstrSuchbegriff)

				.FindListVM.Title = pstrTitle

				.ArtikelLeistungWahl = pbolArtikelLeistungWahl

				' Clipboard export is offered only when several rows can be selected.
				.ExtraButtonsVM.ZwischenablageErlaubt = pbolMutliSelection

				.LoadItems(pbolArtikelSuche, pbolLeistungsSuche)

			End With

			Dim lis As List(Of Object)
			lis = ShowSuchMaske(pintHwndParent, artikelLeistungsSuchErweitertVM, pstrInfotext, Einstellungen.TelerikTheme, pintBenutzerNr, _LastError)
			' Runs after every close, including cancel, and before the error check.
			artikelLeistungsSuchErweitertVM.ArtikLeistVM.CancelLoadItems()

			' A settings transfer error returns String.Empty, and LastError holds the message.
			If Not String.IsNullOrEmpty(_LastError) Then
				Return String.Empty
			End If

			' OfType drops any selected object that is not an ArtikelLeistung.
			lisSelectedItems = lis.OfType(Of ArtikelLeistung).ToList
			' Services get prefix "L", everything else gets "A", so equal numbers stay distinct.
			' Service 200 and article 100 become "L200" and "A100".
			lisSelectedKeys = lisSelectedItems.Select(Function(al As ArtikelLeistung) (If(Not IsNothing(al.Leistung), "L", "A") & al.Nr)).ToList
			' Distinct keeps the first occurrence and its position.
			lisSelectedKeys = lisSelectedKeys.Distinct.ToList 'Avoid duplicates

			' Cancel or no selection yields String.Empty. Only LastError tells an error apart from
			' a cancel.
			Return String.Join(";", lisSelectedKeys)
		Catch ex As Exception
			' Any exception also returns String.Empty, with the message in LastError.
			_LastError = ErrorHelper.GetErrMsg(ex, True)
			Return String.Empty
		End Try
	End Function

	<Obsolete()>
	Protected Sub InitFieldInfosBySucheIni(ByVal pDataContext As FindListUserControl.IFindListViewModel, ByVal pintBenutzerNr As Integer)
		Dim lartikLeistVM As ArtikelLeistungsSucheErweitertViewModel
		Dim artikelLeistungFieldInfos As ArtikelLeistungFieldInfos
		Dim sucheIni As SucheIni

		' Throws InvalidCastException if the data context is another view model type.
		lartikLeistVM = CType(pDataContext, ArtikelLeistungsSucheErweitertViewModel)
		artikelLeistungFieldInfos = lartikLeistVM.ArtikLeistVM.ArtikelLeistungFieldInfos

		sucheIni = New SucheIni(pintBenutzerNr)

		' Nothing changes unless the user's suche.ini exists. Filters and price/cost searching are
		' reset first. The ini flags only switch display on, never off.
		If IO.File.Exists(sucheIni.IniFilePath) Then
			'Set default values from suche.ini
			'- DO NOT Filter
			artikelLeistungFieldInfos.FieldInfos.ForEach(Sub(fi As FindListUserControl.FieldInfo) fi.IsFilterActive = False)

			'- DO NOT search in price and cost fields
			artikelLeistungFieldInfos.EHPreisSuchen = False
			artikelLeistungFieldInfos.FremdkostenSuchen = False
			artikelLeistungFieldInfos.LagerpreisSuchen = False
			artikelLeistungFieldInfos.LohnminutenSuchen = False
			artikelLeistungFieldInfos.MatKostenSuchen = False
			artikelLeistungFieldInfos.NettoEKSuchen = False
			artikelLeistungFieldInfos.StreckenpreisSuchen = False

			' - display and order-by
			' (For those fields, which are checked in suche.ini)
			'-- Nr
			If sucheIni.ArtikelLeistungNrSuchen Then
				artikelLeistungFieldInfos.NrAnzeigen = True
			End If
			If sucheIni.ArtikelLeistungNrSortieren Then
				' Each Sortieren flag clears the sort on every other field. If several are set,
				' the last one checked wins, in the order Nr, Kurztext, Warengruppe, MatchCode,
				' EAN_Nummer.
				artikelLeistungFieldInfos.FieldInfos.ForEach(Sub(fi As FindListUserControl.FieldInfo) fi.SortDirection = If(fi.FieldName = "Nr", ListSortDirection.Ascending, CType(Nothing, ListSortDirection?)))
			End If

			'-- Kurztext
			If sucheIni.ArtikelLeistungKurztextSuchen Then
				artikelLeistungFieldInfos.KurztextAnzeigen = True
			End If
			If sucheIni.ArtikelLeistungKurztextSortieren Then
				artikelLeistungFieldInfos.FieldInfos.ForEach(Sub(fi As FindListUserControl.FieldInfo) fi.SortDirection = If(fi.FieldName = "Kurztext", ListSortDirection.Ascending, CType(Nothing, ListSortDirection?)))
			End If

			'-- Warengruppe
			If sucheIni.ArtikelLeistungWarengruppeSuchen Then
				artikelLeistungFieldInfos.WarengruppeAnzeigen = True
			End If
			If sucheIni.ArtikelLeistungWarengruppeSortieren Then
				artikelLeistungFieldInfos.FieldInfos.ForEach(Sub(fi As FindListUserControl.FieldInfo) fi.SortDirection = If(fi.FieldName = "Warengruppe", ListSortDirection.Ascending, CType(Nothing, ListSortDirection?)))
			End If

			'-- MatchCode
			If sucheIni.ArtikelLeistungMatchCodeSuchen Then
				artikelLeistungFieldInfos.MatchCodeAnzeigen = True
			End If
			If sucheIni.ArtikelLeistungMatchCodeSortieren Then
				artikelLeistungFieldInfos.FieldInfos.ForEach(Sub(fi As FindListUserControl.FieldInfo) fi.SortDirection = If(fi.FieldName = "MatchCode", ListSortDirection.Ascending, CType(Nothing, ListSortDirection?)))
			End If

			'-- EAN_Nummer
			If sucheIni.ArtikelLeistungEAN_NummerSuchen Then
				artikelLeistungFieldInfos.EAN_NummerAnzeigen = True
			End If
			If sucheIni.ArtikelLeistungEAN_NummerSortieren Then
				artikelLeistungFieldInfos.FieldInfos.ForEach(Sub(fi As FindListUserControl.FieldInfo) fi.SortDirection = If(fi.FieldName = "EAN_Nummer", ListSortDirection.Ascending, CType(Nothing, ListSortDirection?)))
			End If

			'-- Lagerbestand
			If sucheIni.ArtikelLeistungLagerbestandAnzeigen Then
				' Lagerbestand has a display flag only and cannot be made the sort field.
				artikelLeistungFieldInfos.LagerbestandAnzeigen = True
			End If

			' Use the view model in the user control:
			lartikLeistVM.ArtikLeistVM.FindListVM.FieldInfos = lartikLeistVM.ArtikLeistVM.ArtikelLeistungFieldInfos.FieldInfos
		End If
	End Sub
End Class
End Namespace
