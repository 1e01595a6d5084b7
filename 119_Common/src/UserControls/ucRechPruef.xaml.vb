' Shows supplier invoice bookings in a Telerik grid for checking. It lets the user check each
' invoice's document out of, back into, or reset in the document management, open the document,
' and save row edits immediately. The control's DataContext must be a LieferantenBuchungen, whose
' QCV view is refreshed after every change. Button handlers take the row's
' LieferantenBuchungViewModel from the button's DataContext and call AppSettings.DokuMan. Loaded
' subscribes to the view model's property-change event, whose handler picks the properties to
' save, stamps editor and time, and writes them through DataSource.
Imports Common.VB.Dialogs.CdMsgBox
Imports System.Windows.Controls.Primitives
Imports System.ComponentModel
Imports System.Windows.Controls
Imports Common.VB.Classes
Imports Common.VB.Data
Imports Common.VB.Data.Entities
Imports Common.VB.Interfaces
Imports Classes
Imports Common.VB.View.TelerikView.Classes
Imports System.Windows
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Data
Imports Telerik.Windows.Controls.GridView
Imports Common.VB.Classes.ViewStateManager
Imports System.IO
Imports System.Windows.Input

Namespace UserControls
Public Class ucRechPruef
  Implements IViewStateManagerClient

#Region " Deklarationen "

  ''' <summary>
  ''' Backing field for VSM, created on first access in the getter below.
  ''' </summary>
  Private _VSM As ViewStateManager
  Public ReadOnly Property StorageKey As String
    Get
      ' Uses the runtime type name, so this control stores its grid layout under
      ' "InfoCenter_ucRechPruef".
      Return "InfoCenter_" & Me.GetType.Name
    End Get
  End Property

  Private ReadOnly Property VM As LieferantenBuchungen
    Get
      ' CType throws if DataContext is set to another type, so every use of VM needs the right
      ' DataContext.
      Return CType(DataContext, LieferantenBuchungen)
    End Get
  End Property
  Public ReadOnly Property VSM As ViewStateManager _
  Implements IViewStateManagerClient.VSM
    Get
      ' Created lazily with a single RadGridViewViewState for the grid, keyed by StorageKey and
      ' the computer/user settings; the grid field must already exist, which holds after
      ' InitializeComponent has run.
      If IsNothing(_VSM) Then
        _VSM = New ViewStateManager
        _VSM.ViewStates.Add(New RadGridViewViewState(StorageKey, radgrdRechPruef.Name, AppSettings.ComputerUserSettings))
      End If
      Return _VSM
    End Get
  End Property

#End Region

#Region " Eventhandler "

  ''' <summary>
  ''' Checks the row's document back into the document management, then reloads its checkout state
  ''' so the grid reflects it.
  ''' </summary>
  Private Sub Evt_btnCheckin_Click(sender As Object, e As RoutedEventArgs)
    Try
      ' Das zur Rechnung gehörende Dokument einchecken

      Dim VM As ViewModels.LieferantenBuchungViewModel = CType(CType(sender, System.Windows.Controls.Button).DataContext, ViewModels.LieferantenBuchungViewModel)
      Dim RechnungVM As LieferantenBuchung = VM.Model

      ' überprüfen, ob zur Rechnung ein Dokument hinterlegt wurde
      If String.IsNullOrEmpty(RechnungVM.ArchivDMSGUID) Then
        ' Hinweis anzeigen und Sub verlassen
        MessageBox.Show("Zur Rechnung " & RechnungVM.RechnungsNr & " wurde kein Dokument hinterlegt", "Dokument öffnen", MessageBoxButton.OK, MessageBoxImage.Information)
        Exit Sub
      End If

      ' Variables for DMS
      Dim LetzterFehler As String = ""

      ' Dokument in Dokumentenmanagement einchecken
      Dim CheckinSuccess As Boolean = AppSettings.DokuMan.DokumentEinchecken(RechnungVM.ArchivDMSGUID, LetzterFehler)
      ' DokuMan reports errors in two ways: LastError is thrown and shown through ShowErr, while
      ' LetzterFehler only explains a false result. LastError is checked first, so it wins when
      ' both are set.
      If Not String.IsNullOrEmpty(AppSettings.DokuMan.LastError) Then Throw New Exception(AppSettings.DokuMan.LastError)

      If CheckinSuccess Then
        MessageBox.Show("Dokument eingecheckt.", "IxtaRex - Hinweis", MessageBoxButton.OK, MessageBoxImage.Information)

        ' DokumentCheckout im DokumentenManagement lesen
        VM.DokumentCheckout = AppSettings.DokuMan.GetDokumentCheckout(RechnungVM.ArchivDMSGUID)
        ' The refresh runs before the LastError check, so the grid is redrawn even if reading the
        ' checkout state failed.
        Me.VM.QCV.Refresh()
        ' The BearbeitetWann assignment that follows sets a property name that the change handler
        ' below saves directly.
        If Not String.IsNullOrEmpty(AppSettings.DokuMan.LastError) Then Throw New Exception(AppSettings.DokuMan.LastError)

        ' Änderungszeitpunt (BearbeitetWann) der Rechnung aktualisieren
        VM.Model.BearbeitetWann = Date.Now
      Else
        ' A failed check-in with an empty LetzterFehler gives no message at all.
        If Not String.IsNullOrEmpty(LetzterFehler) Then
          MessageBox.Show("Das Dokument konnte aus folgendem Grund nicht eingecheckt werden:" & vbCrLf & vbCrLf & LetzterFehler, "IxtaRex - Hinweis", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End If
      End If
    Catch ex As Exception
      ShowErr(ex, , MessageBoxButton.OK)
    End Try
  End Sub

  ''' <summary>
  ''' Resets the row's document to its last checked-in version, after asking the user first.
  ''' </summary>
  Private Sub Evt_btnCheckoutRevert_Click(sender As Object, e As RoutedEventArgs)
    Try
      ' Das zur Rechnung gehörende Dokument auf letzte eingecheckte Version zurücksetzen

      Dim VM As ViewModels.LieferantenBuchungViewModel = CType(CType(sender, System.Windows.Controls.Button).DataContext, ViewModels.LieferantenBuchungViewModel)
      Dim RechnungVM As LieferantenBuchung = VM.Model

      ' überprüfen, ob zur Rechnung ein Dokument hinterlegt wurde
      If String.IsNullOrEmpty(RechnungVM.ArchivDMSGUID) Then
        ' Hinweis anzeigen und Sub verlassen
        MessageBox.Show("Zur Rechnung " & RechnungVM.RechnungsNr & " wurde kein Dokument hinterlegt", "Dokument öffnen", MessageBoxButton.OK, MessageBoxImage.Information)
        Exit Sub
      End If

      ' Any answer other than OK, including closing the box, ends the handler before the document
      ' management is touched.
      Dim Antwort As MessageBoxResult = MessageBox.Show("Möchten Sie das Dokument jetzt wirklich zurücksetzen?" & vbCrLf & vbCrLf &
                                                        "ACHTUNG: Am Dokument vorgenommene Änderungen gehen hierdurch verloren!", "Dokument zurücksetzen",
                                                        MessageBoxButton.OKCancel, MessageBoxImage.Question)
      If Antwort <> MessageBoxResult.OK Then Exit Sub

      ' Variables for DMS
      Dim LetzterFehler As String = ""

      ' Dokument zurücksetzen
      Dim RevertSuccess As Boolean = AppSettings.DokuMan.DokumentZuruecksetzen(RechnungVM.ArchivDMSGUID, LetzterFehler)
      ' The same two-channel error handling as in check-in applies here.
      If Not String.IsNullOrEmpty(AppSettings.DokuMan.LastError) Then Throw New Exception(AppSettings.DokuMan.LastError)

      If RevertSuccess Then
        MessageBox.Show("Dokument zurückgesetzt.", "IxtaRex - Hinweis", MessageBoxButton.OK, MessageBoxImage.Information)

        ' DokumentCheckout im DokumentenManagement lesen
        VM.DokumentCheckout = AppSettings.DokuMan.GetDokumentCheckout(RechnungVM.ArchivDMSGUID)
        Me.VM.QCV.Refresh()
        If Not String.IsNullOrEmpty(AppSettings.DokuMan.LastError) Then Throw New Exception(AppSettings.DokuMan.LastError)
      Else
        If Not String.IsNullOrEmpty(LetzterFehler) Then
          MessageBox.Show("Das Dokument konnte aus folgendem Grund nicht zurückgesetzt werden:" & vbCrLf & vbCrLf & LetzterFehler, "IxtaRex - Hinweis", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End If
      End If
    Catch ex As Exception
      ShowErr(ex, , MessageBoxButton.OK)
    End Try
  End Sub
  ''' <summary>
  ''' Checks the document out into the working directory, opens the local file, and assigns the
  ''' invoice to the current user.
  ''' </summary>
  Private Sub Evt_btnCheckout_Click(sender As Object, e As RoutedEventArgs)
    Try
      ' Das zur Rechnung gehörende Dokument zur Bearbeitung auschecken

      Dim VM As ViewModels.LieferantenBuchungViewModel = CType(CType(sender, System.Windows.Controls.Button).DataContext, ViewModels.LieferantenBuchungViewModel)
      Dim RechnungVM As LieferantenBuchung = VM.Model

      ' überprüfen, ob zur Rechnung ein Dokument hinterlegt wurde
      If String.IsNullOrEmpty(RechnungVM.ArchivDMSGUID) Then
        ' Hinweis anzeigen und Sub verlassen
        MessageBox.Show("Zur Rechnung " & RechnungVM.RechnungsNr & " wurde kein Dokument hinterlegt", "Dokument öffnen", MessageBoxButton.OK, MessageBoxImage.Information)
        Exit Sub
      End If

      ' Dokument aus dem Dokumentenmanagement in das Arbeitsverzeichnis holen
      Dim LetzterFehler As String = ""
      ' The assembly name is passed to DokumentAuschecken together with the GUID.
      Dim CheckoutSuccess As Boolean = AppSettings.DokuMan.DokumentAuschecken(RechnungVM.ArchivDMSGUID, My.Application.Info.AssemblyName, LetzterFehler)
      If Not String.IsNullOrEmpty(AppSettings.DokuMan.LastError) Then Throw New Exception(AppSettings.DokuMan.LastError)

      If CheckoutSuccess Then
        ' DateiPfad im Arbeitsverzeichnis
        Dim Dateipfad As String = AppSettings.DokuMan.GetAusgecheckteDokumentDatei(RechnungVM.ArchivDMSGUID)
        If Not String.IsNullOrEmpty(AppSettings.DokuMan.LastError) Then Throw New Exception(AppSettings.DokuMan.LastError)

        ' Hinweis anzeigen und Dokument anzeigen
        MessageBox.Show("Das Dokument kann jetzt bearbeitet werden.", "Hinweis zur Dokumentenbearbeitung", MessageBoxButton.OK, MessageBoxImage.Information)
        ' Passing the quoted path to explorer opens the file with its associated program, and the
        ' quotes keep paths with spaces intact.
        Process.Start("explorer", ControlChars.Quote & Dateipfad & ControlChars.Quote)

        ' DokumentCheckout im DokumentenManagement lesen
        VM.DokumentCheckout = AppSettings.DokuMan.GetDokumentCheckout(RechnungVM.ArchivDMSGUID)
        Me.VM.QCV.Refresh()
        If Not String.IsNullOrEmpty(AppSettings.DokuMan.LastError) Then Throw New Exception(AppSettings.DokuMan.LastError)

        ' Assigns the invoice to the checking-out user, so the handler's rule that the assignee
        ' must match the checkout holder is satisfied.
        RechnungVM.BenutzerNummer = AppSettings.UserNr
      Else
        If Not String.IsNullOrEmpty(LetzterFehler) Then
          MessageBox.Show("Das Dokument konnte aus folgendem Grund nicht ausgecheckt werden:" & vbCrLf & vbCrLf & LetzterFehler, "IxtaRex - Hinweis", MessageBoxButton.OK, MessageBoxImage.Information)
        End If
      End If
    Catch ex As Exception
      ShowErr(ex, , MessageBoxButton.OK)
    End Try
  End Sub

  ''' <summary>
  ''' Button route to the same opening logic that the double-click uses.
  ''' </summary>
  Private Sub Evt_DokumentÖffnen(sender As Object, e As RoutedEventArgs)
    Try
       DokumentÖffnen()
    Catch ex As Exception
      ShowErr(ex, , MessageBoxButton.OK)
    End Try
  End Sub

  ''' <summary>
  ''' Starts editing as soon as a new cell becomes current, so one click is enough to edit. It is
  ''' skipped when NewCell is Nothing.
  ''' </summary>
  Private Sub Evt_radgrdLeistungen_CurrentCellChanged(sender As Object, e As GridViewCurrentCellChangedEventArgs) Handles radgrdRechPruef.CurrentCellChanged
    Try
      If IsNothing(e.NewCell) = False Then
        radgrdRechPruef.BeginEdit()
      End If
    Catch ex As Exception
      ShowErr(ex, , MessageBoxButton.OK)
    End Try
  End Sub

  ''' <summary>
  ''' Removing the handler before adding it keeps exactly one subscription when Loaded fires more
  ''' than once. The remove is harmless if nothing was subscribed.
  ''' </summary>
  Private Sub Evt_ucRechPruef_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
    Try
      RemoveHandler VM.LieferantenBuchungPropertyChanged, AddressOf Evt_VM_LieferantenBuchungPropertyChanged
      AddHandler VM.LieferantenBuchungPropertyChanged, AddressOf Evt_VM_LieferantenBuchungPropertyChanged

    Catch ex As Exception
      ShowErr(ex, , MessageBoxButton.OK)
    End Try
  End Sub

  ''' <summary>
  ''' A double-click anywhere on the control opens the document of the selected row, not necessarily
  ''' the row under the mouse.
  ''' </summary>
  Private Sub Evt_ucRechPruef_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles Me.MouseDoubleClick
    Try
      DokumentÖffnen()
    Catch ex As Exception
      ShowErr(ex, , MessageBoxButton.OK)
    End Try
  End Sub


  ''' <summary>
  ''' Turns a property change on a booking view model into an immediate partial save, adding the
  ''' editor and edit time.
  ''' </summary>
  Private Sub Evt_VM_LieferantenBuchungPropertyChanged(sender As Object, e As PropertyChangedEventArgs)
    ' A VB Static local in an instance method exists once per control instance. It drops changes
    ' raised by this handler's own assignments, such as the stamps or the reverted BenutzerNummer,
    ' so they cause no nested saves.
    Static bolIsBusy As Boolean = False

    ' Exit Sub inside the Try still runs Finally, so the flag is cleared on every path after it is
    ' set.
    If bolIsBusy Then Exit Sub
    bolIsBusy = True
    Try

      Dim VM As ViewModels.LieferantenBuchungViewModel = TryCast(sender, ViewModels.LieferantenBuchungViewModel)
      If IsNothing(VM) Then
        ' The error is shown without throwing, and the flag is still reset by Finally.
        ShowErr(New ArgumentException("sender ist nicht vom Typ LieferantenBuchungViewModel", NameOf(sender)))
        Exit Sub
      End If

      Dim Buchung As LieferantenBuchung = VM.Model
      Dim speichern As New List(Of String)

      ' Only these four property names are saved. Any other change leaves speichern empty, so
      ' nothing is written.
      Select Case e.PropertyName

        Case NameOf(LieferantenBuchung.StatusRechnung)

          ' mit einem Statuswechsel auf geprüft/abgelehnt wird dem User die Rechnung zugeordnet
          If Buchung.StatusRechnung = "geprüft" Or Buchung.StatusRechnung = "abgelehnt" Then
            Buchung.BenutzerNummer = AppSettings.UserNr
            speichern.Add(NameOf(LieferantenBuchung.BenutzerNummer))
          End If

          ' auf jeden Fall den Status direkt speichern
          speichern.Add(e.PropertyName)

        Case NameOf(LieferantenBuchung.BenutzerNummer)
          ' der Bearbeiter kann nur geändert werden, wenn das Dokument nicht aktuell vom Gegenbenutzer bearbeitet wird
          ' (der Gegenbenutzer könnte sonst sein Dokument an sich nehmen und würde nichts mehr von der Übergabe sehen)
          If VM.IstDokumentLokalAusgecheckt Or VM.IstDokumentExternAusgecheckt Then
            ' Username des Bearbeiters herausfinden
            Dim user As VelvelorPasswd = AppSettings.WDUsers.FirstOrDefault(Function(u) String.Equals(u.Name, VM.DokumentCheckout.AusgechecktDurch))
            If IsNothing(user) Then Throw New Exception("Bearbeiter " & VM.DokumentCheckout.AusgechecktDurch & " nicht gefunden.")
            ' Überprüfen, ob andere Bearbeiternummer als eingecheckt vorliegt
            If Not Buchung.BenutzerNummer = user.Nummer Then
              MessageBox.Show("Solange das Dokument zur Bearbeitung ausgecheckt ist, kann kein anderer Bearbeiter ausgewählt werden.",
                              "IxtaRex - Hinweis", MessageBoxButton.OK, MessageBoxImage.Information)
              Buchung.BenutzerNummer = user.Nummer
              Me.VM.QCV.Refresh()
              Exit Sub
            End If
          End If
          ' Benutzernummer direkt speichern
          speichern.Add(e.PropertyName)

        ' When BearbeitetWann itself changed, it is already in the list, so the stamp below does
        ' not replace it with Date.Now.
        Case NameOf(LieferantenBuchung.Bemerkung),
             NameOf(LieferantenBuchung.BearbeitetWann)
          speichern.Add(e.PropertyName)

      End Select

      ' For example, a Bemerkung edit saves Bemerkung, BearbeitetWer and BearbeitetWann.
      If speichern.Count > 0 Then

        ' Each stamp is added only when its name is not already in the list, so a property is
        ' never listed twice.
        If Not speichern.Contains(NameOf(LieferantenBuchung.BearbeitetWer)) Then
          Buchung.BearbeitetWer = AppSettings.UserNr
          speichern.Add(NameOf(LieferantenBuchung.BearbeitetWer))
        End If
        If Not speichern.Contains(NameOf(LieferantenBuchung.BearbeitetWann)) Then
          Buchung.BearbeitetWann = Date.Now
          speichern.Add(NameOf(LieferantenBuchung.BearbeitetWann))
        End If

        Dim DaSo As New DataSource
        Dim LetzterFehler As String = ""
        ' The list of property names is passed along, so the save covers just those properties of
        ' the booking.
        DaSo.LieferantenBuchungSpeichern(Buchung, LetzterFehler, speichern)
        ' After a save error, the refresh is skipped and the model keeps the values that were not
        ' saved.
        If Not String.IsNullOrEmpty(LetzterFehler) Then
          Dim MsgBig As String = "Fehler beim Speichern der Lieferantenbuchung"
          ShowMsg(MsgBig, "Fehlermeldung", MsgBig & vbCrLf & vbCrLf & LetzterFehler, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
          Exit Sub
        End If
        ' View aktualisieren
        Me.VM.QCV.Refresh()
      End If

    Catch ex As Exception
      ShowErr(ex, , MessageBoxButton.OK)
    Finally
      bolIsBusy = False
    End Try
  End Sub

#End Region

#Region " Private Funktionen "
  ''' <summary>
  ''' The German culture is set after InitializeComponent, so bindings in this control format dates
  ''' and numbers as de-DE.
  ''' </summary>
  Sub New()

    Try
      ' Dieser Aufruf ist für den Designer erforderlich.
      InitializeComponent()

      ' Init language
      Language = System.Windows.Markup.XmlLanguage.GetLanguage("de-DE")

    Catch ex As Exception
      ShowErr(ex, , MessageBoxButton.OK)
    End Try
  End Sub
  ''' <summary>
  ''' Opens the selected invoice's document. With the archive module licensed, it uses the DMS GUID
  ''' and ignores the file path; otherwise it uses a file under VelvelorDokuPath.
  ''' </summary>
  Private Sub DokumentÖffnen()
    If IsNothing(radgrdRechPruef.SelectedItem) Then
      MessageBox.Show("Bitte wählen Sie zuerst eine Rechnung aus der Liste aus.", "Dokument öffnen", MessageBoxButton.OK, MessageBoxImage.Information)
      Exit Sub
    End If
    ' CType throws if the selected item is not a LieferantenBuchungViewModel.
    Dim VM As ViewModels.LieferantenBuchungViewModel = CType(radgrdRechPruef.SelectedItem, ViewModels.LieferantenBuchungViewModel)
    Dim Rechnung As LieferantenBuchung = VM.Model

    Dim PfadRechDatei As String = ""
    Dim ArchivDMSGUID As String = ""
    ' With the module active, an empty GUID means no document, even if Rechnung.Dokument is set.
    If AppSettings.Lizenzierung.IstModulAktiviert(EnumModul.WinArchivDMS) Then
      ArchivDMSGUID = Rechnung.ArchivDMSGUID
    Else
      ' Verzeichnis&Dateinamen der Rechnung zusammenstellen
      If Not String.IsNullOrEmpty(Rechnung.Dokument) Then
        ' The two values are joined by plain concatenation, so any separator between them must
        ' come from one of them.
        PfadRechDatei = AppSettings.VelvelorDokuPath & Rechnung.Dokument
      End If
    End If

    ' Abfrage, ob eine Rechnungs-PDFs vorhanden ist
    If String.IsNullOrEmpty(ArchivDMSGUID) And String.IsNullOrEmpty(PfadRechDatei) Then
      ' This is reached when neither a GUID nor a file path could be determined.
      MessageBox.Show("Zur Rechnung " & Rechnung.RechnungsNr & " wurde kein Dokument hinterlegt.", "Dokument öffnen", MessageBoxButton.OK, MessageBoxImage.Information)
      Exit Sub
    End If

    ' The file's existence is checked only on the file-path route. The DMS route relies on
    ' DokumentEditorOeffnen to report problems.
    If String.IsNullOrEmpty(ArchivDMSGUID) And Not File.Exists(PfadRechDatei) Then
      MessageBox.Show("Das zur Rechnung " & Rechnung.RechnungsNr & " hinterlegte Dokumente wurde nicht gefunden." & vbCrLf & vbCrLf &
                      "Dateipfad:" & vbCrLf & PfadRechDatei, "Dokument öffnen", MessageBoxButton.OK, MessageBoxImage.Information)
      Exit Sub
    End If

    ' Zugriff auf Rechnungs-PDF
    If String.IsNullOrEmpty(ArchivDMSGUID) Then
      ' As with checkout, explorer opens the quoted path with the file's associated program.
      Dim acrobat = "explorer"
      Dim acroparam = ControlChars.Quote & PfadRechDatei & ControlChars.Quote
      Process.Start(acrobat, acroparam)
    Else
      AppSettings.DokuMan.DokumentEditorOeffnen(ArchivDMSGUID)
      ' Editor errors are shown with details rather than thrown, so the caller's Catch does not
      ' see them.
      If Not String.IsNullOrEmpty(AppSettings.DokuMan.LastError) Then
        Dim MsgBig As String = "Fehler beim Öffnen des PDF-Editors"
        ShowMsg(MsgBig, "Fehlermeldung", MsgBig & vbCrLf & vbCrLf & AppSettings.DokuMan.LastError, "Details:", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
      End If
    End If
  End Sub
#End Region

End Class
End Namespace
