' Lets the user assign employees, vehicles and machines to each working day of one project's
' construction phases, and then saves the result. After the window is first rendered, it shows a
' wait overlay, hides the resource columns that have no entries, and builds one grid row per
' working day from the phases. It then sorts and numbers the rows, ticks in the stored assignments
' and selects a starting row. Context menu handlers copy or set selections between rows, the
' navigation buttons move by row number, and OK passes the whole row list to the save routine
' before the window closes. The row number is also the list position, and menus, checkboxes and
' numeric fields find their row by reading it from their Tag.
Imports System.Windows
Imports System.Windows.Input
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.GridView
Imports Telerik.Windows


''' <summary>
''' Dialog window whose grid rows are ResourcenZuordnungItem objects. Each row holds three nested
''' ResItem lists, one for employees, one for vehicles and one for machines, and each entry is
''' ticked through IsChecked.
''' </summary>
Public Class ResourcenZuordnung
  ''' <summary>
  ''' Project number whose phases and stored assignments are loaded. It is also passed unchanged to
  ''' the save call.
  ''' </summary>
  Private _PrjNr As String
  ''' <summary>
  ''' Compared with each row's BZPGUID to choose the row that is selected first. Nothing means the
  ''' first row is selected.
  ''' </summary>
  Private _URL As String
  ''' <summary>
  ''' Used together with _PrjNr to filter the project, the phases and the stored data. It is also
  ''' passed to the save call.
  ''' </summary>
  Private _Reparatur As Boolean
  ''' <summary>
  ''' Rows shown in the grid. After GetDataBauphasen runs, each row's ID equals its position plus
  ''' one, because numbering follows the sort.
  ''' </summary>
  Private _ResourcenZuordnungItems As List(Of ResourcenZuordnungItem)

  ''' <summary>
  ''' Result read by the caller after the window closes. Only the OK button (False, after saving)
  ''' and the cancel button (True) write it. It is Shared, so it holds the value from the last
  ''' window that set it.
  ''' </summary>
  Public Shared Property Cancel As Boolean

  ''' <summary>
  ''' Only stores the parameters. All loading waits for ContentRendered, so the window can already
  ''' show its wait overlay.
  ''' </summary>
  Public Sub New(pstrPrjNr As String, pstrURL As String, pbolReparatur As Boolean)
    InitializeComponent()
    _PrjNr = pstrPrjNr
    _URL = pstrURL
    _Reparatur = pbolReparatur
  End Sub

  Private Sub RefreshInfoText()
    ' Target of the Background-priority dispatcher calls. The call returns only after
    ' higher-priority layout and render work has run, so changes to the overlay are drawn before
    ' the UI thread is blocked.
    borWait.UpdateLayout()
  End Sub

  ''' <summary>
  ''' Runs the whole load synchronously on the UI thread. The overlay is made visible and flushed
  ''' first so its text is on screen while the rows are built.
  ''' </summary>
  Private Sub ResourcenZuordnung_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered
    With borWait
      .Visibility = Visibility.Visible
      txbInfoText.Text = " Bitte etwas Geduld, Zuordnungen Mitarbeiter, Fahrzeuge und Maschinen werden geladen... "
      ' CrossAppDomainDelegate serves here only as a parameterless delegate type for the
      ' dispatcher call.
      .Dispatcher.Invoke(New CrossAppDomainDelegate(AddressOf RefreshInfoText), System.Windows.Threading.DispatcherPriority.Background)
    End With
    ' Columns must be hidden before the data is loaded, because InitControls also narrows the
    ' window.
    InitControls()
    GetDataBauphasen()      'alle Bauphasen in ResourcenZuordnungItem speichern, pro Tag 1 Zeile
    Me.WindowState = WindowState.Normal
    With borWait
      .Visibility = Visibility.Collapsed
      .Dispatcher.Invoke(New CrossAppDomainDelegate(AddressOf RefreshInfoText), System.Windows.Threading.DispatcherPriority.Background)
    End With
  End Sub

  Private Sub ResourcenZuordnung_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
    Try

    Catch ex As Exception
      Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    Finally
    End Try
  End Sub

  Private Sub InitControls()
    Try
      'Projektdaten
      Dim prj As DataObjects.ProjektAuswahl = AppSettings.ProjektAuswahl.Find(Function(fc) fc.PrjNr = _PrjNr And fc.Reparatur = _Reparatur)
      If Not IsNothing(prj) Then
        txbPrjBezeichnung.Text = "Projekt: " & _PrjNr
        ' Search term and customer are appended only when they are non-empty. Example: "Projekt:
        ' 123 (Halle), Kunde: Meier".
        If prj.Suchbegriff.Length > 0 Then txbPrjBezeichnung.Text &= " (" & prj.Suchbegriff & ")"
        If prj.Kunde.Length > 0 Then txbPrjBezeichnung.Text &= ", Kunde: " & prj.Kunde
      End If

      'Ressourcen
      If AppSettings.Mitarbeiter.Count > 0 Then
        radgrdcolMitarbeiter.IsVisible = True
      Else
        radgrdcolMitarbeiter.IsVisible = False
        ' Each hidden column's width is subtracted from the window width, so the window shrinks by
        ' one column width for every empty resource list.
        Width -= radgrdcolMitarbeiter.Width.Value
      End If
      If AppSettings.Fahrzeuge.Count > 0 Then
        radgrdcolFahrzeuge.IsVisible = True
      Else
        radgrdcolFahrzeuge.IsVisible = False
        Width -= radgrdcolFahrzeuge.Width.Value
      End If
      If AppSettings.Maschinen.Count > 0 Then
        radgrdcolMaschinen.IsVisible = True
      Else
        radgrdcolMaschinen.IsVisible = False
        Width -= radgrdcolMaschinen.Width.Value
      End If

    Catch ex As Exception
      Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try

  End Sub

  ''' <summary>
  ''' Builds the grid rows, numbers them, loads the stored assignments and then selects a row.
  ''' Sorting comes before numbering, because navigation and scrolling assume ID minus one is the
  ''' row's list position.
  ''' </summary>
  Private Sub GetDataBauphasen()
    Dim Zaehler = 0
    Dim BphName As String = ""
    Dim listBphaseDistinct As New List(Of String)

    Try
      _ResourcenZuordnungItems = New List(Of ResourcenZuordnungItem)

      'alle Bauphasen in ResourcenZuordnungItem speichern, pro Tag 1 Zeile
      For Each Bauphase As CommonPlanBZP.DataObjects.Bauphase In AppSettings.ProjektÜbersichtBauphasen
        ' Only phases of this project that are not Fremdleistung produce rows. Each qualifying
        ' phase gets one row per working day from Beginn to Ende, both days included.
        If Bauphase.PrjNr = _PrjNr And Bauphase.Reparatur = _Reparatur And Bauphase.Fremdleistung = False Then
          Dim Day As Date = Bauphase.Beginn
          Do While Day <= Bauphase.Ende
            ' A day is a working day unless it is a Sunday, a Saturday in a phase without
            ' SamstagArbeit, or a day that IsFeiertag reports.
            Dim Arbeitstag As Boolean = True
            Dim Feiertagsname As String = ""

            'Sonntag
            If Weekday(Day, FirstDayOfWeek.Sunday) = vbSunday Then Arbeitstag = False
            'Samstag
            If Weekday(Day, FirstDayOfWeek.Sunday) = vbSaturday Then If Bauphase.SamstagArbeit = False Then Arbeitstag = False
            'Feiertag
            If CommonPlanBZP.Classes.PlanBZPData.IsFeiertag(Day, Feiertagsname) Then Arbeitstag = False
            If Arbeitstag = True Then
              ' Each row gets its own new lists. The employee list is filtered by the row's date,
              ' so rows on different dates can have employee lists of different lengths.
              Dim ResItemsMitarbeiter As List(Of ResItem) = GetNewMitarbeiterCollection(0, Day)
              Dim ResItemsFahrzeuge As List(Of ResItem) = GetNewFahrzeugCollection(0)
              Dim ResItemsMaschinen As List(Of ResItem) = GetNewMaschineCollection(0)
              ' ID 0 and IDParent 0 are placeholders. They are overwritten once the list has been
              ' sorted. DatumDisplay puts the weekday name above the date, for example "Montag"
              ' and then "03.06.24".
              _ResourcenZuordnungItems.Add(New ResourcenZuordnungItem With {.Datum = Day,
                                                                            .BZPGUID = Bauphase.URL,
                                                                            .DatumDisplay = DateTimeFunctions.GetWochentag(Day, False) & vbNewLine & Day.ToString("dd.MM.yy"),
                                                                            .Bauphase = Bauphase.Bezeichnung,
                                                                            .BauphaseZusatz = "",
                                                                            .Opacity = 1,
                                                                            .AnzahlMitarbeiter = 0,
                                                                            .ResItemsMitarbeiter = ResItemsMitarbeiter,
                                                                            .ResItemsFahrzeuge = ResItemsFahrzeuge,
                                                                            .ResItemsMaschinen = ResItemsMaschinen,
                                                                            .ID = 0})

            End If
            ' Advances one calendar day, so the loop also steps over the skipped non-working days.
            Day = DateAdd(DateInterval.Day, 1, Day)
          Loop
        End If
      Next

      'Liste sortieren
      _ResourcenZuordnungItems.Sort(AddressOf SortBauphasenDetail)

      'Wenn keine Daten, dann Abbruch
      If _ResourcenZuordnungItems.Count = 0 Then
        ' With no rows, the window is closed and the message is shown. The rest of the method
        ' still runs, on the empty list.
        Me.Close()
        MessageBox.Show("Diesem Projekt wurden noch keine Bauphasen zugeordnet.", "Info...", MessageBoxButton.OK, MessageBoxImage.Information)
      End If

      'fortlaufende Nummern vergeben
      For Each BPhase In _ResourcenZuordnungItems
        ' IDs run 1 to Count in sorted order.
        Zaehler += 1
        BPhase.ID = Zaehler
        'Tageszähler
        listBphaseDistinct.Add(BPhase.Bauphase)
        Dim tagesZaehler = 0
        For Each tZ In listBphaseDistinct
          If tZ = BPhase.Bauphase Then tagesZaehler = tagesZaehler + 1
        Next
        BPhase.BauphaseZusatz = BPhase.Bauphase & " (" & tagesZaehler.ToString & ". Tag)"

        'ResItems mit IDParent versehen 
        For Each Ressource In BPhase.ResItemsMitarbeiter
          ' Each resource entry now points back to its row's final ID.
          Ressource.IDParent = BPhase.ID
        Next
        For Each Ressource In BPhase.ResItemsFahrzeuge
          Ressource.IDParent = BPhase.ID
        Next
        For Each Ressource In BPhase.ResItemsMaschinen
          Ressource.IDParent = BPhase.ID
        Next
      Next

      Dim Reparatur As String = ""
      ' The stored assignments are loaded only after numbering, so SetZuordnungMFG ticks entries
      ' in lists whose IDParent values are already final.
      Dim dsProjektDaten = CommonPlanBZP.Classes.PlanBZPData.GetDataProjektDatenZeitraum(Reparatur, _PrjNr, _Reparatur, Date.MinValue, Date.MinValue, False, True)

      'Zuordnungen Mitarbeiter, Fahrzeuge und Maschinen einpflegen
      If dsProjektDaten.Tables(0).Rows.Count > 0 Then
        SetZuordnungMFG(dsProjektDaten)
      End If

      ' Binding happens after the assignments are applied, so the grid shows the loaded state
      ' right away.
      radgrdResourcen.ItemsSource = _ResourcenZuordnungItems

      'falls OK-Anweisung kam, den Cursor in Grid setzen
      SetBauphaseDefault()

    Catch ex As Exception
      Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    Finally
    End Try
  End Sub

  Private Sub SetBauphaseDefault()
    Try
      If Not IsNothing(_URL) Then
        Dim Zaehler = 0
        ' Zaehler tracks the position in the bound list, so the matching row can be scrolled into
        ' view by index. Only the first row of the matching phase is selected.
        For Each PageItem As ResourcenZuordnungItem In radgrdResourcen.ItemsSource
          If PageItem.BZPGUID = _URL Then
            radgrdResourcen.SelectedItem = PageItem
            radgrdResourcen.BringIndexIntoView(Zaehler)
            Exit For
          Else
            Zaehler += 1
          End If
        Next
      Else
        If _ResourcenZuordnungItems.Count > 0 Then
          radgrdResourcen.SelectedItem = _ResourcenZuordnungItems(0)
          radgrdResourcen.BringIndexIntoView(0)
        End If
      End If

    Catch ex As Exception
      Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try
  End Sub

  ''' <summary>
  ''' Applies the stored assignment rows to the grid rows. Column Typ decides the kind: 0 is an
  ''' employee, 1 a vehicle, 2 a machine, and any other value is ignored. A stored row whose date
  ''' and phase match no grid row, such as a day that was skipped, changes nothing.
  ''' </summary>
  Private Sub SetZuordnungMFG(pdsProjektDaten As DataSet)
    Try
      For Each row As DataRow In pdsProjektDaten.Tables(0).Rows
        Dim Datum As Date = CDate(row("Datum"))
        Dim URL As String = row("BZPGUID")
        For Each RessourcenItem In _ResourcenZuordnungItems
          ' Rows are matched by date and phase, so only the row of the phase on that date
          ' receives the assignment.
          If RessourcenItem.Datum = Datum AndAlso RessourcenItem.BZPGUID = URL Then
            Select Case CInt(row("Typ"))
              Case 0  'Mitarbeiter
                Dim strNummer As String = row("Nummer")
                ' A row with Nummer "9999" does not tick a named employee. It adds one to the
                ' row's AnzahlMitarbeiter, so three such rows on one day give a count of 3.
                If strNummer = "9999" Then
                  RessourcenItem.AnzahlMitarbeiter += 1
                Else
                  For Each Mitarbeiterzuordnung As ResItem In RessourcenItem.ResItemsMitarbeiter
                    ' Named employees are matched by Nummer. If that employee is not in the row's
                    ' list, nothing is ticked, for example because they left before that date.
                    If Mitarbeiterzuordnung.Nummer = strNummer Then
                      Mitarbeiterzuordnung.IsChecked = True
                      Exit For
                    End If
                  Next
                End If
              Case 1  'Fahrzeug
                Dim intFM_Index As Long = row("FM_Index")
                For Each Fahrzeugzuordnung As ResItem In RessourcenItem.ResItemsFahrzeuge
                  ' Vehicles and machines are matched by FM_Index. Only the first match is ticked.
                  If Fahrzeugzuordnung.FMIndex = intFM_Index Then
                    Fahrzeugzuordnung.IsChecked = True
                    Exit For
                  End If
                Next
              Case 2  'Maschine
                Dim intFM_Index As Long = row("FM_Index")
                For Each Maschinenzuordnung As ResItem In RessourcenItem.ResItemsMaschinen
                  If Maschinenzuordnung.FMIndex = intFM_Index Then
                    Maschinenzuordnung.IsChecked = True
                    Exit For
                  End If
                Next
            End Select
          End If
        Next
      Next

    Catch ex As Exception
      Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try

  End Sub

  ''' <summary>
  ''' Builds a new, all-unchecked employee list for one row. On an exception the error is shown and
  ''' the function returns Nothing.
  ''' </summary>
  Private Function GetNewMitarbeiterCollection(pintID As Integer, pdatStichtag As Date?) As List(Of ResItem)
    Try
      Dim MitarbeiterCollection As New List(Of ResItem)

      For Each Mitarbeiter As DataObjects.Mitarbeiter In AppSettings.Mitarbeiter
        If Not IsNothing(pdatStichtag) Then
          ' An employee is left out only when the date is later than DatumAustritt. Example: with
          ' DatumAustritt on 31.03, the employee is still listed on 31.03 and is missing from
          ' 01.04 on. Employees without an exit date are always listed.
          If Not IsNothing(Mitarbeiter.DatumAustritt) Then If pdatStichtag > Mitarbeiter.DatumAustritt Then Continue For
        End If
        MitarbeiterCollection.Add(New ResItem With {.IsChecked = False, .Bezeichnung = Mitarbeiter.Name1, .Nummer = Mitarbeiter.Nummer, .FMIndex = 0, .IDParent = pintID})
      Next

      Return MitarbeiterCollection

    Catch ex As Exception
      Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try
  End Function

  ''' <summary>
  ''' Builds a new, unchecked list of every vehicle in AppSettings, in that list's order. This order
  ''' is what the vehicle copy handler relies on when it matches entries by position.
  ''' </summary>
  Private Function GetNewFahrzeugCollection(pintID As Integer) As List(Of ResItem)
    Try
      Dim FahrzeugCollection As New List(Of ResItem)

      For Each Fahrzeug In AppSettings.Fahrzeuge
        FahrzeugCollection.Add(New ResItem With {.IsChecked = False, .Bezeichnung = Fahrzeug.Bezeichnung, .Nummer = Nothing, .FMIndex = Fahrzeug.FM_Index, .IDParent = pintID})
      Next

      Return FahrzeugCollection

    Catch ex As Exception
      Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try

  End Function

  ''' <summary>
  ''' Same as the vehicle list, built from AppSettings.Maschinen. The machine copy handler also
  ''' copies ticks by position.
  ''' </summary>
  Private Function GetNewMaschineCollection(pintID As Integer) As List(Of ResItem)
    Try
      Dim MaschineCollection As New List(Of ResItem)

      For Each Maschine In AppSettings.Maschinen
        MaschineCollection.Add(New ResItem With {.IsChecked = False, .Bezeichnung = Maschine.Bezeichnung, .Nummer = Nothing, .FMIndex = Maschine.FM_Index, .IDParent = pintID})
      Next

      Return MaschineCollection

    Catch ex As Exception
      Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try

  End Function

  ''' <summary>
  ''' Enables all four buttons and then disables them according to the selected row's ID. ID 1
  ''' disables First and Previous, and the last ID (equal to Count) disables Next and Last.
  ''' </summary>
  Private Sub SetStatusNavigationButtons()
    Try
      Dim Item As ResourcenZuordnungItem = radgrdResourcen.SelectedItem
      If IsNothing(Item) Then Exit Sub

      radbtnFirst.IsEnabled = True
      radbtnPrevious.IsEnabled = True
      radbtnNext.IsEnabled = True
      radbtnLast.IsEnabled = True
      ' With a single row, Case 1 matches, so only First and Previous are disabled.
      Select Case Item.ID
        Case 1
          radbtnFirst.IsEnabled = False
          radbtnPrevious.IsEnabled = False
        Case Is > 1
          If Item.ID = _ResourcenZuordnungItems.Count Then
            radbtnNext.IsEnabled = False
            radbtnLast.IsEnabled = False
          End If
      End Select

    Catch ex As Exception
      Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try

  End Sub

  ''' <summary>
  ''' Orders rows by date and then by phase name. Example: two phases on the same day appear
  ''' alphabetically, and an earlier day always comes first.
  ''' </summary>
  Private Function SortBauphasenDetail(item1 As ResourcenZuordnungItem, item2 As ResourcenZuordnungItem) As Integer
    Try
      Dim Ergebnis As Integer
      Ergebnis = item1.Datum.CompareTo(item2.Datum)
      If Ergebnis = 0 Then
        Ergebnis = item1.Bauphase.CompareTo(item2.Bauphase)
        If Ergebnis = 0 Then
        End If
      End If
      Return Ergebnis

    Catch ex As Exception
      Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try
  End Function

  '--------------------------------------------------------------------------------------
  'Mitarbeiterzuordnung
  '--------------------------------------------------------------------------------------
  Private Sub Event_radmnuMitarbeiterCopy_Click(sender As Object, e As RadRoutedEventArgs)
    Dim ResItems As New List(Of ResItem)
    Dim Bauphase As String = ""

    Me.Cursor = Cursors.Wait
    Try
      If TypeOf sender Is RadMenuItem Then
        Dim intTag As Integer = CInt(CType(sender, RadMenuItem).Tag)
        Select Case CType(sender, RadMenuItem).Name
          Case "radmnuMitarbeiterCopyBauphase", "radmnuMitarbeiterCopyProjekt"
            For Each ResItem In _ResourcenZuordnungItems
              If ResItem.ID = intTag Then
                Bauphase = ResItem.Bauphase
                ' If no row has the tag's ID, ResItems stays empty and each target row gets an
                ' unchecked list.
                ResItems = ResItem.ResItemsMitarbeiter
                Exit For
              End If
            Next

            For Each ResItem In _ResourcenZuordnungItems
              If ResItem.ID <> intTag Then
                If (CType(sender, RadMenuItem).Name = "radmnuMitarbeiterCopyBauphase" AndAlso ResItem.Bauphase = Bauphase) Or
                  (CType(sender, RadMenuItem).Name = "radmnuMitarbeiterCopyProjekt") Then

                  ' The unnamed count of a target row is cleared, because it receives named
                  ' employees instead.
                  ResItem.AnzahlMitarbeiter = 0

                  ' Each target gets a new list filtered by its own date, so source and target
                  ' never share entry objects.
                  Dim NewCollectionMitarbeiter As List(Of ResItem) = GetNewMitarbeiterCollection(ResItem.ID, ResItem.Datum)
                  'neue Auswahlstati einlesen
                  For i As Integer = 0 To ResItems.Count - 1
                    ' Selections are carried over by Nummer, not by list position.
                    If ResItems(i).IsChecked = True Then
                      Dim strNummer As String = ResItems(i).Nummer
                      Dim Ziel As ResItem = NewCollectionMitarbeiter.Find(Function(fc) fc.Nummer = strNummer)
                      If Not IsNothing(Ziel) Then Ziel.IsChecked = True
                    End If
                  Next
                  ResItem.ResItemsMitarbeiter = NewCollectionMitarbeiter
                End If
              End If
            Next
          Case "radmnuMitarbeiterSelectedAll", "radmnuMitarbeiterSelectedNothing"
            Dim optIsChecked As Boolean = True
            If CType(sender, RadMenuItem).Name = "radmnuMitarbeiterSelectedNothing" Then optIsChecked = False
            For Each ResItem In _ResourcenZuordnungItems
              If ResItem.ID = intTag Then
                For Each MitarbeiterItem In ResItem.ResItemsMitarbeiter
                  MitarbeiterItem.IsChecked = optIsChecked
                Next
                Exit For
              End If
            Next
        End Select
      End If
      ' Rebind makes the grid redraw the nested lists that were replaced or changed.
      radgrdResourcen.Rebind()

    Catch ex As Exception
      Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    Finally
      ' The Finally block restores the cursor even when an error dialog was shown.
      Me.Cursor = Nothing
    End Try
  End Sub


  '--------------------------------------------------------------------------------------
  'Fahrzeugzuordnung
  '--------------------------------------------------------------------------------------
  Private Sub Event_radmnuFahrzeugCopy_Click(sender As Object, e As RadRoutedEventArgs)
    Dim ResItems As New List(Of ResItem)
    Dim Bauphase As String = ""

    Me.Cursor = Cursors.Wait
    Try
      If TypeOf sender Is RadMenuItem Then
        Dim intTag As Integer = CInt(CType(sender, RadMenuItem).Tag)
        Select Case CType(sender, RadMenuItem).Name
          Case "radmnuFahrzeugCopyBauphase", "radmnuFahrzeugCopyProjekt"
            For Each ResItem In _ResourcenZuordnungItems
              If ResItem.ID = intTag Then
                Bauphase = ResItem.Bauphase
                ResItems = ResItem.ResItemsFahrzeuge
                Exit For
              End If
            Next

            For Each ResItem In _ResourcenZuordnungItems
              If ResItem.ID <> intTag Then
                If (CType(sender, RadMenuItem).Name = "radmnuFahrzeugCopyBauphase" AndAlso ResItem.Bauphase = Bauphase) Or
                  (CType(sender, RadMenuItem).Name = "radmnuFahrzeugCopyProjekt") Then

                  Dim NewCollectionFahrzeuge As List(Of ResItem) = GetNewFahrzeugCollection(ResItem.ID)

                  'neue Auswahlstati einlesen
                  For i As Integer = 0 To ResItems.Count - 1
                    If ResItems(i).IsChecked = True Then
                      ' Index i addresses the same vehicle in both lists, because neither list is
                      ' filtered.
                      NewCollectionFahrzeuge(i).IsChecked = True
                    End If
                  Next
                  ResItem.ResItemsFahrzeuge = NewCollectionFahrzeuge
                End If
              End If
            Next
          Case "radmnuFahrzeugSelectedAll", "radmnuFahrzeugSelectedNothing"
            Dim optIsChecked As Boolean = True
            If CType(sender, RadMenuItem).Name = "radmnuFahrzeugSelectedNothing" Then optIsChecked = False
            For Each ResItem In _ResourcenZuordnungItems
              If ResItem.ID = intTag Then
                For Each FahrzeugItem In ResItem.ResItemsFahrzeuge
                  FahrzeugItem.IsChecked = optIsChecked
                Next
                Exit For
              End If
            Next
        End Select
      End If
      radgrdResourcen.Rebind()

    Catch ex As Exception
      Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    Finally
      Me.Cursor = Nothing
    End Try
  End Sub


  '--------------------------------------------------------------------------------------
  'Maschinenzuordnung
  '--------------------------------------------------------------------------------------
  Private Sub Event_radmnuMaschineCopy_Click(sender As Object, e As RadRoutedEventArgs)
    Dim ResItems As New List(Of ResItem)
    Dim Bauphase As String = ""

    Me.Cursor = Cursors.Wait
    Try
      If TypeOf sender Is RadMenuItem Then
        Dim intTag As Integer = CInt(CType(sender, RadMenuItem).Tag)
        Select Case CType(sender, RadMenuItem).Name
          Case "radmnuMaschineCopyBauphase", "radmnuMaschineCopyProjekt"
            For Each ResItem In _ResourcenZuordnungItems
              If ResItem.ID = intTag Then
                Bauphase = ResItem.Bauphase
                ResItems = ResItem.ResItemsMaschinen
                Exit For
              End If
            Next

            For Each ResItem In _ResourcenZuordnungItems
              If ResItem.ID <> intTag Then
                If (CType(sender, RadMenuItem).Name = "radmnuMaschineCopyBauphase" AndAlso ResItem.Bauphase = Bauphase) Or
                  (CType(sender, RadMenuItem).Name = "radmnuMaschineCopyProjekt") Then

                  Dim NewCollectionMaschinen As List(Of ResItem) = GetNewMaschineCollection(ResItem.ID)

                  'neue Auswahlstati einlesen
                  For i As Integer = 0 To ResItems.Count - 1
                    If ResItems(i).IsChecked = True Then
                      ' Same position-based transfer as for vehicles.
                      NewCollectionMaschinen(i).IsChecked = True
                    End If
                  Next
                  ResItem.ResItemsMaschinen = NewCollectionMaschinen
                End If
              End If
            Next
          Case "radmnuMaschineSelectedAll", "radmnuMaschineSelectedNothing"
            Dim optIsChecked As Boolean = True
            If CType(sender, RadMenuItem).Name = "radmnuMaschineSelectedNothing" Then optIsChecked = False
            For Each ResItem In _ResourcenZuordnungItems
              If ResItem.ID = intTag Then
                For Each MaschineItem In ResItem.ResItemsMaschinen
                  MaschineItem.IsChecked = optIsChecked
                Next
                Exit For
              End If
            Next
        End Select
      End If
      radgrdResourcen.Rebind()

    Catch ex As Exception
      Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    Finally
      Me.Cursor = Nothing
    End Try
  End Sub


  '--------------------------------------------------------------------------------------
  'Menüleiste
  '--------------------------------------------------------------------------------------

  Private Sub Event_radbtnSkip_Click(sender As Object, e As RoutedEventArgs) Handles radbtnFirst.Click, radbtnLast.Click, radbtnNext.Click, radbtnPrevious.Click
    Try
      Me.Cursor = Cursors.Wait
      Dim Items As List(Of ResourcenZuordnungItem) = radgrdResourcen.ItemsSource
      ' Leaving here still runs the Finally block, so the wait cursor is reset.
      If CType(radgrdResourcen.ItemsSource, List(Of ResourcenZuordnungItem)).Count = 0 Then Exit Sub

      Dim ResItem As ResourcenZuordnungItem
      If IsNothing(radgrdResourcen.SelectedItem) Then
        ResItem = Items(0)
      Else
        ResItem = CType(radgrdResourcen.SelectedItem, ResourcenZuordnungItem)
      End If

      Dim intID As Integer = ResItem.ID
      If sender Is radbtnFirst Then
        intID = 1
      ElseIf sender Is radbtnPrevious Then
        ' Previous stops at 1. Next stops at the last row's ID, which equals Count because IDs run
        ' 1 to Count.
        If intID > 1 Then intID -= 1
      ElseIf sender Is radbtnNext Then
        If intID < Items(Items.Count - 1).ID Then intID += 1
      ElseIf sender Is radbtnLast Then
        intID = Items(Items.Count - 1).ID
      End If

      For Each Item In _ResourcenZuordnungItems
        If Item.ID = intID Then
          radgrdResourcen.SelectedItem = Item
          radgrdResourcen.BringIndexIntoView(intID - 1)
          Exit For
        End If
      Next

    Catch ex As Exception
      Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    Finally
      Me.Cursor = Nothing
    End Try
  End Sub

  ''' <summary>
  ''' OK shows the overlay, saves every row through SetDataResourcen, sets Cancel to False and
  ''' closes. Abbrechen only sets Cancel to True and closes.
  ''' </summary>
  Private Sub Event_btnCancelOK_Click(sender As Object, e As RoutedEventArgs) Handles radbtnAbbrechen.Click, radbtnOK.Click
    Try
      If sender Is radbtnOK Then
        'Bauphasen übernehmen
        With borWait
          .Visibility = Visibility.Visible
          txbInfoText.Text = " Bitte etwas Geduld, Zuordnungen Mitarbeiter, Fahrzeuge und Maschinen werden gespeichert... "
          .Dispatcher.Invoke(New CrossAppDomainDelegate(AddressOf RefreshInfoText), System.Windows.Threading.DispatcherPriority.Background)
        End With

        'Datenbankoperation
        BZPData.ProjektData.SetDataResourcen(_PrjNr, _ResourcenZuordnungItems, _Reparatur)

        With borWait
          .Visibility = Visibility.Collapsed
          .Dispatcher.Invoke(New CrossAppDomainDelegate(AddressOf RefreshInfoText), System.Windows.Threading.DispatcherPriority.Background)
        End With
        _Cancel = False
      ElseIf sender Is radbtnAbbrechen Then
        _Cancel = True
      End If
      Me.Close()

    Catch ex As Exception
      Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try
  End Sub

  Private Sub radgrdResourcen_SelectionChanged(sender As Object, e As SelectionChangeEventArgs) Handles radgrdResourcen.SelectionChanged
    ' Keeps the navigation buttons in step with every selection change, including those made by
    ' code.
    SetStatusNavigationButtons()
  End Sub

  ''' <summary>
  ''' The Tag holds the row ID. If named employees are ticked and a count above 0 is entered, the
  ''' user must confirm. On Cancel the count is reset to 0, which raises this event again with value
  ''' 0, and the prompt is skipped because the value is not above 0.
  ''' </summary>
  Private Sub Event_radnumAnzahlMitarbeiter_ValueChanged(sender As Object, e As RadRangeBaseValueChangedEventArgs)
    Try
      If TypeOf sender Is RadNumericUpDown Then
        'Mitarbeiteranzahl überprüfen
        Dim intID As Integer = CInt(CType(sender, RadNumericUpDown).Tag)
        For Each ResItem In _ResourcenZuordnungItems
          If ResItem.ID = intID Then
            Dim MACount As Integer = 0
            For Each MitarbeiterItem In ResItem.ResItemsMitarbeiter
              ' Counts the ticked named employees only for the message. Example: 2 ticked
              ' employees give "2 Mitarbeiter zugeordnet".
              If MitarbeiterItem.IsChecked Then MACount += 1
            Next
            If MACount > 0 Then
              If CType(sender, RadNumericUpDown).Value > 0 Then
                If MessageBox.Show("Hinweis: Sie haben am: " & ResItem.Datum.ToString("dd.MM.yy") & "..." & vbNewLine &
                                   MACount.ToString & " Mitarbeiter zugeordnet." & vbNewLine &
                                   "Durch diese Aktion werden diese Zuordnungen gelöscht.",
                                   "Prüfe Mitarbeiterzuordnungen...", MessageBoxButton.OKCancel, MessageBoxImage.Information) <> MessageBoxResult.OK Then
                  CType(sender, RadNumericUpDown).Value = 0
                Else
                  ' On OK the named selection is replaced by an empty employee list for the row's
                  ' date. The number just entered is kept.
                  ResItem.ResItemsMitarbeiter = GetNewMitarbeiterCollection(ResItem.ID, ResItem.Datum)
                  radgrdResourcen.Rebind()
                End If
              End If
            End If
            Exit For
          End If
        Next
      End If

    Catch ex As Exception
      Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try
  End Sub

  Private Sub Event_radgrdMitarbeiter_LostFocus(sender As Object, e As RoutedEventArgs)
  End Sub

#Region "AnzahlMitarbeiter"
  ''' <summary>
  ''' Counterpart to the count field. When an employee checkbox of a row loses focus, the row's
  ''' unnamed count is cleared. This way a row does not keep both named employees and a count. The
  ''' checkbox Tag holds the row ID.
  ''' </summary>
  Private Sub Event_radchkMitarbeiter_LostFocus(sender As Object, e As RoutedEventArgs)
    'Mitarbeiteranzahl auf 0 setzen
    Try
      If TypeOf sender Is System.Windows.Controls.CheckBox Then
        Dim intID As Integer = CInt(CType(sender, System.Windows.Controls.CheckBox).Tag)
        For Each ResItem In _ResourcenZuordnungItems
          If ResItem.ID = intID Then
            If ResItem.AnzahlMitarbeiter > 0 Then
              ResItem.AnzahlMitarbeiter = 0
              ' Rebind runs only when the count actually changed.
              radgrdResourcen.Rebind()
              Exit For
            End If
          End If
        Next
      End If
    Catch ex As Exception
      Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try

  End Sub
#End Region

End Class
