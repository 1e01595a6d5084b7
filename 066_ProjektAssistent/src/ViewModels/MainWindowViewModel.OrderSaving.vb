' Saves a user-changed order of entries on the Leistungen, Artikel and Titel tabs before the user
' leaves the current context. Each navigation window's deactivation handler saves its own tab's
' order and reloads that list only when the save returns True. Tab and group changes are
' intercepted first. While a save runs they are blocked. If the order changed and the user
' confirms, they are cancelled, saved and re-applied; otherwise selections are taken over and the
' change proceeds. ReihenfolgeSpeichernAsync picks the save routine from TabIndex.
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
      ' Reacts only to the True-to-False transition, so activating the window saves nothing.
      If CBool(e.OldValue) AndAlso Not CBool(e.NewValue) Then
        ' Fenster wurde deaktiviert
        If Await ArtikelReihenfolgeSpeichernAsync() Then
          ' The reload runs only after a successful save; a False result leaves the list as it is.
          Await ArtikelAktualisierenAsync(WLGruppeVM.Model, True)
        End If
      End If
    Catch ex As Exception
      ' An Async Sub handler has no caller to receive an exception, so errors are shown here
      ' instead.
      DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
    End Try

  End Sub

  ''' <summary>
  ''' Liste mit Artikeln laden
  ''' </summary>
  ''' <param name="force">Auswahl nach dem Laden wiederherstellen</param>

#End Region 'Aufgaben

#Region "Leistungen"

  Private Async Sub LeistungenNavWindow_IsActiveChangedAsync(sender As Object, e As DependencyPropertyChangedEventArgs)

    Try
      If CBool(e.OldValue) AndAlso Not CBool(e.NewValue) Then
        ' Fenster wurde deaktiviert
        If Await LeistungenReihenfolgeSpeichernAsync() Then
          ' As with Artikel, the Leistungen list is reloaded only when the save reports True.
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
      If IsBusySaving Then
        DialogService.Instance.ShowMsg("Bitte warten Sie, bis der Speichervorgang abgeschlossen ist.",
                                       "Hinweis", MsgButton.OK, MsgImage.Information)
        ' Marking the event handled stops the tab switch, so no data is read for another tab while
        ' saving.
        e.Handled = True
      ElseIf ReihenfolgeGeaendert AndAlso ReihenfolgeSpeichernBestaetigen() Then
        ' The requested index is captured before the await and written back afterwards, so it
        ' survives the save while the visible tab stays unchanged.
        Dim tmp = TabIndexPreview
        e.Handled = True
        Await ReihenfolgeSpeichernAsync()
        TabIndexPreview = tmp
      Else
        ' With nothing to save, selections are taken over before TabIndex changes, and the data is
        ' then re-read for the new tab.
        SelektierteEintraegeUebernehmen()
        TabIndex = TabIndexPreview
        NeuEinlesen()
      End If
    Catch ex As Exception
      DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
    End Try

  End Sub

  Private Sub Cmd_TabIndexChanging(e As RoutedEventArgs)
    ' Routes the command through the same handler as the tab control event.
    TabControl_PreviewSelectionChangedAsync(Me, e)
  End Sub

  Private Async Sub WLGruppeVM_GruppeChangingAsync(sender As Object, e As WLGruppeChangingEventArgs)

    Try
      If IsBusySaving Then
        e.Cancel = True
        DialogService.Instance.ShowMsg("Bitte warten Sie, bis der Speichervorgang abgeschlossen ist.",
                                       "Hinweis", MsgButton.OK, MsgImage.Information)
      ElseIf ReihenfolgeGeaendert AndAlso ReihenfolgeSpeichernBestaetigen() Then
        ' Cancels the group change. After the save, navigation is repeated to the first new item,
        ' or to Nothing if the list is empty.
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
  Public Async Function ReihenfolgeSpeichernAsync() As Task(Of Boolean)

    Try
      ' Index 0 is Leistungen, 1 is Artikel and 2 is Titel; any other index saves nothing and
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
      ' False tells callers that nothing was saved, so they skip their reload.
      Return False
    End Try

  End Function


#End Region 'Option Benutzerproject.bezogen

#End Region 'Methods

End Class
End Namespace
