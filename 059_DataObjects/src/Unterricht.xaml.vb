' Lets a user record school lessons for active trainees, either as block-lesson days on a
' multi-select calendar or as recurring weekday half-day slots on checkboxes. When the content is
' rendered, the lesson data set is loaded once and the trainee list is built. Selecting a trainee
' refills the shared controls from that data set. An edit link unlocks the editor for the
' trainee's lesson form. The save button checks deselected block days against existing time
' bookings, stores the block dates and weekday codes, then asks for a date range and rebuilds the
' day planning inside it.
Imports System.Windows
Imports System.Windows.Input
Imports Telerik.Windows.Controls
Imports System.Data.SqlClient

Imports Common.VB.Dialogs
Imports PlanData.ProjektData
Imports Telerik.Windows.Data
Imports System.Windows.Documents
Imports CommonPlanBZP.DataObjects
Imports CommonPlanBZP.Classes


Partial Public Class Unterricht

  ''' <summary>
  ''' Set to True once InitControls has loaded the data; nothing in this file reads it.
  ''' </summary>
  Private _bolLoaded As Boolean = False
  ''' <summary>
  ''' Lesson data loaded once in InitControls. The rows of table 0, filtered by Nummer and
  ''' UnterrichtForm, supply the UnterrichtZeit strings read by GetUnterrichtform,
  ''' SetBlockUnterricht and SetUnterrichtWochentage.
  ''' </summary>
  Private _dsUnterricht As DataSet
  ''' <summary>
  ''' Trainee currently being edited. EditUnterrichtform sets it, and the save path refuses to run
  ''' while it is Nothing.
  ''' </summary>
  Private _AzubiEdit As UnterrichtAzubi
  ''' <summary>
  ''' Dates deselected on the block calendar during the current edit. EditUnterrichtform empties it,
  ''' the calendar SelectionChanged handler fills it, and the save path checks each entry for
  ''' existing time bookings.
  ''' </summary>
  Private _RemoveDateList As List(Of Date)

  ''' <summary>
  ''' AzubiEdit
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Property AzubiEdit() As UnterrichtAzubi
    Get
      Return _AzubiEdit
    End Get
    Set(ByVal value As UnterrichtAzubi)
      _AzubiEdit = value
    End Set
  End Property

  '''<summary>
  ''' RemoveDate
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Property RemoveDateList() As List(Of Date)
    Get
      Return _RemoveDateList
    End Get
    Set(ByVal value As List(Of Date))
      _RemoveDateList = value
    End Set
  End Property

#Region "Event Handler"
  '''<summary>
  ''' Event_Unterricht_ContentRendered
  ''' </summary>
  ''' <param name="sender"></param>
  ''' <param name="e"></param>
  Private Sub Event_Unterricht_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered
    Try
      ' Controls are set up only after the window content has rendered, not in the constructor.
      Call InitControls()
    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try
  End Sub

#End Region

#Region "Init Controls"

  '''<summary>
  ''' InitControls
  ''' </summary>
  ''' <remarks></remarks>
  Private Sub InitControls()
    Try
      ' Multiple selection lets the calendar hold any set of block days, added by click or by
      ' dragging across a range.
      radcalBlockunterricht.SelectionMode = System.Windows.Controls.SelectionMode.Multiple
      txbInfoBlockunterricht.Text = "mit gedrückter (linker) Maustaste können Sie Zeiträume (mehrere Tage) markieren-, einzelne Tage einfach durch anklicken auf das gewünschte Datum. Sie können bereits markierte Tage wieder löschen, indem Sie erneut auf das Datum klicken."
      ' Both editors stay disabled until an edit link unlocks the one matching the trainee's
      ' lesson form.
      grdBlockunterricht.IsEnabled = False
      grdUnterrichtWochentag.IsEnabled = False
      ' Must be loaded before SetAzubis, because GetUnterrichtform and the first-row selection
      ' both read _dsUnterricht.
      _dsUnterricht = PlanData.ProjektData.GetDataUnterricht()
      Call SetAzubis()
      _bolLoaded = True
      ' Starts empty; EditUnterrichtform empties it again for every trainee whose edit begins.
      RemoveDateList = New List(Of Date)

    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try
  End Sub

