' Opens a contact-person search dialog set up from the caller's arguments and returns the chosen
' records as one delimited string. AnsprechpartnerSuche builds field settings for the chosen
' settings database and a search view model. It then sets selection mode, grouping, highlighting,
' the search term and the current-customer filter, loads the items and hands everything to the
' base class's ShowSuchMaske. Errors end up in _LastError with an empty result. The obsolete
' helper applies a user's ini flags to the field visibility and sort order of an existing view
' model.
Imports System.IO
Imports Common.VB.Classes
Imports Common.VB.UserControls.FindListUserControl
Imports CommomLib

Namespace SuchMasken.Classes
	Public Class SuchMaskeAnsprechpartner
		Inherits SuchMaskeBase

		Public Sub New(ByVal pEinstellungen As SuchMaskenEinstellungen)
			MyBase.New(pEinstellungen)
		End Sub

		''' <summary>
		''' Returns one "RecordNr,GroupCustomer" entry per selected contact, joined with ";". For
		''' example, record 5 of group K customer 100 and record 7 of K200 give "5,K100;7,K200". An
		''' empty string comes back both on error and on an empty selection, so only _LastError
		''' tells them apart.
		''' </summary>
		Public Function AnsprechpartnerSuche(ByVal penuSettingsDB As EnumSettingsDB,
																			 ByVal pstrDatenbanken As String,
																			 ByVal pstrTitle As String,
																			 ByVal pbolMutliSelection As Boolean,
																			 ByVal pstrSuchbegriff As String,
																			 ByVal pstrInfotext As String,
																			 ByVal pintBenutzerNr As Integer,
																			 ByVal pstrAdressgruppeKuerzel As String,
																			 ByVal pstrKundenNr As String,
																			 ByVal pbolNurFürAktKunde As Boolean,
																			 ByVal pbolDirektAnzeigen As Boolean,
																			 Optional ByVal pintHwndParent As Integer = 0) As String

			' Cleared first so that an error left from an earlier call cannot trigger the early
			' return after the dialog.
			_LastError = ""

			Try

				Dim AnsprechpartnerFieldInfos = New Common.VB.Classes.UserDBSettings(Me.DA, GetDBName(penuSettingsDB), ComputerUser)
				Dim ansprechpartnerSucheVM = New ViewModels.AnsprechpartnerSucheViewModel(DA, AnsprechpartnerFieldInfos, "SuchModul_AnsprechpartnerSuchen", pstrDatenbanken)

				' Multi-selection maps to Extended, which allows several rows; otherwise only one
				' row can be chosen.
				ansprechpartnerSucheVM.FindListVM.SelectionMode = If(pbolMutliSelection, System.Windows.Controls.SelectionMode.Extended, System.Windows.Controls.SelectionMode.Single)
				ansprechpartnerSucheVM.FindListVM.DisplayGrouping = True
				ansprechpartnerSucheVM.FindListVM.DisplayHighlighting = True
				ansprechpartnerSucheVM.FindListVM.HighlightingEnabled = True
				ansprechpartnerSucheVM.FindListVM.SearchAsYouType = True
				' The customer key is the group short code followed by the number, e.g. "K" and
				' "100" give "K100", the same form used in the returned string.
				ansprechpartnerSucheVM.KundenNr = pstrAdressgruppeKuerzel & pstrKundenNr
				' The current-customer option is switched on and shown only when a customer number
				' was passed; pbolNurFürAktKunde goes unchanged into IsAktKundeLocked.
				ansprechpartnerSucheVM.ExtraSettingsVM.AktKunde = Not String.IsNullOrEmpty(pstrKundenNr)
				ansprechpartnerSucheVM.ExtraSettingsVM.DisplayAktKunde = Not String.IsNullOrEmpty(pstrKundenNr)
				ansprechpartnerSucheVM.ExtraSettingsVM.IsAktKundeLocked = pbolNurFürAktKunde

				' A given search term always wins. Otherwise pbolDirektAnzeigen chooses between
				' passing String.Empty and Nothing, and the find list view model sees these as two
				' distinct values.
				If (Not String.IsNullOrEmpty(pstrSuchbegriff)) Then
					ansprechpartnerSucheVM.FindListVM.SearchTerm = pstrSuchbegriff
				Else
					ansprechpartnerSucheVM.FindListVM.SearchTerm = If(pbolDirektAnzeigen, String.Empty, Nothing)
				End If

				ansprechpartnerSucheVM.FindListVM.Title = pstrTitle
				' Runs after the search term, title and customer settings have been assigned, and
				' before the dialog is shown.
				ansprechpartnerSucheVM.LoadItems(True)

				' ShowSuchMaske receives _LastError; a non-empty value after the call makes the
				' method return an empty string instead of reading the result.
				Dim result = ShowSuchMaske(pintHwndParent, ansprechpartnerSucheVM, pstrInfotext, Einstellungen.TelerikTheme, pintBenutzerNr, _LastError)
				If (Not String.IsNullOrEmpty(_LastError)) Then Return String.Empty

				' OfType keeps only Ansprechpartner items and drops anything else in the result,
				' including Nothing entries.
				Dim list = result.OfType(Of Ansprechpartner)().ToList()
				Dim listID = list.Select(Function(ap) $"{ap.RecordNr},{ap.AdressgruppeKuerzel}{ap.KundenNr}").ToList()
				Return String.Join(";", listID)

			Catch ex As Exception
				' The exception is turned into a message in _LastError, and control falls through
				' to the empty return below.
				_LastError = ErrorHelper.GetErrMsg(ex, True)
			End Try

			Return String.Empty
		End Function

		''' <summary>
		''' Does nothing unless the user's ini file exists. Every Suchen flag only ever turns a
		''' field's visibility on. Every Sortieren flag rewrites the sort of all fields, so that
		''' field is the only ascending one and the others become unsorted. When several Sortieren
		''' flags are set, the last one checked wins; for example, Name and Notizen together leave
		''' only Notizen sorted.
		''' </summary>
		<Obsolete()>
		Protected Sub InitFieldInfosBySucheIni(ByVal pDataContext As Common.VB.UserControls.FindListUserControl.IFindListViewModel,
																					 ByVal pintBenutzerNr As Integer)
			' Änderungen aus sucheIni übernehmen
			' Dazu werden geschaltert: Suchen ja/nein, Sortieren ja/nein
			Dim viewModel As SuchMasken.ViewModels.AnsprechpartnerSucheViewModel
			' An implicit narrowing conversion; a data context of any other type fails here.
			viewModel = pDataContext

			' afis refers to the same field-settings object as the view model, so the changes
			' below are visible through viewModel.AnsprechpartnerFieldInfos.
			Dim afis As AnsprechpartnerFieldInfos = viewModel.AnsprechpartnerFieldInfos

			Dim sucheIni As New SucheIni(pintBenutzerNr)
			If File.Exists(sucheIni.IniFilePath) Then

				' Alle Suchkriterien löschen. Wir setzen hier auf eine Initialisierung durch die sich
				' FindListUserControl wieder verlassen kann
				afis.FieldInfos.ForEach(Sub(fi)
																	' All filter flags are cleared before the ini flags
																	' are applied, so no earlier filter survives.
																	fi.IsFilterActive = False
																End Sub)

				If sucheIni.AnsprechpartnerNrSuchen Then afis.RecordNrAnzeigen = True
				If sucheIni.AnsprechpartnerNrSortieren Then afis.FieldInfos.ForEach(Sub(fi) fi.SortDirection = If(fi.FieldName = "RecordNr", ComponentModel.ListSortDirection.Ascending, CType(Nothing, ComponentModel.ListSortDirection?)))

				If sucheIni.AnsprechpartnerKundennrSuchen Then afis.KundenNrAnzeigen = True
				If sucheIni.AnsprechpartnerKundennrSortieren Then afis.FieldInfos.ForEach(Sub(fi) fi.SortDirection = If(fi.FieldName = "KundenNr", ComponentModel.ListSortDirection.Ascending, CType(Nothing, ComponentModel.ListSortDirection?)))

				If sucheIni.AnsprechpartnerNameSuchen Then afis.NameAnzeigen = True
				If sucheIni.AnsprechpartnerNameSortieren Then afis.FieldInfos.ForEach(Sub(fi) fi.SortDirection = If(fi.FieldName = "Name", ComponentModel.ListSortDirection.Ascending, CType(Nothing, ComponentModel.ListSortDirection?)))

				If sucheIni.AnsprechpartnerAnredeSuchen Then afis.AnredeAnzeigen = True
				If sucheIni.AnsprechpartnerAnredeSortieren Then afis.FieldInfos.ForEach(Sub(fi) fi.SortDirection = If(fi.FieldName = "Anrede", ComponentModel.ListSortDirection.Ascending, CType(Nothing, ComponentModel.ListSortDirection?)))

				If sucheIni.AnsprechpartnerAbteilungSuchen Then afis.AbteilungAnzeigen = True
				If sucheIni.AnsprechpartnerAbteilungSortieren Then afis.FieldInfos.ForEach(Sub(fi) fi.SortDirection = If(fi.FieldName = "Abteilung", ComponentModel.ListSortDirection.Ascending, CType(Nothing, ComponentModel.ListSortDirection?)))

				If sucheIni.AnsprechpartnerTelefonSuchen Then afis.TelefonAnzeigen = True
				If sucheIni.AnsprechpartnerTelefonSortieren Then afis.FieldInfos.ForEach(Sub(fi) fi.SortDirection = If(fi.FieldName = "Telefon", ComponentModel.ListSortDirection.Ascending, CType(Nothing, ComponentModel.ListSortDirection?)))

				If sucheIni.AnsprechpartnerTelefaxSuchen Then afis.TelefaxAnzeigen = True
				If sucheIni.AnsprechpartnerTelefaxSortieren Then afis.FieldInfos.ForEach(Sub(fi) fi.SortDirection = If(fi.FieldName = "Telefax", ComponentModel.ListSortDirection.Ascending, CType(Nothing, ComponentModel.ListSortDirection?)))

				If sucheIni.AnsprechpartnerAutotelSuchen Then afis.AutotelefonAnzeigen = True
				If sucheIni.AnsprechpartnerAutotelSortieren Then afis.FieldInfos.ForEach(Sub(fi) fi.SortDirection = If(fi.FieldName = "Autotelefon", ComponentModel.ListSortDirection.Ascending, CType(Nothing, ComponentModel.ListSortDirection?)))

				If sucheIni.AnsprechpartnerErreichbarSuchen Then afis.ErreichbarAnzeigen = True
				If sucheIni.AnsprechpartnerErreichbarSortieren Then afis.FieldInfos.ForEach(Sub(fi) fi.SortDirection = If(fi.FieldName = "Erreichbar", ComponentModel.ListSortDirection.Ascending, CType(Nothing, ComponentModel.ListSortDirection?)))

				If sucheIni.AnsprechpartnerNotizenSuchen Then afis.NotizenAnzeigen = True
				If sucheIni.AnsprechpartnerNotizenSortieren Then afis.FieldInfos.ForEach(Sub(fi) fi.SortDirection = If(fi.FieldName = "Notizen", ComponentModel.ListSortDirection.Ascending, CType(Nothing, ComponentModel.ListSortDirection?)))

				' Pushes the adjusted field list into the find list view model, which until now
				' still held its earlier assignment.
				viewModel.FindListVM.FieldInfos = viewModel.AnsprechpartnerFieldInfos.FieldInfos

			End If

		End Sub

	End Class

End Namespace
