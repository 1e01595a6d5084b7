Imports System.Windows

Class MainWindow

	Private _DataService As Classes.DataService

	Public Sub New()

		' Dieser Aufruf ist für den Designer erforderlich.
		InitializeComponent()

		' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

	End Sub

	Private ReadOnly Property VM() As ViewModels.MainWindowViewModel
		Get
			' Only valid after MainWindow_Loaded has set the DataContext; before that VM is
			' Nothing.
			Return DataContext
		End Get
	End Property

	Private Sub Evt_btnUebernehmen_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles btnUebernehmen.Click
		'=============================================================================================
		' Preise der ausgewählten Artikel in Velvelor ändern
		'
		'=============================================================================================
		Try

			Dim LieferantenListe As New List(Of Common.VB.Data.Entities.BestellLieferant)
			Dim listArtikel = VM.SelectedArtikel.ToList()

			For Each artikel As ViewModels.BestellPosLieferViewModel In listArtikel
				artikel.BestellLieferantenModel.PreisProEinheit = artikel.LANNOVELPreis
				LieferantenListe.Add(artikel.BestellLieferantenModel)
			Next

			Dim errMsg As String = ""
			_DataService.SetPreisInBestellLieferanten(LieferantenListe, errMsg)

			If Not String.IsNullOrEmpty(errMsg) Then
				MessageBox.Show("Fehler beim Speichern der Artikelpreise in Velvelor" & vbCrLf & vbCrLf & "Details:" & vbCrLf & errMsg, "Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
				Return
			End If

			Me.Close()

		Catch ex As Exception
			Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
			Common.VB.Classes.Logging.Logger.WriteEntry(Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False), TraceEventType.Error, "")
		End Try
	End Sub

	Private Sub btnAbbrechen_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles btnAbbrechen.Click
		Me.Close()
	End Sub

	Private Sub MainWindow_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Me.Loaded
		Try

			' This must come first, because VM reads DataContext and every later step writes into
			' it.
			Me.DataContext = New ViewModels.MainWindowViewModel
			_DataService = New Classes.DataService(Classes.AppSettings.Instance.DataAccess)
			Dim WellaLia As New WellaLia.WellaLia
			'Hole alle Artikel eines Bestellauftrages, die bestellt werden
			Dim ErrorMsg = ""
			Dim blist = _DataService.GetBestellPositionen(ErrorMsg)

			'Fehler beim selektieren der BestellPositionen aufgetreten:
			If Not String.IsNullOrEmpty(ErrorMsg) Then
				Dim Meldung = $"Fehler beim Laden der Bestell-Positionen für BestellNr: {Classes.AppSettings.Instance.BestellNr}"
				Dim Fehlermeldung = $"{Meldung}{vbCrLf}{vbCrLf}{ErrorMsg}"
				Common.VB.Dialogs.CdMsgBox.ShowMsg(Meldung, "Fehlermeldung", Fehlermeldung, "Details:", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
				' On any load error the window stays open with an empty grid.
				Return
			End If
			' ErrorMsg is reused, so it is cleared to keep the earlier result from being read as a
			' supplier error.
			ErrorMsg = ""
			Dim LieferantListe = _DataService.GetBestellLieferanten(blist, ErrorMsg)
			'Fehler beim selektieren der Lieferanten aufgetreten:
			If Not String.IsNullOrEmpty(ErrorMsg) Then
				Dim Meldung = $"Fehler beim Laden der Bestell-Lieferanten für BestellNr: {Classes.AppSettings.Instance.BestellNr}"
				Dim Fehlermeldung = $"{Meldung}{vbCrLf}{vbCrLf}{ErrorMsg}"
				Common.VB.Dialogs.CdMsgBox.ShowMsg(Meldung, "Fehlermeldung", Fehlermeldung, "Details:", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
				Return
			End If
			'Liste der Artikel befülle
			Dim ArtikelMengen = New List(Of WellaLia.Classes.ArtikelMenge)
			For Each posTmp In blist
				'Zur Bestellposition den Lieferanten holen
				Dim lieferantNr = ""
				Dim lieferAntTmp = LieferantListe.FirstOrDefault(Function(lf As Common.VB.Data.Entities.BestellLieferant) lf.BestellPosNr = posTmp.RecordNr)
				If Not IsNothing(lieferAntTmp) Then
					lieferantNr = lieferAntTmp.LieferNr
				End If
				ArtikelMengen.Add(New WellaLia.Classes.ArtikelMenge With {
					.Artikelnummer = If(String.IsNullOrEmpty(lieferantNr), posTmp.Nr, lieferantNr),
					.Auftragsmenge = posTmp.Menge,
					.Mengeneinheit = posTmp.Einheit
				})
			Next
			Dim resCount As Long = 0
			' Only purely numeric article numbers are sent to LANNOVEL. Items with letters are dropped
			' from the request, so they never get a price and show 0. resCount is only the
			' required out target, and its value is discarded.
			Dim res = (From am As WellaLia.Classes.ArtikelMenge In ArtikelMengen
					   Where Long.TryParse(am.Artikelnummer, resCount)).ToList
			If res.Count <> ArtikelMengen.Count Then
				Common.VB.Classes.Logging.Logger.WriteEntry("Es gibt Artikelnummern mit Buchstaben. Preise können in LANNOVEL für diese nicht abgerufen werden.", TraceEventType.Warning, "")
			End If
			Dim ErrMsg As String = String.Empty
			Dim ArtikelPreise = WellaLia.GetArtikelPreis(Classes.AppSettings.Instance.LANNOVELKundenNr,
			 Classes.AppSettings.Instance.LANNOVELBenutzerkennung, Classes.AppSettings.Instance.LANNOVELPasswort, res, ErrMsg)

			'Fehler beim abrufen der LANNOVEL Preise.
			If Not String.IsNullOrEmpty(ErrMsg) Then
				Dim Meldung = "Fehler beim Abrufen der Artikelpreise aus LANNOVEL"
				Dim Fehlermeldung = $"{Meldung}{vbCrLf}{vbCrLf}{ErrMsg}"
				Common.VB.Dialogs.CdMsgBox.ShowMsg("Fehler beim Abrufen der Artikelpreise aus LANNOVEL", "Fehlermeldung", Fehlermeldung, "Details:", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
				Return
			End If

			'Models zusammen bauen
			For Each posTmp In blist
				' Only positions with a matching supplier record are shown. A position with
				' several matching records produces one row per record, but only the first
				' record's number was sent to LANNOVEL.
				For Each lf In LieferantListe
					If posTmp.RecordNr = lf.BestellPosNr Then
						'Es gibt eine Zuordnung zwischen BestellPos und Lieferanten
						' NUr in diesem Fall wird eine Position angezeigt
						Dim ArtPreis As Double = 0
						If Not String.IsNullOrEmpty(lf.LieferNr) Then
							' This key matches the one sent to LANNOVEL at Artikelnummer. If LANNOVEL
							' returned no entry, ArtPreis stays 0.
							Dim resTmp = ArtikelPreise.FirstOrDefault(Function(p As WellaLia.Classes.ArtikelPreis) p.ArtikelNr = lf.LieferNr)
							If Not IsNothing(resTmp) Then
								ArtPreis = resTmp.NettoEK
							End If
						Else
							Dim resTmp = ArtikelPreise.FirstOrDefault(Function(p As WellaLia.Classes.ArtikelPreis) p.ArtikelNr = posTmp.Nr)
							If Not IsNothing(resTmp) Then
								ArtPreis = resTmp.NettoEK
							End If
						End If

						VM.BestellPositionenLieferanten.Add(New ViewModels.BestellPosLieferViewModel(posTmp, lf, ArtPreis))
					End If
				Next
			Next
			' The header shows the name of the first supplier record only.
			VM.InfoZeile = $"BestellNr.: {Classes.AppSettings.Instance.BestellNr} Lieferant: {Classes.AppSettings.Instance.LieferantNr} {LieferantListe.FirstOrDefault()?.LieferantName?.ToString}"


		Catch ex As Exception
			Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
			Common.VB.Classes.Logging.Logger.WriteEntry(Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False), TraceEventType.Error, "")
		End Try

	End Sub

End Class