#End Region

#Region "Unterricht Initialize"

  ''' <summary>
  ''' SetAzubis
  ''' </summary>
  ''' <remarks></remarks>
  Private Sub SetAzubis()
    Try
      ' Only the first status flagged InAusbildung is used. If no status has that flag, the list
      ' stays empty and the grid shows no rows.
      Dim objMitarbeiterStatus As DataObjectMitarbeiterStatus = AppSettings.MitarbeiterStatus.Find(Function(fc) fc.InAusbildung)
      Dim lstAzubis As New List(Of UnterrichtAzubi)
      If Not IsNothing(objMitarbeiterStatus) Then
        For Each objMitarbeiter As DataObjects.DataObjectMitarbeiter In AppSettings.Mitarbeiter
          ' A person is listed only when active and holding that status number.
          If objMitarbeiter.Aktiv AndAlso objMitarbeiter.Status = objMitarbeiterStatus.Nummer Then
            ' Each row gets a fresh GUID, which the edit hyperlink and combo box carry in their
            ' Tag to find the row again. UnterrichtForm is derived from the lesson rows.
            lstAzubis.Add(New UnterrichtAzubi With {.Name1 = objMitarbeiter.Name1, _
                                                    .Nummer = objMitarbeiter.Nummer, _
                                                    .UnterrichtForm = GetUnterrichtform(objMitarbeiter.Nummer), _
                                                    .GUID = System.Guid.NewGuid.ToString})
          End If
        Next
      End If
      radgrdAzubis.ItemsSource = lstAzubis
      ' Selecting the first row raises the grid's SelectionChanged, which loads that trainee's
      ' lessons into the controls.
      If lstAzubis.Count > 0 Then
        radgrdAzubis.SelectedItem = lstAzubis.Item(0)
      End If
    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try
  End Sub

  ''' <summary>
  ''' GetUnterrichtform
  ''' </summary>
  ''' <param name="pstrNummer"></param>
  ''' <remarks></remarks>
  Private Function GetUnterrichtform(ByVal pstrNummer As String)
    Try
      ' Every lesson row of the trainee is scanned, whatever its form. A form-1 row sets the block
      ' flag and a form-2 row sets the weekday flag.
      Dim lstRows() As DataRow = _dsUnterricht.Tables(0).Select("Nummer = '" & pstrNummer & "'")
      If lstRows.Count = 0 Then
        Return 0
      End If

      Dim bolBlock As Boolean = False
      Dim bolUnterrichtswochentag As Boolean = False
      For Each Row As DataRow In lstRows
        If Row.Item("UnterrichtForm") = 1 Then
          bolBlock = True
        ElseIf Row.Item("UnterrichtForm") = 2 Then
          bolUnterrichtswochentag = True
        End If
      Next

      ' The two flags map to a code: none gives 0, block only gives 1, weekdays only gives 2, both
      ' give 3. For example, rows with forms 2 and 1 give 3, and rows whose forms are neither 1
      ' nor 2 give 0.
      If bolBlock = False And bolUnterrichtswochentag = False Then
        Return 0
      End If
      If bolBlock = True And bolUnterrichtswochentag = False Then
        Return 1
      End If
      If bolBlock = False And bolUnterrichtswochentag = True Then
        Return 2
      End If
      If bolBlock = True And bolUnterrichtswochentag = True Then
        Return 3
      End If

    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try
  End Function


#End Region

#Region "Unterrichtsform festlegen"

  ''' <summary>
  ''' wechselt den Auszubildenden
  ''' </summary>
  ''' <param name="sender"></param>
  ''' <param name="e"></param>
  Private Sub Event_hypBearbeiten_Click(sender As Object, e As RoutedEventArgs)
    Try
      ' The hyperlink's Tag holds the GUID assigned in SetAzubis, which identifies the trainee
      ' row.
      If TypeOf (sender) Is Documents.Hyperlink Then
        Dim strGuid As String = DirectCast(sender, Documents.Hyperlink).Tag
        Dim UnterrichtAzubi As UnterrichtAzubi = DirectCast(radgrdAzubis.ItemsSource, List(Of UnterrichtAzubi)).Find(Function(fc) fc.GUID = strGuid)
        If Not IsNothing(UnterrichtAzubi) Then
          ' Selecting the row first reloads the controls through SelectionChanged, before editing
          ' is unlocked.
          radgrdAzubis.SelectedItem = UnterrichtAzubi
          ' Form 0 has no editor to unlock, so the user is asked to choose a lesson form first.
          If UnterrichtAzubi.UnterrichtForm = 0 Then
            MessageBox.Show("Bitte definieren Sie zunächst die Unterrichtsform" & vbCrLf & _
                            "(Blockunterricht, Unterricht an Wochentagen, ...).", _
                            "Auszubildender bearbeiten...", MessageBoxButton.OK, MessageBoxImage.Information)
          Else
            Call EditUnterrichtform(UnterrichtAzubi)
          End If
        End If
      End If
    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try
  End Sub

  ''' <summary>
  ''' EditUnterrichtform
  ''' </summary>
  ''' <param name="pUnterrichtAzubi"></param>
  ''' <remarks></remarks>
  Private Sub EditUnterrichtform(ByVal pUnterrichtAzubi As UnterrichtAzubi)
    Try
      ' From here on, the save button works on this trainee.
      _AzubiEdit = pUnterrichtAzubi
      If Not IsNothing(RemoveDateList) Then
        ' Removal tracking restarts, so only deselections made during this edit are checked on
        ' save.
        RemoveDateList.Clear()
      End If
      txbName.Text = "Unterrichtszeiten: " & _AzubiEdit.Name1
      grdBlockunterricht.IsEnabled = False
      grdUnterrichtWochentag.IsEnabled = False
      radtabUnterrichtform.Visibility = Visibility.Visible
      ' The grid is locked so the selection cannot switch trainees mid-edit; the save/cancel
      ' handler unlocks it again.
      radgrdAzubis.IsEnabled = False

      ' Only the editor for the trainee's form is enabled. Form 3 enables both and shows the block
      ' tab first. Form 0 enables nothing.
      Select Case pUnterrichtAzubi.UnterrichtForm
        Case 1
          grdBlockunterricht.IsEnabled = True
          radtabitmBlockunterricht.IsSelected = True
        Case 2
          grdUnterrichtWochentag.IsEnabled = True
          radtabitmUnterrichtWochentag.IsSelected = True
        Case 3
          grdBlockunterricht.IsEnabled = True
          grdUnterrichtWochentag.IsEnabled = True
          radtabitmBlockunterricht.IsSelected = True
      End Select
    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try
  End Sub


  ''' <summary>
  ''' SelectionChanged des Grids
  ''' </summary>
  ''' <param name="sender"></param>
  ''' <param name="e"></param>
  Private Sub Event_radgrdAzubis_SelectionChanged(sender As Object, e As Telerik.Windows.Controls.SelectionChangeEventArgs) Handles radgrdAzubis.SelectionChanged
    Try
      ' Only the first newly selected row is used. A pure deselection leaves the controls as they
      ' are.
      If e.AddedItems.Count > 0 Then
        Dim UnterrichtsAzubi As UnterrichtAzubi = e.AddedItems.Item(0)
        Call SetZugriffUnterrichtform(UnterrichtsAzubi)
      End If
    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try
  End Sub

  ''' <summary>
  ''' SetZugriffUnterrichtform
  ''' </summary>
  ''' <param name="pUnterrichtAzubi"></param>
  ''' <remarks></remarks>
  Private Sub SetZugriffUnterrichtform(ByVal pUnterrichtAzubi As UnterrichtAzubi)
    Try
      '1. Controls leeren
      Call ClearUnterrichtBlock()
      Call ClearUnterrichtWochentage()

      '2. Tab ein- oder ausblenden ..henne und ei 
      Select Case pUnterrichtAzubi.UnterrichtForm
        Case 0 ' Unterrichtsform unbestimmt
          radtabUnterrichtform.Visibility = Visibility.Collapsed
        Case 1 ' Blockunterricht
          radtabUnterrichtform.Visibility = Visibility.Visible
          radtabitmBlockunterricht.Visibility = Visibility.Visible
          radtabitmUnterrichtWochentag.Visibility = Visibility.Collapsed
          radtabitmBlockunterricht.IsSelected = True
          Call SetBlockUnterricht(pUnterrichtAzubi.Nummer)

        Case 2 ' Unterricht an Wochentagen
          radtabUnterrichtform.Visibility = Visibility.Visible
          radtabitmBlockunterricht.Visibility = Visibility.Collapsed
          radtabitmUnterrichtWochentag.Visibility = Visibility.Visible
          radtabitmUnterrichtWochentag.IsSelected = True
          Call SetUnterrichtWochentage(pUnterrichtAzubi.Nummer)

        Case 3 'Beides
          radtabUnterrichtform.Visibility = Visibility.Visible
          radtabitmBlockunterricht.Visibility = Visibility.Visible
          radtabitmUnterrichtWochentag.Visibility = Visibility.Visible
          radtabitmBlockunterricht.IsSelected = True
          Call SetBlockUnterricht(pUnterrichtAzubi.Nummer)
          Call SetUnterrichtWochentage(pUnterrichtAzubi.Nummer)
      End Select
    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try
  End Sub

#End Region

#Region "Init Unterichtsblock"

  ''' <summary>
  ''' SetBlockUnterricht
  ''' </summary>
  ''' <param name="pstrNummer"></param>
  ''' <remarks></remarks>
  Private Sub SetBlockUnterricht(ByVal pstrNummer As String)
    Try
      ' Only the first block row is used. Its UnterrichtZeit holds dates separated by "|". Every
      ' entry that parses becomes a selected calendar day, and unparsable entries are skipped.
      Dim Rows() As DataRow = _dsUnterricht.Tables(0).Select("Nummer = '" & pstrNummer & "' AND UnterrichtForm = 1")
      If Rows.Length > 0 Then
        Dim strUnterrichtZeit As String = Rows(0).Item("UnterrichtZeit")
        If Not String.IsNullOrEmpty(strUnterrichtZeit) Then
          Dim arrDates() As String = strUnterrichtZeit.Split("|")
          Dim datStichtag As DateTime
          For i As Integer = 0 To arrDates.GetUpperBound(0)
            If DateTime.TryParse(arrDates(i), datStichtag) Then
              radcalBlockunterricht.SelectedDates.Add(datStichtag)
            End If
          Next
        End If
      End If
      ' The calendar view always jumps to today's month, whatever dates are stored.
      radcalBlockunterricht.DisplayDate = Date.Today
    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try
  End Sub

  ''' <summary>
  ''' SetUnterrichtWochentage
  ''' </summary>
  ''' <param name="pstrNummer"></param>
  ''' <remarks></remarks>
  Private Sub SetUnterrichtWochentage(ByVal pstrNummer As String)
    Try
      ' UnterrichtZeit holds two-character codes separated by "|". The first digit picks the day
      ' (1 Monday through 6 Saturday) and the second picks the VM (1) or NM (2) checkbox. For
      ' example, "11|32" checks Monday VM and Wednesday NM. Codes of another length, or with
      ' unknown digits, are ignored.
      Dim Rows() As DataRow = _dsUnterricht.Tables(0).Select("Nummer = '" & pstrNummer & "' AND UnterrichtForm = 2")
      If Rows.Length > 0 Then
        Dim strUnterrichtZeit As String = Rows(0).Item("UnterrichtZeit")
        If Not String.IsNullOrEmpty(strUnterrichtZeit) Then
          Dim arrWochentag() As String = strUnterrichtZeit.Split("|")
          For i As Integer = 0 To arrWochentag.GetUpperBound(0)
            Dim strWochentag As String = arrWochentag(i)
            If strWochentag.Length = 2 Then
              Select Case strWochentag.Substring(0, 1)
                Case "1"
                  Select Case strWochentag.Substring(1, 1)
                    Case "1" : chkMontagVM.IsChecked = True
                    Case "2" : chkMontagNM.IsChecked = True
                  End Select
                Case "2"
                  Select Case strWochentag.Substring(1, 1)
                    Case "1" : chkDienstagVM.IsChecked = True
                    Case "2" : chkDienstagNM.IsChecked = True
                  End Select
                Case "3"
                  Select Case strWochentag.Substring(1, 1)
                    Case "1" : chkMittwochVM.IsChecked = True
                    Case "2" : chkMittwochNM.IsChecked = True
                  End Select
                Case "4"
                  Select Case strWochentag.Substring(1, 1)
                    Case "1" : chkDonnerstagVM.IsChecked = True
                    Case "2" : chkDonnerstagNM.IsChecked = True
                  End Select
                Case "5"
                  Select Case strWochentag.Substring(1, 1)
                    Case "1" : chkFreitagVM.IsChecked = True
                    Case "2" : chkFreitagNM.IsChecked = True
                  End Select
                Case "6"
                  Select Case strWochentag.Substring(1, 1)
                    Case "1" : chkSamstagVM.IsChecked = True
                    Case "2" : chkSamstagNM.IsChecked = True
                  End Select
              End Select
            End If
          Next
        End If
      End If
    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try
  End Sub

  ''' <summary>
  ''' ClearUnterrichtWochentage
  ''' </summary>
  ''' <remarks></remarks>
  Private Sub ClearUnterrichtWochentage()

    Try
      ' Resets all twelve slot checkboxes, six VM and six NM, so a previous trainee's slots don't
      ' carry over.
      chkMontagVM.IsChecked = False
      chkDienstagVM.IsChecked = False
      chkMittwochVM.IsChecked = False
      chkDonnerstagVM.IsChecked = False
      chkFreitagVM.IsChecked = False
      chkSamstagVM.IsChecked = False

      chkMontagNM.IsChecked = False
      chkDienstagNM.IsChecked = False
      chkMittwochNM.IsChecked = False
      chkDonnerstagNM.IsChecked = False
      chkFreitagNM.IsChecked = False
      chkSamstagNM.IsChecked = False
    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try
  End Sub

  ''' <summary>
  ''' ClearUnterrichtBlock
  ''' </summary>
  ''' <remarks></remarks>
  Private Sub ClearUnterrichtBlock()
    Try
      radcalBlockunterricht.SelectedDates.Clear()
    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try
  End Sub

  ''' <summary>
  ''' beenden
  ''' </summary>
  ''' <param name="sender"></param>
  ''' <param name="e"></param>
  Private Sub Event_btnExit_Click(sender As Object, e As RoutedEventArgs) Handles btnExit.Click
    Me.Close()
  End Sub

  ''' <summary>
  ''' Event_radcboUnterichtsform_DropDownClosed
  ''' </summary>
  ''' <param name="sender"></param>
  ''' <param name="e"></param>
  Private Sub Event_radcboUnterichtsform_DropDownClosed(sender As Object, e As EventArgs)
    Try
      ' The combo box Tag carries the row GUID, like the edit link does. Closing the drop-down
      ' re-applies tab visibility for that trainee's current form.
      Dim strGuid As String = DirectCast(sender, Telerik.Windows.Controls.RadComboBox).Tag
      Dim UnterrichtAzubi As UnterrichtAzubi = DirectCast(radgrdAzubis.ItemsSource, List(Of UnterrichtAzubi)).Find(Function(fc) fc.GUID = strGuid)
      If Not IsNothing(UnterrichtAzubi) Then
        Call SetZugriffUnterrichtform(UnterrichtAzubi)
      End If
    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try
  End Sub

  ''' <summary>
  ''' Daten der DGrid in die DB eintragen 
  ''' </summary>
  ''' <param name="sender"></param>
  ''' <param name="e"></param>
  Private Sub Event_btnBlockÜbernehmenAbbrechen_Click(sender As Object, e As RoutedEventArgs) Handles radbtnBlockÜbernehmen.Click, radbtnBlockAbbrechen.Click

    ' Both buttons share this handler. Only the take-over button saves; cancel skips straight to
    ' unlocking the grid and disabling the editors.
    Dim lstDates As New List(Of DateTime)
    Dim strWochentage As String = String.Empty
    Dim bolBlock As Boolean = False
    Dim bolWochentage As Boolean = False
    Try
      If sender Is radbtnBlockÜbernehmen Then

        If IsNothing(_AzubiEdit) Then
          MessageBox.Show("Bitte wählen Sie zunächst eine(n) Auszubildende(n) aus. ", _
                          "prüfe Auswahl...", MessageBoxButton.OK, MessageBoxImage.Information)
          Exit Sub
        End If

        Me.Cursor = Cursors.Wait

        'Prüfen ob Blockunterricht bzw. Wochentagsunterricht 
        bolBlock = IIf(_AzubiEdit.UnterrichtForm = 1 Or _AzubiEdit.UnterrichtForm = 3, True, False)
        bolWochentage = IIf(_AzubiEdit.UnterrichtForm = 2 Or _AzubiEdit.UnterrichtForm = 3, True, False)

        If bolBlock Then
          ' The calendar selection is copied into a list, which is stored and later reused for the
          ' day-planning rebuild.
          For Each dat As DateTime In radcalBlockunterricht.SelectedDates
            lstDates.Add(dat)
          Next

          ' Prüfung durchführen ob erfasst Lohnzeiten in den Tagen vorhanden sind
          If RemoveDateList.Count > 0 Then
            ' Bookings are looked up by the employee's RecordNr. If the trainee isn't found in
            ' AppSettings.Mitarbeiter, the check is skipped and saving goes ahead.
            lstDates.Sort(AddressOf SortBlockunterrichtByDatum)
            Dim strNummer As String = String.Empty
            Dim objMitarbeiter As DataObjects.DataObjectMitarbeiter
            'Wurden Einträge entfernt, dann prüfen ob Einträge in der Nachkalkulation vorhanden sind
            objMitarbeiter = AppSettings.Mitarbeiter.Find(Function(fc) fc.Nummer = _AzubiEdit.Nummer)
            If Not IsNothing(objMitarbeiter) Then
              Dim strDays As String = String.Empty
              Dim lngCount As Integer = 0
              For Each dat As DateTime In RemoveDateList
                ' One query per removed date, each with a single-day range from that date to
                ' itself.
                Dim dsLohnAufwand As DataSet = PlanBZPData.GetDataLohnwerteZeitraum(dat, dat, strNummer, "99999999", False, objMitarbeiter.RecordNr)
                If dsLohnAufwand.Tables(0).Rows.Count > 0 Then
                  lngCount = lngCount + 1
                  If strDays = String.Empty Then
                    strDays = "an folgenden Tagen wurden Zeitbuchungen in der Nachkalkulation vorgenommen: " & vbCrLf
                  End If
                  strDays &= lngCount.ToString & ".  Buchungsdatum: " & dat.ToString("dd.MM.yy") & vbCrLf

                  ' The count rises before this test, so the message lists eleven dates before
                  ' adding "und weitere..." and stopping the loop.
                  If lngCount > 10 Then
                    strDays &= "und weitere..." & vbCrLf
                    Exit For
                  End If
                End If
              Next
              ' Any booking found aborts the whole save. Nothing is written, the cursor is reset,
              ' and edit mode stays on so the user can correct the bookings and retry.
              If strDays <> String.Empty Then
                strDays &= vbCrLf & "Bitte prüfen Sie zunächst diese Buchung(en) und wiederholen Sie anschließend den Vorgang."
                Me.Cursor = Nothing
                MessageBox.Show(strDays, "prüfe erfasste Zeitwerte...", MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Sub
              End If
            End If
          End If
          ' The complete sorted selection is written, not just the changes.
          UpdateUnterrichtBlock(_AzubiEdit.Nummer, lstDates)
        End If

        If bolWochentage Then
          ' Codes are appended in a fixed day and slot order. For example, Monday VM and Friday NM
          ' give "11|52|", which is trimmed to "11|52". With nothing checked, an empty string is
          ' stored.
          If chkMontagVM.IsChecked Then strWochentage &= "11|"
          If chkMontagNM.IsChecked Then strWochentage &= "12|"
          If chkDienstagVM.IsChecked Then strWochentage &= "21|"
          If chkDienstagNM.IsChecked Then strWochentage &= "22|"
          If chkMittwochVM.IsChecked Then strWochentage &= "31|"
          If chkMittwochNM.IsChecked Then strWochentage &= "32|"
          If chkDonnerstagVM.IsChecked Then strWochentage &= "41|"
          If chkDonnerstagNM.IsChecked Then strWochentage &= "42|"
          If chkFreitagVM.IsChecked Then strWochentage &= "51|"
          If chkFreitagNM.IsChecked Then strWochentage &= "52|"
          If chkSamstagVM.IsChecked Then strWochentage &= "61|"
          If chkSamstagNM.IsChecked Then strWochentage &= "62|"
          If strWochentage.EndsWith("|") Then
            strWochentage = strWochentage.Substring(0, strWochentage.Length - 1)
          End If
          UpdateUnterrichtWochentage(_AzubiEdit.Nummer, strWochentage)
        End If

        Me.Cursor = Nothing

        'hier noch die Tagesplanung....
        Dim Stichtag As New Stichtag
        ' The range defaults to today through six months ahead; the user may change it or cancel.
        Stichtag.Header = "Aktualisieren ab..."
        Stichtag.raddtpStichtagVon.SelectedDate = DateTime.Today()
        Stichtag.raddtpStichtagBis.SelectedDate = DateAdd(DateInterval.Month, 6, DateTime.Today)
        Stichtag.ShowDialog()
        ' Cancelling the range dialog keeps the lesson data already stored but leaves the day
        ' planning untouched.
        If Stichtag.Cancel = False Then
          '1. Alle Tabelleneinträge löschen
          Me.Cursor = Cursors.Wait
          '2.  Unterrichtszeit (Blockunterricht) ...
          DeleteUnterrichtTagesplanung(_AzubiEdit.Nummer, Stichtag.raddtpStichtagVon.SelectedDate.Value, Stichtag.raddtpStichtagBis.SelectedDate.Value)

          ' The planning rows in the range have just been deleted. They are rebuilt from the same
          ' lstDates and strWochentage that were stored above, so a form-3 trainee gets both
          ' kinds.
          If bolBlock Then
            UpdateUnterrichtBlockTagesplanung(_AzubiEdit.Nummer, lstDates, Stichtag.raddtpStichtagVon.SelectedDate.Value, Stichtag.raddtpStichtagBis.SelectedDate.Value)
          End If

          If bolWochentage Then
            UpdateUnterrichtWochentagTagesplanung(_AzubiEdit.Nummer, strWochentage, Stichtag.raddtpStichtagVon.SelectedDate.Value, Stichtag.raddtpStichtagBis.SelectedDate.Value)
          End If
          Me.Cursor = Nothing
        End If
        Stichtag = Nothing
      End If
      ' Reached after a save or a cancel, ending edit mode. The early Exit Sub paths skip it and
      ' stay in edit mode.
      radgrdAzubis.IsEnabled = True
      grdBlockunterricht.IsEnabled = False
      grdUnterrichtWochentag.IsEnabled = False
    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try
  End Sub

  ''' <summary>
  ''' Event_hypBlockunterrichtLöschen
  ''' </summary>
  ''' <param name="sender"></param>
  ''' <param name="e"></param>
  Private Sub Event_hypBlockunterrichtLöschen_Click(sender As Object, e As RoutedEventArgs)
    Try
      Dim lngCount As Integer = radcalBlockunterricht.SelectedDates.Count
      ' Only the calendar selection is cleared after confirmation. Stored data changes only when
      ' the save button is used.
      If lngCount > 0 Then
        Dim strMessage As String = "Sie haben für " & _AzubiEdit.Name1 & _
                                   IIf(lngCount = 1, " ein Untertichtstag", " " & lngCount.ToString & " Unterrichtstage") & _
                                   " erfasst." & vbCrLf & _
                                   "Wollen Sie diese Unterrichtsdaten löschen?"
        If MessageBox.Show(strMessage, "Lösche Blockunterricht...", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
          radcalBlockunterricht.SelectedDates.Clear()
        End If
      Else
        Dim strMessage As String = "Sie haben für " & _AzubiEdit.Name1 & " noch keine Unterrichtsdaten definiert."
        MessageBox.Show(strMessage, "Lösche Blockunterricht...", MessageBoxButton.OK, MessageBoxImage.Asterisk)
      End If
    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try
  End Sub

  ''' <summary>
  ''' Event_hypBlockunterrichtÜbersicht
  ''' </summary>
  ''' <param name="sender"></param>
  ''' <param name="e"></param>
  Private Sub Event_hypBlockunterrichtÜbersicht_Click(sender As Object, e As RoutedEventArgs)
    Try
      ' With no selected days, the user is told so and no dialog is built.
      If radcalBlockunterricht.SelectedDates.Count = 0 Then
        Dim strMessage As String = "Für " & _AzubiEdit.Name1 & " sind keine Unterrichtsdaten hinterlegt."
        MessageBox.Show(strMessage, "Übersicht...", MessageBoxButton.OK, MessageBoxImage.Asterisk)
        Exit Sub
      End If

      Dim lstDates As New List(Of Date)
      Dim strDates As String

      For Each dat As Date In radcalBlockunterricht.SelectedDates
        lstDates.Add(dat)
      Next

      ' Sorting makes the overview list the dates in order, as "dd.MM.yy" joined by ", ".
      lstDates.Sort(AddressOf SortBlockunterrichtByDatum)
      strDates = String.Empty
      For Each dat As Date In lstDates
        strDates &= dat.ToString("dd.MM.yy") & ", "
      Next
      ' At least one date exists here, so the string always ends with a ", " to cut off.
      strDates = strDates.Substring(0, strDates.Length - 2)

      Dim Params As New DialogParameters()
      Params.Content = New System.Windows.Controls.TextBlock With {.Text = strDates, .TextWrapping = TextWrapping.Wrap, .Width = 300}
      Params.Header = "Folgende Unterrichtsdaten wurden definiert:"
      RadWindow.Alert(Params)

    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try
  End Sub

#End Region

#Region "radcalBlockunterricht"

  ''' <summary>
  ''' Event_radcalBlockunterricht_SelectionChanged
  ''' </summary>
  ''' <param name="sender"></param>
  ''' <param name="e"></param>
  Private Sub Event_radcalBlockunterricht_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles radcalBlockunterricht.SelectionChanged
    Try
      ' Removals and additions are handled separately; an event that carries both only logs its
      ' removals.
      If e.RemovedItems.Count > 0 Then
        ' Each event logs every removed date. Re-adding a date takes it back off the list,
        ' so only dates still deselected at save time are checked against bookings.
        For Each objRemovedDate As Object In e.RemovedItems
          RemoveDateList.Add(objRemovedDate)
        Next
      ElseIf e.AddedItems.Count > 0 Then
        If Not IsNothing(RemoveDateList) Then
          ' Only the first added date is looked up in the removal list.
          Dim datRemoveDate As Date = RemoveDateList.Find(Function(fc) fc = e.AddedItems(0))
          If Not IsNothing(datRemoveDate) Then
            RemoveDateList.Remove(datRemoveDate)
          End If
        End If

      End If

    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try
  End Sub

  ''' <summary>
  ''' Compares calendar days only, ignoring time of day. List.Sort uses it both when saving block
  ''' dates and when building the overview.
  ''' </summary>
  Public Shared Function SortBlockunterrichtByDatum(ByVal item1 As Date, ByVal item2 As Date) As Integer
    Try
      Return item1.Date.CompareTo(item2.Date)
    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try
  End Function

#End Region

End Class
