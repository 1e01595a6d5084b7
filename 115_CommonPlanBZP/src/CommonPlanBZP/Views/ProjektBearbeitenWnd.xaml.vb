' Lets the user edit a project or repair order in a modal dialog and writes the result back
' through PlanBZPData. ShowDlg creates the window, fills its controls from the given project and
' lookup dictionaries, shows it modally, and saves only if HasChanges was set when the window
' closed. The OK handler validates the input and, when the number or repair flag changed, checks
' the database for a clash. ContentRendered records the original number and repair flag, which
' that check and the final update depend on. The lost-focus and key-down handlers normalize and
' restrict what is typed into the text boxes.
Imports CommonPlanBZP.DataObjects
Imports CommonPlanBZP.Classes
Imports Common.VB.Extensions
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Namespace CommonPlanBZP.Views

  Public Class ProjektBearbeitenWnd

#Region "Declaration"
    ''' <summary>
    ''' True only after OK passes every check; ShowDlg reads it after ShowDialog returns to decide
    ''' whether to save.
    ''' </summary>
    Private _HasChanges As Boolean
    ''' <summary>
    ''' Untrimmed project number as it stood when the content was first rendered; it is the key that
    ''' UpdateProjekt uses to find the record.
    ''' </summary>
    Private _PrjNrOld As String
    Private _ReparaturOld As Boolean
#End Region

