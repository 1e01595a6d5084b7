Imports System.Collections.Generic
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Input
Imports Telerik.Windows.Data
Imports System.Windows.Controls.Primitives
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.GridView
Imports System.ComponentModel
Imports Telerik.Windows
Imports Telerik.Windows.Controls.DataVisualization
Imports Common.VB.Classes
Imports Common.VB.Delegates
Imports Common.VB.Dialogs
Imports DataObjects

Public Class ProjektStdErfassung
  Property GUID As String
  Property PrjNr As String
  Property Reparatur As Boolean

  Public Sub New()

    ' Dieser Aufruf ist für den Designer erforderlich.
    InitializeComponent()

    ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
    Me.Language = System.Windows.Markup.XmlLanguage.GetLanguage(System.Globalization.CultureInfo.CurrentCulture.IetfLanguageTag)
    Me.radgrdArbeitszeitenProjekt.KeyboardCommandProvider = New CustomKeyboardCommandProvider(Me.radgrdArbeitszeitenProjekt)

  End Sub

  Private Sub Event_radbtnÜbernehmen_Click(sender As Object, e As RoutedEventArgs)

    Try
      ' Cancel shares this handler. Only OK validates and saves.
      If sender Is Me.radbtnOK Then
        If Not (IsNothing(GUID)) Then
          ' Für alle Lohnarten aufsummieren
          Dim sngStdSum As Single = 0
          Dim colLohnarten As List(Of DataObjectLohnart)
          colLohnarten = Me.radgrdArbeitszeitenMitarbeiter.ItemsSource
          For Each objLohnart As DataObjectLohnart In colLohnarten
            sngStdSum += objLohnart.Stunden
          Next
          ' The sum is rounded before the 24-hour check because Single addition drifts. For
          ' example, 8.1 + 8.1 + 7.8 can come out slightly above 24 and would be rejected without
          ' rounding.
          sngStdSum = Math.Round(sngStdSum, 2)
          If sngStdSum > 24 Then
            MessageBox.Show("Sie dürfen max. 24 Std. pro Tag und Mitarbeiter verbuchen.", "Prüfe verbuchte Zeit...", MessageBoxButton.OK, MessageBoxImage.Stop)
            Exit Sub
          End If
          Dim objProjekt As DataObjectProjekt
          objProjekt = AppSettings.Projekte.Find(Function(fc) fc.PrjNr = PrjNr And fc.Reparatur = Reparatur)
          ' The same-wage-type check only runs when hours are being booked, so setting a standard
          ' project back to zero is always allowed.
          If sngStdSum > 0 And objProjekt.PrjNr = "99999999" Then
            ' Falls es sich um ein Standardprojekt handelt dürfen wir die Buchungslohnart nicht bei mehreren Standardprojekten setzen sondern immer
            ' nur bei einem Standardprojekt und auch nur dann wenn noch kein weiteres Projekt dieser Lohnart beim Mitarbeiter hat.
            Dim objProjektStd As DataObjectProjektPosition
            objProjektStd = objProjekt.ItemsSource.Find(Function(fc) fc.GUID = GUID)
            Dim strLANummer As String = Nothing
            Dim objStdEintrag As DataObjectProjektStandard = AppSettings.ProjektListStandard.Find(Function(fc) fc.StdPrjIndex = objProjektStd.StdPrjIndex)
            If Not IsNothing(objStdEintrag) Then strLANummer = objStdEintrag.LA_Nummer
            Dim strPrjNr As String = objProjektStd.Nummer
            Dim colStdProjekte As List(Of DataObjectProjektPosition)
            colStdProjekte = objProjekt.ItemsSource.FindAll(Function(fc) fc.Nummer = strPrjNr)
            Dim blnCheckOK As Boolean = True
            Dim strProjekteMitGleicherLohnart As String = String.Empty
            ' Conflicts are only possible when the employee has more than one position with this
            ' Nummer.
            If colStdProjekte.Count > 1 AndAlso Not IsNothing(objStdEintrag) Then
              ' Prüfe ob beim Mitarbeiter möglicherweise mehrere Standardpprojekte hinterlegt wurden
              For Each objStdProgramm As DataObjectProjektPosition In colStdProjekte
                ' The edited position itself is skipped, so it never conflicts with its own wage
                ' type.
                If objStdProgramm.GUID <> objProjektStd.GUID Then
                  ' Filtere zu erst das Programm das zur GUID passt oberhalb ist gefunden, egal welches in der Collection, also alle
                  ' anderen Standardprogramme werden geprüft
                  Dim objStandardprogramm As DataObjectProjektStandard
                  objStandardprogramm = AppSettings.ProjektListStandard.Find(Function(fc) fc.StdPrjIndex = objStdProgramm.StdPrjIndex)
                  ' Positions without an entry in the standard project list are not checked.
                  If Not (IsNothing(objStandardprogramm)) Then
                    ' Wenn das Stadnardprogramm die gleiche LA_Nummer wi das oberhalb gefundene hat sind wir raus
                    If objStandardprogramm.LA_Nummer = strLANummer Then
                      blnCheckOK = False
                      ' Only the first conflicting project is named in the message.
                      strProjekteMitGleicherLohnart = objStdProgramm.StdPrjBezeichnung
                      Exit For
                    End If
                  End If
                End If
              Next
              If Not blnCheckOK Then
                MessageBox.Show("Auf das Standardprojekt: " & objProjektStd.StdPrjBezeichnung & " kann keine Buchung erfolgen da bei dem Mitarbeiter weitere Standardprojekte (" & strProjekteMitGleicherLohnart & ") zugeordnet wurden welche die gleiche Lohnart benutzen.", "prüfe Buchung...", MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Sub
              End If
            End If
          End If
          ' Other positions with the same Nummer keep their rows, but that one wage type is set to
          ' zero. This means the same standard project is never counted twice for the day.
          If objProjekt.PrjNr = "99999999" Then
            ' Sonderfall 2: Standard-Programme dürfen nicht mehrfach verbucht werden.
            Dim objBuchungsPosition As DataObjectProjektPosition = objProjekt.ItemsSource.Find(Function(fc) fc.GUID = GUID)
            Dim strZeilenNummer As String = objBuchungsPosition.Nummer
            For Each objProjektPosition As DataObjectProjektPosition In objProjekt.ItemsSource
              If objProjektPosition.GUID <> objBuchungsPosition.GUID Then
                If objProjektPosition.Nummer = strZeilenNummer Then
                  For Each objLohnart2 As DataObjectLohnart In objProjektPosition.StdLohnart
                    ' Only the wage type whose RecordNr matches the first row of the edited list
                    ' is cleared, and only its first match per position. The edited list must hold
                    ' at least one row here.
                    If objLohnart2.RecordNr = colLohnarten(0).RecordNr Then
                      objLohnart2.Stunden = 0
                      objLohnart2.StundenHHMM = DateTimeFunctions.ConvertHoursToHHMMDate(0)
                      Exit For
                    End If
                  Next
                End If
              End If
            Next
          End If

          Dim strMitarbeiterDurchZeitAppGebucht As String = String.Empty
          For Each objProjektPosition As DataObjectProjektPosition In objProjekt.ItemsSource

            If radArbStdAlle.IsChecked Then
              ' The copy to all employees only reaches positions with Typ 0 whose Nummer is not
              ' "9999".
              If objProjektPosition.Typ = Settings.PositionTyp.Mitarbeiter AndAlso objProjektPosition.Nummer <> "9999" Then
                ' A position with any row imported from the time-tracking app is left untouched
                ' and listed in the message instead. Hours may come either from the app or from
                ' this dialog, not both.
                If Not IsNothing(objProjektPosition.StdLohnart.Find(Function(fc) fc.ImpoZeitApp = True)) Then
                  strMitarbeiterDurchZeitAppGebucht &= objProjektPosition.Name & vbCrLf
                Else
                  objProjektPosition.Stunden = sngStdSum
                  ' Every updated position receives its own copy of the rows, so a later edit of one
                  ' employee leaves the others unchanged.
                  objProjektPosition.StdLohnart = colLohnarten.ConvertAll(Function(fc) New DataObjectLohnart With {.Bezeichnung = fc.Bezeichnung, .Nummer = fc.Nummer, .RecordNr = fc.RecordNr, .Reihenfolge = fc.Reihenfolge, .Stunden = fc.Stunden})
                End If
              End If
            Else
              ' With a single employee, only the position with the dialog's GUID changes, and the
              ' search stops there.
              If objProjektPosition.GUID = GUID Then
                objProjektPosition.Stunden = sngStdSum
                objProjektPosition.StdLohnart = colLohnarten
                Exit For
              End If
            End If
          Next

          ' The in-memory changes above are only persisted by this call, after all positions have
          ' been updated.
          PlanData.ProjektData.SetDataProjektLohnwerte(objProjekt.PrjNr, objProjekt.Reparatur, AppSettings.SelectedDate)
          If strMitarbeiterDurchZeitAppGebucht <> String.Empty Then
            MessageBox.Show("Für folgende Mitarbeiter wurden die Zeiten nicht übernommen da diese aus der Calvario ZeitApp importiert wurden: " & Chr(13) & Chr(10) & strMitarbeiterDurchZeitAppGebucht, "Info...", MessageBoxButton.OK, MessageBoxImage.Information)
          End If
        End If
      End If
      ' The dialog also closes for Cancel and when no GUID is set. Only the validation failures
      ' above keep it open, because they exit first.
      Me.Close()

      ' 20160111: Pro Mitarbeiter maximal 24Std. buchen
    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try

  End Sub

  ''' <summary>
  ''' Up and Down move editing within the Stunden column. At the first or last row nothing changes.
  ''' The current item is located in the list by reference.
  ''' </summary>
  Private Sub radgrdArbeitszeiten_KeyUp(sender As Object, e As KeyEventArgs) Handles radgrdArbeitszeitenMitarbeiter.KeyUp
    Try
      Dim gcidInfo As GridViewCellInfo = DirectCast(sender, Telerik.Windows.Controls.RadGridView).CurrentCellInfo
      If Not IsNothing(gcidInfo.Column) AndAlso (DirectCast(gcidInfo.Column, Telerik.Windows.Controls.GridViewDataColumn)).Name = "radgrdcolStunden" Then
        Dim objLohnArt As DataObjectLohnart = CType(DirectCast(sender, Telerik.Windows.Controls.RadGridView).CurrentCellInfo.Item, DataObjectLohnart)
        Dim intMax As Integer = CType(Me.radgrdArbeitszeitenMitarbeiter.ItemsSource, List(Of DataObjectLohnart)).Count
        For Index As Integer = 0 To intMax
          If CType(Me.radgrdArbeitszeitenMitarbeiter.ItemsSource, List(Of DataObjectLohnart)).Item(Index) Is objLohnArt Then
            Dim gcidInfoNew As GridViewCellInfo
            Dim blnChanged As Boolean = False
            If e.Key = Key.Down Then
              If Index < CType(Me.radgrdArbeitszeitenMitarbeiter.ItemsSource, List(Of DataObjectLohnart)).Count - 1 Then
                gcidInfoNew = New GridViewCellInfo(CType(Me.radgrdArbeitszeitenMitarbeiter.ItemsSource, List(Of DataObjectLohnart)).Item(Index + 1), Me.radgrdcolStunden, Me.radgrdArbeitszeitenMitarbeiter)
                blnChanged = True
              End If
            ElseIf e.Key = Key.Up Then
              If Index > 0 Then
                gcidInfoNew = New GridViewCellInfo(CType(Me.radgrdArbeitszeitenMitarbeiter.ItemsSource, List(Of DataObjectLohnart)).Item(Index - 1), Me.radgrdcolStunden, Me.radgrdArbeitszeitenMitarbeiter)
                blnChanged = True
              End If
            End If
            If blnChanged Then
              Me.radgrdArbeitszeitenMitarbeiter.CurrentCellInfo = gcidInfoNew
              Me.radgrdArbeitszeitenMitarbeiter.BeginEdit()
            End If
            Exit For
          End If
        Next
      End If
    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try
  End Sub

  Private Sub SelectItem()
    Try
      ' The first wage type that already has hours is preselected, so the user lands on the booked
      ' row.
      Dim objLohnart As DataObjectLohnart = CType(Me.radgrdArbeitszeitenMitarbeiter.ItemsSource, List(Of DataObjectLohnart)).Find(Function(fc) fc.Stunden > 0)
      If Not IsNothing(objLohnart) Then
        Me.radgrdArbeitszeitenMitarbeiter.SelectedItem = objLohnart
        Me.radgrdArbeitszeitenMitarbeiter.ScrollIntoView(objLohnart)
      End If
    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try
  End Sub

  Private Sub ProjektStdErfassung_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered
    Try
      ' In VB, a Nothing string compares equal to String.Empty. A dialog opened without a GUID
      ' therefore starts on the project list and selects its first row.
      If GUID <> String.Empty Then
        SelectItem()
      Else
        If CType(Me.radgrdArbeitszeitenProjekt.ItemsSource, List(Of DataObjectProjektPosition)).Count > 0 Then
          Me.radgrdArbeitszeitenProjekt.SelectedItem = CType(Me.radgrdArbeitszeitenProjekt.ItemsSource, List(Of DataObjectProjektPosition)).Item(0)
          Me.radgrdArbeitszeitenProjekt.Focus()
        End If
      End If
    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try
  End Sub


  Private Sub Event_radgrdArbeitszeitenProjektMitarbeiter_Loaded(sender As Object, e As RoutedEventArgs)

    Try
      If TypeOf sender Is RadGridView Then
        ' The details grid is bound to the selected position's list. Callers must select the row
        ' before its details open.
        DirectCast(sender, RadGridView).ItemsSource = CType(radgrdArbeitszeitenProjekt.SelectedItem, DataObjectProjektPosition).StdLohnart

        ' The first row with hours is preselected, as in the single-employee tab.
        Dim objFind As DataObjectLohnart = CType(radgrdArbeitszeitenProjekt.SelectedItem, DataObjectProjektPosition).StdLohnart.Find(Function(f) f.Stunden > 0D)
        If Not IsNothing(objFind) Then
          DirectCast(sender, RadGridView).SelectedItem = objFind
          DirectCast(sender, RadGridView).ScrollIntoView(objFind)
        End If
      End If

    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try

  End Sub

  Private Sub Event_radgrdArbeitszeitenProjekt_LoadingRowDetails(sender As Object, e As Telerik.Windows.Controls.GridView.GridViewRowDetailsEventArgs)
    Try
      ' 20170803: Falls es sich um ein Mitarbeiterprojekt handelt wo aus der ZeitApp
      ' bereits Arbeitszeiten hinordert wurden dürfen keine Zuordnungen mehr per Hand vorgenommen
      ' werden. Hier geht es um das Thema Doppelzählung. Es darf nur einmal über die Calvario ZeitApp we gebucht oder aber
      ' einmal über das Modul Projektstd. Zeiten Erfassung. Wurde bereits eine Meldung aus der ZeitApp für einen Mitarbeiter
      ' nicht übernommen hat die jeweilige Führungskraft die gemeldeten Std. direkt zu klären einen Hinweis auf nicht übernommene
      ' Zeiten gibt es zumindest noch nicht und kann - falls gewünscht hinzugefügt werden.
      ' Problem:
      ' - Solle nach der ZeitApp noch 0,25 Std. gemeldet werden bei einem Standard Projekt dieses aber bereits über
      '   die Projekt-Std. Zeiten-Erfassung eingetragen mit 3,5 Stunden dann ergibt die Erfassung aus der
      '   ZeitApp eine Gesamtzahl von 3,75. Alle verbuchten Buchungszeilen müssten nachgearbeitet werden.
      Dim objPrjPos As DataObjectProjektPosition = CType(radgrdArbeitszeitenProjekt.SelectedItem, DataObjectProjektPosition)
      If IsNothing(objPrjPos) Then
        Exit Sub
      End If
      ' Details for an employee with imported app times only disable OK. Cancel stays enabled and
      ' the rows are still shown.
      Dim objFind As DataObjectLohnart = objPrjPos.StdLohnart.Find(Function(fc) fc.ImpoZeitApp = True)
      If IsNothing(objFind) Then
        Exit Sub
      End If

      MessageBox.Show("Für Mitarbeiter: " & objPrjPos.Name & " wurden bereits Arbeitszeiten aus der Calvario ZeitApp importiert." & vbNewLine & _
                      "Falls Sie noch Korrekturen vornehmen wollen können Sie diese über das Modul: Lohnwerte buchen." & vbNewLine & _
                      "Änderungen sind der folgenden Maske nicht möglich.", "prüfe Aktion...", MessageBoxButton.OK, MessageBoxImage.Information)
      Dim radbtnOK As RadButton = TryCast(e.DetailsElement.FindName("radbtnOKDetail"), RadButton)
      If Not IsNothing(radbtnOK) Then
        radbtnOK.IsEnabled = False
      End If
    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try

  End Sub

  Private Sub Event_radgrdArbeitszeitenProjekt_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles radgrdArbeitszeitenProjekt.MouseDoubleClick

    Try
      ' Ermittle ob ein Detail bereits offen ist
      Dim objEnum As Visibility? = Nothing
      Dim objRow As GridViewRow = TryCast(Me.radgrdArbeitszeitenProjekt. _
          ItemContainerGenerator.ContainerFromItem(Me.radgrdArbeitszeitenProjekt.SelectedItem), GridViewRow)
      If Not IsNothing(objRow) Then objEnum = objRow.DetailsVisibility
      ' An open (Visible) detail is left as it is. A Nothing visibility makes
      ' the comparison Nothing, which If treats as False, so the detail gets opened.
      If objEnum = Visibility.Visible Then
        Exit Sub
      End If
      ' Falls das Detail nicht offen ist öffnen wir über unser Unterprogramm
      If Not IsNothing(Me.radgrdArbeitszeitenProjekt.SelectedItem) Then
        SelectRowAndOpenDetails(Me.radgrdArbeitszeitenProjekt)
      End If

    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try

  End Sub

  Public Sub SelectRowAndOpenDetails(ByVal pradgrd As Telerik.Windows.Controls.RadGridView, Optional ByVal pbolCloseVisibleDetails As Boolean = False)

    Try
      ' An empty grid has no selected row to open.
      If pradgrd.Items.Count = 0 Then
        Exit Sub
      End If

      ' All details are collapsed first, so at most one row shows details at a time. With
      ' pbolCloseVisibleDetails set to True, the method only collapses.
      CollapseDetail()
      If pbolCloseVisibleDetails = True Then
        Exit Sub
      End If

      Dim objFind As GridViewRow = TryCast(pradgrd.ItemContainerGenerator.ContainerFromItem(pradgrd.SelectedItem), GridViewRow)
      If Not (IsNothing(objFind)) Then
        objFind.DetailsVisibility = Visibility.Visible
        objFind.BringIntoView()
      End If

    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try

  End Sub

  ''' <summary>
  ''' The button's Tag carries the position GUID. The row is selected first so the details handlers
  ''' read the right position.
  ''' </summary>
  Private Sub Event_btnArbeitszeit_Click(sender As Object, e As RoutedEventArgs)

    Try
      If TypeOf sender Is RadButton Then
        Dim strGUID As String = CType(sender, RadButton).Tag
        Dim objProjektPosition As DataObjectProjektPosition = CType(Me.radgrdArbeitszeitenProjekt.ItemsSource, List(Of DataObjectProjektPosition)).Find(Function(f) f.GUID = strGUID)
        If Not IsNothing(objProjektPosition) Then
          Me.radgrdArbeitszeitenProjekt.SelectedItem = objProjektPosition
          If Not IsNothing(Me.radgrdArbeitszeitenProjekt.SelectedItem) Then
            ' Ermittle ob ein Detail bereits offen ist
            Dim objEnum As Visibility? = _
              (TryCast(Me.radgrdArbeitszeitenProjekt. _
                ItemContainerGenerator.ContainerFromItem(Me.radgrdArbeitszeitenProjekt.SelectedItem), GridViewRow)).DetailsVisibility
            If objEnum = Visibility.Visible Then
              Exit Sub
            End If
            ' Falls das Detail nicht offen ist öffnen wir über unser Unterprogramm
            If Not IsNothing(Me.radgrdArbeitszeitenProjekt.SelectedItem) Then
              SelectRowAndOpenDetails(Me.radgrdArbeitszeitenProjekt)
            End If
          End If
        End If
      End If


    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try

  End Sub

  Private Sub Event_hypArbeitszeitenProjektMitarbeiterClose_Click(sender As Object, e As RoutedEventArgs)
    Try
      CollapseDetail()
    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try

  End Sub

  Private Sub CollapseDetail()
    Try
      For intRow As Integer = 0 To Me.radgrdArbeitszeitenProjekt.Items.Count - 1
        ' ContainerFromIndex returns Nothing for rows that are not realized. Those rows are
        ' skipped, since they have no visible detail.
        Dim r As GridViewRow = TryCast(Me.radgrdArbeitszeitenProjekt.ItemContainerGenerator.ContainerFromIndex(intRow), GridViewRow)
        If Not IsNothing(r) Then
          r.DetailsVisibility = Visibility.Collapsed
        End If
      Next
    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try
  End Sub

  Private Sub Event_radbtnArbeitszeitenProjektOKCancel_Click(sender As Object, e As RoutedEventArgs)
    Dim objPrjPos As DataObjectProjektPosition
    Dim strGUID As String
    Try
      ' Both detail buttons share this handler, which tells them apart by control name.
      If CType(sender, RadButton).Name = "radbtnOKDetail" Then
        strGUID = CType(sender, RadButton).Tag
        objPrjPos = CType(Me.radgrdArbeitszeitenProjekt.ItemsSource, List(Of DataObjectProjektPosition)).Find(Function(f) f.GUID = strGUID)
        If Not IsNothing(objPrjPos) Then
          ' Summiere alle Zeiten der Zeile auf
          Dim colOldValues As New List(Of Double)
          Dim dblSumStd As Double = 0
          For Each objDataObjectLohnart As DataObjectLohnart In objPrjPos.StdLohnart
            colOldValues.Add(objDataObjectLohnart.Stunden)
            ' Only positive hours count toward the row total, but every value, including negative
            ' ones, is kept for copying. For example, 3.5, -1 and 2 give a total of 5.5.
            If objDataObjectLohnart.Stunden > 0 Then
              dblSumStd += objDataObjectLohnart.Stunden
            End If
          Next
          objPrjPos.Stunden = dblSumStd
          ' Wenn die Zeiten übernommen werden muss ggf. für alle Mitarbeiter kopiert werden
          Dim objStackPanel As StackPanel = DirectCast(DirectCast(sender, Telerik.Windows.Controls.RadButton).Parent, StackPanel)
          If Not IsNothing(objStackPanel) Then
            Dim radchkMitarbeiterAlle As System.Windows.Controls.CheckBox = TryCast(objStackPanel.FindName("chkMitarbeiterAlle"), System.Windows.Controls.CheckBox)
            If Not IsNothing(radchkMitarbeiterAlle) Then
              If radchkMitarbeiterAlle.IsChecked Then
                ' Führe die Kopieraktion aus
                Dim objProjekt As DataObjectProjekt
                ' The project is matched by both number and Reparatur flag.
                objProjekt = AppSettings.Projekte.Find(Function(fc) fc.PrjNr = PrjNr And fc.Reparatur = Reparatur)
                If Not (IsNothing(objProjekt)) Then
                  ' 20170803: Prüfen ob bei den MA bereits mehrfach Arbeitszeiten aus der ZeitApp importiert wurden.
                  ' Hier geht es um das Thema Doppelzählung. Es darf nur einmal über die Calvario ZeitApp geht oder aber
                  ' einmal über das Modul Projektstd. Zeiten Erfassung. Wurde bereits eine Meldung aus der ZeitApp für einen Mitarbeiter
                  ' nicht übernommen hat die jeweilige Führungskraft die gemeldeten Std. direkt zu klären einen Hinweis auf nicht übernommene
                  ' Zeiten gibt es zumindest noch nicht und kann - falls gewünscht hinzugefügt werden.
                  Dim strProjektMitarbeiterNichtKopiert As String = String.Empty
                  For Each objProjektPos As DataObjectProjektPosition In objProjekt.ItemsSource

                    '20160119     Sonderfall 2 Standardprogramme sollen nun nicht überschrieben werden um die 
                    '             Tageszielwerte nach zu halten!

                    ' Übertrage die Stunden für den Mitarbeiter
                    Dim blnCheckOK As Boolean = True
                    ' Positions with imported app times are never overwritten and are reported
                    ' together after the loop.
                    If radchkMitarbeiterAlle.IsChecked Then
                      Dim objGroup As List(Of DataObjectLohnart) = objProjektPos.StdLohnart
                      Dim objCheck As DataObjectLohnart = objGroup.Find(Function(f) f.ImpoZeitApp = True)
                      If Not IsNothing(objCheck) Then
                        strProjektMitarbeiterNichtKopiert &= objProjektPos.Name & vbCrLf
                        blnCheckOK = False
                      End If
                    End If
                    If blnCheckOK Then
                      ' The "9999" test reads each target's Nummer, so positions with that Nummer
                      ' are never overwritten.
                      If objProjektPos IsNot objPrjPos AndAlso objProjektPos.Typ = Settings.PositionTyp.Mitarbeiter AndAlso objProjektPos.Nummer <> "9999" Then
                        ' The copy goes by index. Every target position needs at least as many
                        ' wage-type rows as the source, in the same order.
                        For intZeile As Integer = 0 To colOldValues.Count - 1
                          objProjektPos.StdLohnart.Item(intZeile).Stunden = colOldValues.Item(intZeile)
                        Next
                        objProjektPos.Stunden = dblSumStd
                      End If
                    End If
                  Next
                  If Not String.IsNullOrEmpty(strProjektMitarbeiterNichtKopiert) Then
                    MessageBox.Show("Für folgende Mitarbeiter wurden die Zeiten nicht kopiert da bereits Buchungen aus" & _
                                    " Calvario-ZeitApp vorliegen:" & vbNewLine & strProjektMitarbeiterNichtKopiert, "prüfe Zeit-App...", MessageBoxButton.OK, MessageBoxImage.Information)
                  End If
                End If
              End If
            End If
          End If
          ' Saving happens whether or not the values were copied to other employees.
          PlanData.ProjektData.SetDataProjektLohnwerte(PrjNr, Reparatur, AppSettings.SelectedDate)
        End If
      End If
      ' Both OK and Cancel end by collapsing the details. Rebind refreshes the outer grid so the
      ' recalculated Stunden totals appear.
      CollapseDetail()
      Me.radgrdArbeitszeitenProjekt.Rebind()
    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try

  End Sub

  Private Sub Event_radgrdArbeitszeitenProjektMitarbeiter_RowLoaded(sender As Object, e As Telerik.Windows.Controls.GridView.RowLoadedEventArgs)

  End Sub

  Private Sub Event_radgrdArbeitszeitenProjekt_RowDetailsVisibilityChanged(sender As Object, e As Telerik.Windows.Controls.GridView.GridViewRowDetailsEventArgs)

  End Sub

  Private Sub Event_radbtnArbeitszeitenProjektClose_Click(sender As Object, e As RoutedEventArgs)
    Try
      Me.Close()
    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try
  End Sub

  Private Sub Event_radgrdArbeitszeitenProjekt_KeyUp(sender As Object, e As KeyEventArgs)
    ' Sobald RETURN gedrückt wurde wollen wir die Detail-Details sehen!
    Try
      If e.Key = Key.Enter Then
        ' Ermittle ob ein Detail bereits offen ist
        Dim objEnum As Visibility? = Nothing
        Dim objRow As GridViewRow = TryCast(Me.radgrdArbeitszeitenProjekt. _
            ItemContainerGenerator.ContainerFromItem(Me.radgrdArbeitszeitenProjekt.SelectedItem), GridViewRow)
        If Not IsNothing(objRow) Then objEnum = objRow.DetailsVisibility
        If objEnum = Visibility.Visible Then
          Exit Sub
        End If
        ' Falls das Detail nicht offen ist öffnen wir über unser Unterprogramm
        If Not IsNothing(Me.radgrdArbeitszeitenProjekt.SelectedItem) Then
          SelectRowAndOpenDetails(Me.radgrdArbeitszeitenProjekt)
        End If
      End If
    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try
  End Sub

  Private Sub Event_radgrdArbeitszeitenProjekt_BeginningEdit(sender As Object, e As GridViewBeginningEditRoutedEventArgs)

  End Sub


End Class
