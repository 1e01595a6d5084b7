Imports System.Threading
Imports System.Windows
Imports Common.Classes
Imports Common.Interfaces
Imports ProjektAssistent.Classes
Imports MeldaRo
Imports MeldaRo.Entities
Imports PABaseLib
Imports ProjektAssistent.Enumerations
Imports ProjektAssistent.Interfaces
Imports ProjektAssistent.Views
Imports Telerik.Windows.Controls


Namespace ViewModels
Partial Public Class MainWindowViewModel
  Inherits PropertyChangedBase


#Region "Methods"

#Region "Aufgaben"

  Private Async Sub AufgabenNavWindow_IsActiveChangedAsync(sender As Object, e As DependencyPropertyChangedEventArgs)

    Try
      ' This runs only on the transition from active to inactive, not on activation.
      If CBool(e.OldValue) AndAlso Not CBool(e.NewValue) Then
        ' Fenster wurde deaktiviert
        If Await ArtikelReihenfolgeSpeichernAsync() Then
          Await ArtikelAktualisierenAsync(WLGruppeVM.Model, True)
        End If
      End If
    Catch ex As Exception
      ' Exceptions must be handled here because an Async Sub cannot be awaited by its caller.
      DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
    End Try

  End Sub

  ''' <summary>
  ''' Liste mit Artikeln laden
  ''' </summary>
  ''' <param name="force">Auswahl nach dem Laden wiederherstellen</param>
  Private Async Function ArtikelAktualisierenAsync(wlGruppeModel As WLGruppe, force As Boolean) As Task

    Try
      ArtikelListVM.IsBusyLoading = True
      ' The token source is shared with the Leistungen load, so starting either load cancels
      ' whichever load is still running. A cancelled load ends in the empty
      ' OperationCanceledException catch.
      If Not IsNothing(CancellationTokenSource) Then
        CancellationTokenSource.Cancel()
      End If
      CancellationTokenSource = New Threading.CancellationTokenSource()

      ' Record numbers are captured before ClearSelection, which would otherwise lose them. They
      ' are captured only when force is True.
      Dim selektierteArtikel As List(Of Integer) = Nothing
      If force Then
        selektierteArtikel = (From vm In ArtikelListVM.SelektierteArtikel
                              Select vm.Model.RecordNr).ToList
      End If
      ArtikelListVM.ClearSelection(False)

      Dim error1 As New Ref(Of String)
      Dim artikelListe As List(Of Artikel)
      artikelListe = Await ArtikelLadenAsync(wlGruppeModel.Gruppe, Konfig.ReihenfolgeBenutzerSpez,
                                             BenutzerNr, error1, CancellationTokenSource.Token)

      ArtikelListVM.ArtikelAktualisieren(artikelListe)
      ' The first item is selected by default. If selection numbers were captured, the next step
      ' replaces this default; an empty list leaves nothing selected.
      If ArtikelListVM.Artikel.Count > 0 Then
        ArtikelListVM.SetSelectedItem(ArtikelListVM.Artikel(0), True)
      End If

      If Not IsNothing(selektierteArtikel) AndAlso selektierteArtikel.Count > 0 Then
        ArtikelListVM.SelectByLINQ(Function(vm) selektierteArtikel.Contains(vm.Model.RecordNr))
      End If

      ' Load errors come back through error1 instead of as an exception. The busy flag is cleared
      ' before the message is shown.
      ArtikelListVM.IsBusyLoading = False
      Dim errorText As String = error1.Value
      If Not String.IsNullOrEmpty(errorText) Then
        Dim msg As String = "Fehler beim Laden der Artikel aus der Datenbank"
        DialogService.Instance.ShowMsg(msg, "Fehlermeldung", $"{msg}{vbNewLine}{vbNewLine}{errorText}", "Details", MsgButton.OK, MsgImage.Error)
      End If

    Catch ex As OperationCanceledException
    Catch ex As Exception
      ArtikelListVM.IsBusyLoading = False
      DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
    End Try

  End Function