#Region "Properties"
    Public Property HasChanges() As Boolean
      Get
        Return _HasChanges
      End Get
      Set(ByVal value As Boolean)
        _HasChanges = value
      End Set
    End Property
    ''' <summary>
    ''' Appending an empty string turns a Nothing Text into "" before Trim, so this never throws.
    ''' </summary>
    Public ReadOnly Property PrjNrNew() As String
      Get
        Return (txtPrjNr.Text & "").Trim
      End Get
    End Property
    Public ReadOnly Property PrjNrOld() As String
      Get
        Return _PrjNrOld
      End Get
    End Property
    Public ReadOnly Property ReparaturNew() As Boolean
      Get
        Return (chkReparatur.IsChecked = True)
      End Get
    End Property
    Public ReadOnly Property ReparaturOld() As Boolean
      Get
        Return _ReparaturOld
      End Get
    End Property
#End Region

#Region "Methods"
    Private Sub Evt_btnCancelOK_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles radbtnOK.Click, radbtnAbbrechen.Click
      Try
        ' Both buttons share this handler; the sender tells OK from cancel, and cancel just clears
        ' HasChanges and closes.
        If sender Is radbtnOK Then
          'ok
          If String.IsNullOrWhiteSpace(txtPrjNr.Text) Then
            MessageBox.Show("Bitte geben Sie eine Projektnummer ein.", "prüfe neues Projekt...", MessageBoxButton.OK, MessageBoxImage.Information)
            txtPrjNr.Focus()
            Exit Sub
          End If

          ' A missing customer number only warns: Yes returns focus to the field without closing,
          ' while No carries on with the save.
          If String.IsNullOrEmpty(txtKundenNr.Text) Then
            If MessageBox.Show("Falls Sie mit der CodexPhotoApp arbeiten sollten Sie die Kundennummer eingeben damit die Zuordnung der Bilder ermöglicht wird." & vbNewLine & "Wollen Sie die Kundennummer eingeben?", "prüfe neues Projekt...", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
              txtKundenNr.Focus()
              Exit Sub
            End If
          End If

          Dim boolReparatur As Boolean = (chkReparatur.IsChecked = True)
          Dim strPrjNr As String = txtPrjNr.Text.Trim
          ' The lookup runs only when the number or repair flag differs from the values captured
          ' at render time, so an unchanged project is never reported as a duplicate of itself.
          If strPrjNr <> PrjNrOld Or boolReparatur <> ReparaturOld Then
            'DB muss geprüft werden...
            Dim strMsg As String = ""
            ' Any non-empty message left after the query is treated as a failure and aborts OK,
            ' leaving the dialog open.
            Dim listPrj As List(Of DataObjectProjektPlanBZP) = PlanBZPData.GetDataProjektPlanBZP(strMsg, Nothing, strPrjNr, boolReparatur)
            If Not String.IsNullOrEmpty(strMsg) Then
              MessageBox.Show(strMsg, "Prüfe Projekt...", MessageBoxButton.OK, MessageBoxImage.Warning)
              Exit Sub
            End If
            Dim objPrjCheck As DataObjectProjektPlanBZP = Nothing
            If Not IsNothing(listPrj) Then
              If listPrj.Count > 0 Then objPrjCheck = listPrj(0)
            End If

            ' A hit on the first returned row means the new number and flag pair is already taken;
            ' the number is selected so it can be retyped.
            If Not IsNothing(objPrjCheck) Then
              MessageBox.Show("Projekt: " & objPrjCheck.PrjNr & (If(Not String.IsNullOrEmpty(objPrjCheck.Suchbegriff), " (" & objPrjCheck.Suchbegriff & ")", "")) & " existiert bereits.", "Prüfe Projekt...", MessageBoxButton.OK, MessageBoxImage.Information)
              txtPrjNr.SelectAll()
              txtPrjNr.Focus()
              Exit Sub
            End If
          End If

          ' Setting the flag and falling through to Close makes ShowDialog in ShowDlg return with
          ' a save request.
          _HasChanges = True

        Else
          'abbrechen
          _HasChanges = False
        End If

        Me.Close()

      Catch ex As Exception
        ' Exceptions are shown to the user and the window stays open, because Close is skipped.
        Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      End Try
    End Sub

    ''' <summary>
    ''' Trims the text of whichever TextBox lost focus and strips special characters from it. For
    ''' the customer number, a value that parses as an integer is first padded to seven digits, e.g.
    ''' " 42" becomes "0000042".
    ''' </summary>
    Private Sub Evt_CheckSonderzeichen_LostFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
      Try
        If TypeOf e.OriginalSource Is TextBox Then
          Dim objTxb As TextBox = CType(e.OriginalSource, TextBox)
          Dim strInput As String = objTxb.Text
          'hier wird geprüft...
          If objTxb Is txtKundenNr Then
            If Not String.IsNullOrEmpty(strInput) Then
              strInput = strInput.Trim
              Dim intKundenNr As Integer = 0
              If Integer.TryParse(strInput, intKundenNr) Then
                strInput = intKundenNr.ToString("0000000")
              End If
            End If
          End If
          objTxb.Text = PlanBZPData.RemoveSonderzeichen(strInput)
        End If
      Catch ex As Exception
        Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      End Try
    End Sub

    Private Sub Evt_ProjektBearbeitenWnd_ContentRendered(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ContentRendered
      Try
        ' ShowDlg fills the controls before calling ShowDialog, so at this point they still hold
        ' the stored values, which become the baseline for change detection.
        _PrjNrOld = txtPrjNr.Text
        _ReparaturOld = (chkReparatur.IsChecked = True)
        txtPrjNr.Focus()
      Catch ex As Exception
        Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      End Try
    End Sub

    ''' <summary>
    ''' Only the top-row digit keys and Tab pass; every other key is marked handled, so it never
    ''' reaches the box.
    ''' </summary>
    Private Sub Evt_txtKundenNr_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs)
      If TypeOf sender Is System.Windows.Controls.TextBox Then
        Select Case e.Key
          Case Key.D0, Key.D1, Key.D2, Key.D3, Key.D4, Key.D5, Key.D6, Key.D7, Key.D8, Key.D9, Key.Tab
            e.Handled = False
          Case Else
            e.Handled = True
        End Select
      End If
    End Sub

    ''' <summary>
    ''' Builds and shows the dialog, then persists the edits. pintInAktivWochen sets how far ahead
    ''' the inactivity date goes on activation. The end-date row and the project type row appear
    ''' only when their optional arguments are supplied.
    ''' </summary>
    Public Shared Function ShowDlg(ByVal pProjekt As DataObjectProjektPlanBZP, ByVal pdicBauleiter As Dictionary(Of String, String), _
                                   ByVal pintInAktivWochen As Integer, _
                                   Optional ByVal pbolPrjEndeAnzeigen As Boolean = False, Optional ByVal pdatPrjEndeKalk As Date? = Nothing, _
                                   Optional ByVal pdicProjektArt As Dictionary(Of Integer, String) = Nothing, Optional ByVal pintListPIndex As List(Of Integer) = Nothing) As ProjektBearbeitenWnd
      Dim objPlanBZP As ProjektBearbeitenWnd = New ProjektBearbeitenWnd
      With objPlanBZP
        If pProjekt.Reparatur = True Then
          .Title = "Auftrag bearbeiten..."
          .txbPrjAuftragNr.Text = "Auftragsnummer"
        Else
          .Title = "Projekt bearbeiten..."
          .txbPrjAuftragNr.Text = "Projektnummer"
        End If

        With .radcboBauleiter
          .Items.Clear()
          ' The first entry, with an empty tag, is the fallback selection when no Bauleiter tag
          ' matches the project.
          .Items.Add(New Telerik.Windows.Controls.RadComboBoxItem() With {.Content = "keine Zuordnung...", .Tag = String.Empty})
          For Each kvpItem As KeyValuePair(Of String, String) In pdicBauleiter
            .Items.Add(New Telerik.Windows.Controls.RadComboBoxItem() With {.Content = kvpItem.Value, .Tag = kvpItem.Key})
          Next
          .SelectedIndex = 0
        End With

        Dim strKundenNr As String = pProjekt.KundenNr
        Dim strKundenMarke As String = "K"
        If Not String.IsNullOrEmpty(strKundenNr) Then
          Select Case True
            Case strKundenNr.StartsWith("K")
              strKundenNr = strKundenNr.Substring(1)
            Case strKundenNr.StartsWith("I")
              strKundenMarke = "I"
              strKundenNr = strKundenNr.Substring(1)
            Case strKundenNr.StartsWith("M")
              strKundenMarke = "M"
              strKundenNr = strKundenNr.Substring(1)
          End Select
        End If

        .txtPrjNr.Text = pProjekt.PrjNr
        .chkReparatur.IsChecked = pProjekt.Reparatur
        .txtKunde.Text = pProjekt.Kunde
        .txtKundenNr.Text = strKundenNr
        .txtSuchbegriff.Text = pProjekt.Suchbegriff
        .txtTelefon.Text = pProjekt.Telefon
        .txtPrjBezeichnung.Text = pProjekt.PrjBezeichnung

        For Each itemTelerik In .radcboBauleiter.Items
          Dim objRadCboItem As Telerik.Windows.Controls.RadComboBoxItem = CType(itemTelerik, Telerik.Windows.Controls.RadComboBoxItem)
          If CType(objRadCboItem.Tag, String) = pProjekt.BauleiterPersNr Then
            .radcboBauleiter.SelectedItem = objRadCboItem
            Exit For
          End If
        Next

        If Not String.IsNullOrEmpty(pProjekt.LKZ) Then .radcboLKZ.Text = pProjekt.LKZ Else .radcboLKZ.SelectedItem = Nothing
        If Not String.IsNullOrEmpty(pProjekt.PLZ) Then .txtPLZ.Text = pProjekt.PLZ Else .txtPLZ.Text = ""

        ' Collapsing the grid row to height zero hides the end-date controls unless the caller
        ' asked for them.
        .rowPrjEnde.Height = If(pbolPrjEndeAnzeigen = True, .rowPrjEnde.Height, New GridLength(0))
        If pdatPrjEndeKalk Is Nothing Then
          .raddtpEndeKalk.SelectedDate = Nothing
          .raddtpEndeKalk.DateTimeWatermarkContent = "nicht definiert"
        Else
          .raddtpEndeKalk.SelectedDate = pdatPrjEndeKalk
        End If
        If pProjekt.PrjEndeFix Is Nothing Then
          .raddtpEndeFix.SelectedDate = Nothing
          .raddtpEndeFix.DateTimeWatermarkContent = "nicht definiert"
        Else
          .raddtpEndeFix.SelectedDate = pProjekt.PrjEndeFix
        End If

        .chkProjektAktiviert.IsChecked = pProjekt.Aktiviert
        .rowInAktivGültigAb.Height = If(pProjekt.InAktivGültigAb Is Nothing, New GridLength(0), .rowInAktivGültigAb.Height)
        .txbInAktivGültigAb.Text = If(pProjekt.InAktivGültigAb Is Nothing, "", pProjekt.InAktivGültigAb.Value.ToString("dd.MM.yyyy"))
        ' The activation state from before editing is kept so that, after the dialog closes,
        ' switches in either direction can be detected.
        Dim boolOldAktiv As Boolean = pProjekt.Aktiviert

        '############Projektart######################################
        .rowPrjArt.Height = If((Not IsNothing(pdicProjektArt) And Not IsNothing(pintListPIndex)), .rowPrjArt.Height, New GridLength(0))
        ' Project types are editable only when both the dictionary and the list of assigned
        ' indexes are given.
        If (Not IsNothing(pdicProjektArt) And Not IsNothing(pintListPIndex)) Then
          'nur wenn PrjArt und pintListPIndex gefüllt
          'kann geändert werden
          'prüfe Zuordnungen
          Dim intPIndex As Integer = 0
          Select Case pintListPIndex.Count
            Case 0
              intPIndex = 0
            Case 1
              intPIndex = pintListPIndex(0)
            ' With several different types assigned, Yes replaces the local list with an empty
            ' one, so the selection is saved for the project as a whole. No keeps the list,
            ' disables the combo box and later yields -1. The caller's own list is unchanged
            ' either way, since only the ByVal reference is reassigned.
            Case Is > 1
              If MessageBox.Show("Achtung: dem Projekt wurden unterschiedliche Projektarten zugeordnet (nach Bauphasen)." & vbNewLine & _
                              "Wählen Sie:" & vbNewLine & _
                              "[JA] zum zurücksetzen der Projektarten, oder..." & vbNewLine & _
                              "[NEIN] wenn Sie keine Änderung der Projektart vornehmen wollen.", "prüfe neues Projekt...", MessageBoxButton.YesNo, MessageBoxImage.Question, MessageBoxResult.No) = MessageBoxResult.Yes Then
                pintListPIndex = New List(Of Integer)
                intPIndex = 0
              End If
          End Select

          With .radcboProjektArt
            .Items.Clear()
            .Items.Add(New Telerik.Windows.Controls.RadComboBoxItem() With {.Content = "keine Zuordnung...", .Tag = 0})
            For Each kvpItem As KeyValuePair(Of Integer, String) In pdicProjektArt
              .Items.Add(New Telerik.Windows.Controls.RadComboBoxItem() With {.Content = kvpItem.Value, .Tag = kvpItem.Key})
            Next
            .SelectedIndex = 0
          End With
          ' When a single index is assigned, the loop below selects the matching tag; if no tag
          ' matches, the "keine Zuordnung" item stays selected.
          objPlanBZP.radcboProjektArt.IsEnabled = True
          If intPIndex > 0 Then
            '-comboboxitem su... dieser ist zu handeln
            For Each itemTelerik In .radcboProjektArt.Items
              Dim objRadCboItem As Telerik.Windows.Controls.RadComboBoxItem = CType(itemTelerik, Telerik.Windows.Controls.RadComboBoxItem)
              If CType(objRadCboItem.Tag, Integer) = intPIndex Then
                .radcboProjektArt.SelectedItem = objRadCboItem
                Exit For
              End If
            Next
          Else
            'Default
            '-willkürlicher comboboxitem, mehrere Projektarten... 
            If pintListPIndex.Count > 1 Then
              'bereits unterschiedliche Projektarten zu gewiesen
              'hier Deaktivieren
              objPlanBZP.radcboProjektArt.IsEnabled = False
            End If
            .radcboProjektArt.SelectedIndex = 0
          End If
        End If
        '############Projektart######################################

        .HasChanges = False
        ' Blocks until the window closes; everything below sees the user's final input.
        .ShowDialog()

        If .HasChanges Then
          'projekt updaten
          Dim strNewBauleiter As String = ""
          If Not IsNothing(.radcboBauleiter.SelectedItem) Then strNewBauleiter = CType(CType(.radcboBauleiter.SelectedItem, Telerik.Windows.Controls.RadComboBoxItem).Tag, String)

          '############Projektart######################################
          Dim intPrjArtIndex As Integer = -1
          ' -1 is passed when project types were not offered or several are kept. Otherwise 0
          ' means no assignment, and any other value is the selected tag.
          If (Not IsNothing(pdicProjektArt) And Not IsNothing(pintListPIndex)) Then
            intPrjArtIndex = 0
            If Not IsNothing(.radcboProjektArt.SelectedItem) Then intPrjArtIndex = CType(CType(.radcboProjektArt.SelectedItem, Telerik.Windows.Controls.RadComboBoxItem).Tag, Integer)
            If pintListPIndex.Count > 1 Then
              'es sind alle anderen zugeordnet
              intPrjArtIndex = -1
            End If
          End If
          '############Projektart######################################

          If String.IsNullOrEmpty(.txtKundenNr.Text.Trim) Then
            ' Clearing the number also drops the prefix, so an empty customer number is stored
            ' rather than a lone letter.
            strKundenMarke = String.Empty
          End If
          Dim boolAktivated As Boolean = (.chkProjektAktiviert.IsChecked = True)

          ' The record is found by the original number and flag and receives the new values. The
          ' later updates use the new number, so they must run after this call.
          PlanBZPData.UpdateProjekt(.PrjNrOld, .ReparaturOld, .txtPrjNr.Text.Trim, .txtPrjBezeichnung.Text.Trim, boolAktivated, .txtKunde.Text.Trim, strKundenMarke & .txtKundenNr.Text.Trim, .txtSuchbegriff.Text.Trim, .txtTelefon.Text.Trim, strNewBauleiter, (.chkReparatur.IsChecked = True), .radcboLKZ.Text, .txtPLZ.Text, intPrjArtIndex)

          If pbolPrjEndeAnzeigen Then
            PlanBZPData.UpdateProjektPrjEndeFix(.txtPrjNr.Text.Trim, (.chkReparatur.IsChecked = True), .raddtpEndeFix.SelectedDate)
          End If

          If boolOldAktiv = False And boolAktivated = True Then
            Dim datIngültige As Date? = Nothing
            ' The date is today plus seven days per week, e.g. 3 weeks gives today plus 21 days. A
            ' value of zero or less leaves the date as Nothing.
            If pintInAktivWochen > 0 Then datIngültige = Date.Today.AddDays(7 * pintInAktivWochen)
            PlanBZPData.UpdateProjektInAktivGültigAb(.txtPrjNr.Text.Trim, (.chkReparatur.IsChecked = True), datIngültige)
          End If
          ' Deactivating stamps today as the date from which the project counts as inactive.
          If boolOldAktiv = True And boolAktivated = False Then
            PlanBZPData.UpdateProjektInAktivGültigAb(.txtPrjNr.Text.Trim, (.chkReparatur.IsChecked = True), Date.Today)
          End If
        End If

      End With
      ' The window is returned so the caller can read HasChanges and the old and new number and
      ' repair values.
      Return objPlanBZP
    End Function

#End Region

  End Class

End Namespace