#End Region 'Aufgaben

#Region "Leistungen"

  Private Async Sub LeistungenNavWindow_IsActiveChangedAsync(sender As Object, e As DependencyPropertyChangedEventArgs)

    Try
      If CBool(e.OldValue) AndAlso Not CBool(e.NewValue) Then
        ' Fenster wurde deaktiviert
        If Await LeistungenReihenfolgeSpeichernAsync() Then
          Await LeistungenAktualisierenAsync(WLGruppeVM.Model, True)
        End If
      End If
    Catch ex As Exception
      DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
    End Try

  End Sub
  ''' <summary>
  ''' Liste mit Leistungen laden
  ''' </summary>
  ''' <param name="force">Auswahl nach dem Laden wiederherstellen</param>
  Private Async Function LeistungenAktualisierenAsync(wlGruppeModel As WLGruppe, force As Boolean) As Task

    Try
      LeistungenVM.IsBusyLoading = True
      If Not IsNothing(CancellationTokenSource) Then
        CancellationTokenSource.Cancel()
      End If
      CancellationTokenSource = New Threading.CancellationTokenSource()

      Dim selektierteLeistungen As List(Of Integer) = Nothing
      If force Then
        selektierteLeistungen = (From vm In LeistungenVM.SelektierteLeistungen
                                 Select vm.Model.RecordNr).ToList
      End If
      LeistungenVM.ClearSelection(False)

      Dim error1 As New Ref(Of String)
      Dim leistungen As List(Of Leistung)
      leistungen = Await LeistungenLadenAsync(wlGruppeModel.Gruppe, Konfig.ReihenfolgeBenutzerSpez,
                                              BenutzerNr, error1, CancellationTokenSource.Token)

      LeistungenVM.LeistungenAktualisieren(leistungen)
      If LeistungenVM.Leistungen.Count > 0 Then
        LeistungenVM.SetSelectedItem(LeistungenVM.Leistungen(0), True)
      End If

      If Not IsNothing(selektierteLeistungen) AndAlso selektierteLeistungen.Count > 0 Then
        LeistungenVM.SelectByLINQ(Function(vm) selektierteLeistungen.Contains(vm.Model.RecordNr))
      End If

      ' The watermark appears only when the group has no Leistungen and no subgroups; otherwise it
      ' is empty.
      LeistungenVM.WatermarkText =
        If(leistungen.Count <= 0 And wlGruppeModel.UnterWLGruppen.Count <= 0,
                                            "Diese Leistungen sind nicht im " &
                                            "Standard-Leistungspaket enthalten." & vbNewLine &
                                            "Bitte fragen Sie bei Ihrem Softwarelieferanten nach.", "")

      LeistungenVM.IsBusyLoading = False
      Dim errorText As String = error1.Value
      If Not String.IsNullOrEmpty(errorText) Then
        Dim msg As String = "Fehler beim Laden der Leistungen aus der Datenbank"
        DialogService.Instance.ShowMsg(msg, "Fehlermeldung", $"{msg}{vbNewLine}{vbNewLine}{errorText}",
                                       "Details", MsgButton.OK, MsgImage.Error)
      End If

    Catch ex As OperationCanceledException
    Catch ex As Exception
      LeistungenVM.IsBusyLoading = False
      DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
    End Try

  End Function

#End Region 'Leistungen

#Region "Titelbearbeitung"

  Private Async Sub TitelNavWindow_IsActiveChangedAsync(sender As Object, e As DependencyPropertyChangedEventArgs)

    Try
      If CBool(e.OldValue) AndAlso Not CBool(e.NewValue) Then
        ' Fenster wurde deaktiviert --> Überprüfen, ob neuer Titel übernommen werden muss
        If Await TitelReihenfolgeSpeichernAsync() Then
          TitelAktualisieren(True)
        End If
      End If
    Catch ex As Exception
      DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
    End Try

  End Sub

#End Region 'Titelbearbeitung

#Region "Option Benutzerproject.bezogen"

  Private Async Sub TabControl_PreviewSelectionChangedAsync(sender As Object, e As RadSelectionChangedEventArgs)

    Try
      ' While a save runs, the tab switch is blocked and the user is told to wait.
      If IsBusySaving Then
        DialogService.Instance.ShowMsg("Bitte warten Sie, bis der Speichervorgang abgeschlossen ist.",
                                       "Hinweis", MsgButton.OK, MsgImage.Information)
        e.Handled = True
      ElseIf ReihenfolgeGeaendert AndAlso ReihenfolgeSpeichernBestaetigen() Then
        ' e.Handled = True keeps the current tab. TabIndexPreview is held in tmp across the
        ' awaited save and then written back to its earlier value.
        Dim tmp = TabIndexPreview
        e.Handled = True
        Await ReihenfolgeSpeichernAsync()
        TabIndexPreview = tmp
      Else
        ' Selections are taken over before TabIndex moves to the previewed tab, and the lists are
        ' then reloaded.
        SelektierteEintraegeUebernehmen()
        TabIndex = TabIndexPreview
        NeuEinlesen()
      End If
    Catch ex As Exception
      DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
    End Try

  End Sub

  Private Async Sub WLGruppeVM_GruppeChangingAsync(sender As Object, e As WLGruppeChangingEventArgs)

    Try
      If IsBusySaving Then
        e.Cancel = True
        DialogService.Instance.ShowMsg("Bitte warten Sie, bis der Speichervorgang abgeschlossen ist.",
                                       "Hinweis", MsgButton.OK, MsgImage.Information)
      ElseIf ReihenfolgeGeaendert AndAlso ReihenfolgeSpeichernBestaetigen() Then
        ' The group change is cancelled while saving. Afterwards the requested group is navigated
        ' to explicitly; ElementAtOrDefault yields Nothing when NewItems is empty.
        e.Cancel = True
        Await ReihenfolgeSpeichernAsync()
        WLGruppeVM.NavigateTo(e.NewItems.ElementAtOrDefault(0))
      Else
        SelektierteEintraegeUebernehmen()
      End If
    Catch ex As Exception
      DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
    End Try

  End Sub

  ''' <summary>
  ''' Reihenfolge des aktuellen Tabs speichern
  ''' </summary>
  Private Async Function ReihenfolgeSpeichernAsync() As Task(Of Boolean)

    Try
      ' Tab 0 is Leistungen, 1 is Artikel and 2 is Titel. Any other index saves nothing and
      ' returns False.
      Select Case TabIndex
        Case 0
          Return Await LeistungenReihenfolgeSpeichernAsync()
        Case 1
          Return Await ArtikelReihenfolgeSpeichernAsync()
        Case 2
          Return Await TitelReihenfolgeSpeichernAsync()
        Case Else
          Return False
      End Select
    Catch ex As Exception
      DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
      Return False
    End Try

  End Function

  ''' <summary>
  ''' Bestätigungsfenster anzeigen, wenn der Benutzer das Reihenfolge-Tab verlassen oder die Anwendung
  ''' beenden will, aber noch nicht gespeicherte Änderungen vorliegen
  ''' </summary>
  Private Function ReihenfolgeSpeichernBestaetigen() As Boolean
    Dim dsr = DialogService.Instance.ShowMsg("Die Reihenfolgedaten wurden geändert und nicht gespeichert." & vbNewLine &
                                             "Sollen die Änderungen jetzt gespeichert werden?", "Reihenfolgedaten",
                                             MsgButton.YesNo, MsgImage.Question)
    ' Only Yes counts as consent; any other result means do not save.
    Return dsr = MsgResult.Yes
  End Function

#End Region 'Option Benutzerproject.bezogen

#End Region 'Methods

End Class
End Namespace
