' Main window of a daily planning board that shows one tile per project for a selected day,
' listing the assigned employees in one column and the vehicles and machines in another. On load
' it upgrades the user settings, checks the configured server path and the SQL Server connection,
' reads command-line parameters, loads the reference lists, and then builds the tile view. The
' selected day lives in AppSettings.SelectedDate and is changed by the command line, the calendar,
' the menu and a one-minute timer. Every such change follows the same order:
' GetDataForTagesplanung reloads the data, SetDataTagesplanung rebuilds the whole tile view, and
' SetDatumInfoText updates the caption. Menu handlers write display options to My.Settings and
' save them at once, so they are kept across restarts.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Threading
Imports Telerik.Windows
Imports Telerik.Windows.Controls
Imports Common.VB.Classes
Imports Common.VB.Data.Entities
Imports Common.VB.Dialogs
Imports DataObjects

Public Class MainWindow
  ''' <summary>
  ''' Created in SetTimer; it ticks once per minute, and Event_dispTimer_Tick counts those ticks
  ''' down to a data refresh.
  ''' </summary>
  Private _dispTimer As DispatcherTimer
  ''' <summary>
  ''' Number of one-minute ticks between automatic reloads, and the number shown in the countdown
  ''' text.
  ''' </summary>
  Private _intRefreshIntervall As Integer = 5 'Minuten
  ''' <summary>
  ''' Prefix of the countdown text; the minute count and the word "Minuten" are appended to it.
  ''' </summary>
  Private Const _DefTextAktualisierung As String = "nächste Aktualisierung in "

  Public Sub New()

    Try
      ' The theme is set before InitializeComponent so that the controls created from XAML use it.
      StyleManager.ApplicationTheme = New Telerik.Windows.Controls.Office_SilverTheme
      InitializeComponent()

      InitLogging()

    Catch ex As System.Exception
      ' A failure while building the window is shown to the user and then ends the application,
      ' because the window would be unusable.
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)


      Application.Current.Shutdown()

    End Try

  End Sub

  Private Sub InitLogging()
    'Logging initialisieren

  End Sub

  ''' <summary>
  ''' The order of steps matters. Settings come first. The command line sets SelectedDate and
  ''' BauleiterNummer, which InitControls reads. InitControls loads the employee and
  ''' standard-project lists, which the tile building in SetDataTagesplanung uses. The data must be
  ''' loaded before it can be shown.
  ''' </summary>
  Private Sub Event_MainWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded

    Try
      Logging.Logger.WriteEntry("> MainWindow loaded", TraceEventType.Verbose, "")

      'enthält die app.Config schon Daten, oder muss die settings-Klasse mit weiteren Daten gefüllt werden?
      CheckUpgrade()

      'initiales FÜllen von App-Daten und Konfigurationsparametern
      If Not GetAppSettings() Then
        ' Without a valid data path and SQL connection no data can be loaded, so the application
        ' ends; GetAppSettings has already shown the reason.
        Application.Current.Shutdown()
        Exit Sub
      End If

      'initiales Füllen von Übergabeparametern von der Kommandozeille -  entweder zur Initialisierung oder von einer Nachbarapp (Copy2Clipboard)
      GetCommandLineArgs()

      'Steuerelemente initialisieren
      InitControls()

      'Daten für die Tagesplanung laden
      GetDataForTagesplanung()

      'Daten an das Control übergeben
      SetDataTagesplanung()

    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)


    End Try
  End Sub


  ''' <summary>
  ''' The Upgrade pattern of ApplicationSettingsBase copies the user settings from the previous
  ''' application version. It runs only while UpgradeNewRelease is True, and clearing and saving the
  ''' flag stops it from copying again on later starts.
  ''' </summary>
  Private Sub CheckUpgrade()

    Try
      'überprüfen, ob Settings schon vorhanden sind
      With My.Settings
        If .UpgradeNewRelease = True Then
          .Upgrade()
          .UpgradeNewRelease = False
          .Save()
        End If
      End With

    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

    End Try


  End Sub

  ''' <summary>
  ''' Resets the date to today and the site-manager filter to empty, then scans every argument. The
  ''' argument list includes the program path, which matches neither key. A later matching argument
  ''' overrides an earlier one.
  ''' </summary>
  Private Function GetCommandLineArgs() As Boolean
    Try
      'mögliche Übergabeparameter innerhalb der Datei startfile.cmd:
      ' DateStart=dd.mm.yyyy           = Datum Tagesplanung wird übergeben 
      ' BauleiterNummer=Namenskürzel   = der Bauleiter, für den die Infoboard-Anzeige erfolgen soll (Ansichtsfilter)

      Dim arrArgs() As String = Environment.GetCommandLineArgs()

      Dim strValue As String
      Dim blnParse As Boolean

      ' SelectedDate is set as a dd.MM.yyyy string here, so the calendar and caption show today
      ' when no valid DateStart is passed.
      AppSettings.SelectedDate = DateTime.Today.ToString("dd.MM.yyyy")
      AppSettings.BauleiterNummer = String.Empty

      'das Array durchlaufen und erwartete Parameter suchen
      'mögliche Schlüsselparameter aufzählen
      For Each strArg In arrArgs

        ' Select Case True runs the first case whose condition is true. The key match is
        ' case-insensitive and may appear anywhere in the argument, for example "datestart=" or
        ' "/DateStart=".
        Select Case True
          Case strArg.ToUpper.Contains("DateStart".ToUpper + "=")
            Dim newSelectedDate As Date
            ' The value is everything after the first "=". DateTime.TryParse uses the current
            ' culture, and an unparsable value leaves today's date in place.
            blnParse = DateTime.TryParse(strArg.Substring(strArg.IndexOf("=") + 1), newSelectedDate)
            If blnParse Then AppSettings.SelectedDate = newSelectedDate.ToString("dd.MM.yyyy")

          Case strArg.ToUpper.Contains("BauleiterNummer".ToUpper + "=")
            strValue = strArg.Substring(strArg.IndexOf("=") + 1)
            ' An empty or blank value after "=" is ignored, so the filter stays empty.
            If Not String.IsNullOrWhiteSpace(strValue) Then AppSettings.BauleiterNummer = strValue

        End Select

      Next

    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

    End Try
  End Function

  ''' <summary>
  ''' Both lists are loaded for the current AppSettings.SelectedDate, as PlanData uses it.
  ''' SetDataTagesplanung must be called afterwards to show them.
  ''' </summary>
  Private Sub GetDataForTagesplanung()

    Try
      Me.Cursor = Cursors.Wait

      AppSettings.Projektdaten = PlanData.GetDataProjekteTagesplanung()

      AppSettings.Projekte = PlanData.GetDataProjekte()

      Me.Cursor = Nothing

    Catch ex As Exception
      ' The wait cursor is reset on failure as well, so the window is not left showing it.
      Me.Cursor = Nothing
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

    End Try
  End Sub

  ''' <summary>
  ''' Rebuilds the entire tile view from AppSettings.Projekte and AppSettings.Projektdaten. It
  ''' creates a new RadTileView, one tile per project, and at the end replaces whatever
  ''' LayoutRootTileView contained.
  ''' </summary>
  Private Sub SetDataTagesplanung()
    'Daten in das RadTileView stellen

    Try
      Me.Cursor = Cursors.Wait

      'Anzahl Spalten berechnen
      Dim intColumns As Integer = Fix((LayoutRootTileView.ActualWidth) / My.Settings.ProjektWidth)
      If intColumns > AppSettings.Projekte.Count Then intColumns = AppSettings.Projekte.Count
      If intColumns = 0 Then intColumns = 1

      ' Rows are the projects divided by the columns, rounded up. For example, 10 projects in 4
      ' columns give 2.5 and then 3 rows. An empty list counts as one row so that the height
      ' division below stays valid.
      Dim intRows As Single = 0
      If AppSettings.Projekte.Count = 0 Then
        intRows = 1
      Else
        intRows = AppSettings.Projekte.Count / intColumns
        If intRows > 1 AndAlso intRows Mod 1 > 0 Then intRows = Fix(intRows) + 1
      End If

      ' The available height is shared evenly between the rows, and each profile then enforces its
      ' own minimum row height. A taller result makes the view larger than the window.
      Dim dblRowHeight As Double = LayoutRootTileView.ActualHeight / intRows

      Select Case My.Settings.ProfilSelected
        Case 1
          If dblRowHeight < My.Settings.ProjektHeightProfil1 Then dblRowHeight = My.Settings.ProjektHeightProfil1
        Case 2
          If dblRowHeight < My.Settings.ProjektHeightProfil2 Then dblRowHeight = My.Settings.ProjektHeightProfil2
        Case 3
          If dblRowHeight < My.Settings.ProjektHeightProfil3 Then dblRowHeight = My.Settings.ProjektHeightProfil3
      End Select

      Dim radTile As New RadTileView With {.FontSize = 15,
                                           .MinimizedColumnWidth = New GridLength(300),
                                           .MinimizedRowHeight = New GridLength(200),
                                           .ColumnsCount = intColumns,
                                           .RowHeight = New GridLength(dblRowHeight)}

      ' The ProjektSpacing setting becomes the padding of every tile. The spacing slider changes
      ' it.
      Dim stlTileItem As New Style With {.TargetType = GetType(RadTileViewItem)}
      stlTileItem.Setters.Add(New Setter(RadTileViewItem.PaddingProperty, New Thickness(My.Settings.ProjektSpacing)))
      radTile.ItemContainerStyle = stlTileItem

      ' Tiles are ordered by start time and then by project number. The project with number
      ' 99999999, which is labelled "Standardprojekte" below, is then moved to the front.
      AppSettings.Projekte = AppSettings.Projekte.OrderBy(Function(f) f.PrjStart).ThenBy(Function(f) f.PrjNr).ToList
      Dim StandardProjekt As DataObjectProjekt = AppSettings.Projekte.Find(Function(fp) fp.PrjNr = "99999999")
      If Not IsNothing(StandardProjekt) Then
        AppSettings.Projekte.Remove(StandardProjekt)
        AppSettings.Projekte.Insert(0, StandardProjekt)
      End If

      For Each objPrj In AppSettings.Projekte
        ' When the Standardprojekte setting is off, the standard project gets no tile; all other
        ' projects do.
        If objPrj.PrjNr = "99999999" And (My.Settings.Standardprojekte = False) Then
          'Standardprojekt nur Anzeigen, wenn dies angefordert wurde
        Else
          Dim myRADCI As New RadTileViewItem
          With myRADCI
            Dim gridHeader As New Grid
            ' Profile 3 collapses the first header row to height 0, which hides the
            ' ZusatzInfoboard text that sits there. The other profiles give that text 20 pixels.
            If My.Settings.ProfilSelected = 3 Then
              gridHeader.Height = 25
              gridHeader.RowDefinitions.Add(New RowDefinition With {.Height = New GridLength(0)})
              gridHeader.RowDefinitions.Add(New RowDefinition With {.Height = New GridLength(25)})
            Else
              gridHeader.Height = 45
              gridHeader.RowDefinitions.Add(New RowDefinition With {.Height = New GridLength(20)})
              gridHeader.RowDefinitions.Add(New RowDefinition With {.Height = New GridLength(25)})
            End If

            Dim strDateTime = String.Empty
            ' A start time is shown only when it is not midnight. A start of 7:05 gives " 07:05 ",
            ' and a project with no start time shows no time.
            Dim intHour As Integer = DatePart(DateInterval.Hour, objPrj.PrjStart.GetValueOrDefault)
            Dim intMinute As Integer = DatePart(DateInterval.Minute, objPrj.PrjStart.GetValueOrDefault)

            If (intHour > 0) Or (intMinute > 0) Then
              strDateTime = " " & intHour.ToString("00") & ":" & intMinute.ToString("00") & " "
            End If

            Dim tbxInfo = New TextBlock With {.Text = objPrj.ZusatzInfoboard, .Foreground = New SolidColorBrush(Colors.White)}
            Dim tbxHeaderPrjNrSuchbegriff As New TextBlock With {.Text = objPrj.PrjNr & " " & "(" & objPrj.Suchbegriff & ")",
                                                                 .Margin = New Thickness(2, 0, 0, 0)}
            Dim stpTimeAndPrjNr As New StackPanel() With {.Orientation = Orientation.Horizontal, .Margin = New Thickness(0, 2, 0, 2)}
            Dim tbxHeadertime As New TextBlock With {.Text = strDateTime, .Background = New SolidColorBrush(Colors.White), .Foreground = New SolidColorBrush(Colors.Navy)}

            stpTimeAndPrjNr.Children.Add(tbxHeadertime)
            stpTimeAndPrjNr.Children.Add(tbxHeaderPrjNrSuchbegriff)

            If objPrj.PrjNr = "99999999" Then
              tbxHeaderPrjNrSuchbegriff.Text = "Standardprojekte"
              tbxHeaderPrjNrSuchbegriff.FontWeight = FontWeights.Bold
            End If
            Grid.SetRow(tbxInfo, 0)
            Grid.SetRow(stpTimeAndPrjNr, 1)

            gridHeader.Children.Add(tbxInfo)
            gridHeader.Children.Add(stpTimeAndPrjNr)

            ' When address display is on and the project has an address, a third header row of 25
            ' pixels is added and the header height grows to match.
            If My.Settings.AdresseAnzeigen > 0 AndAlso objPrj.Adresse <> String.Empty Then
              gridHeader.RowDefinitions.Add(New RowDefinition With {.Height = New GridLength(25)})
              gridHeader.Height += 25
              Dim tbxAdresse As New TextBlock With {.Text = objPrj.Adresse, .FontSize = 12, .Foreground = New SolidColorBrush(Colors.White)}
              Grid.SetRow(tbxAdresse, 2)
              gridHeader.Children.Add(tbxAdresse)
            End If
            .Header = gridHeader

            Dim myProjektDaten As New Grid
            myProjektDaten.ColumnDefinitions.Add(New ColumnDefinition)
            myProjektDaten.ColumnDefinitions.Add(New ColumnDefinition)

            'Mitarbeiter
            Dim intLfdN = 0
            ' The standard project's list gets a white background so that it stands out from the
            ' window background.
            Dim radlistMA As New RadListBox With
              {
                .Background = IIf(objPrj.PrjNr = "99999999", New SolidColorBrush(Colors.White), Me.Background),
                .Margin = New Thickness(0, -1, 0, 0),
                .FontSize = 13
              }
            Dim items = radlistMA.Items
            items.Clear()

            ' Employees are the entries of type 0 with the same project number and the same
            ' Reparatur value as the tile's project.
            Dim projektDatenAddLst = AppSettings.Projektdaten.FindAll(Function(f) f.PrjNr = objPrj.PrjNr And f.Reparatur = objPrj.Reparatur And f.Typ = 0)
            projektDatenAddLst.Sort(AddressOf DataObjectProjektdaten.SortProjektdatenByBauleiterAndName)
            ' The count in this heading includes site managers even when they are hidden below, so
            ' it can be larger than the number of listed entries.
            items.Add(New RadListBoxItem With {
                        .Content = IIf(projektDatenAddLst.Count = 0, " keine ", projektDatenAddLst.Count.ToString) + " Mitarbeiter:",
                        .FontWeight = FontWeights.Bold
                      })

            For Each ma As DataObjectProjektdaten In projektDatenAddLst
              ' Site-manager entries are skipped unless BauleiterAnzeigen is on. Only listed
              ' entries advance the running number.
              If My.Settings.BauleiterAnzeigen = True OrElse ma.BL = False Then

                intLfdN += 1
                Dim intTime = 0 'Ganztags
                Dim strText = intLfdN.ToString & ". " & ma.Bezeichnung
                ' Morning only gives 1, afternoon only gives 2, and both or neither count as full
                ' day (0). The value selects the background brush, which matches the legend
                ' colours set in InitControls.
                If ma.VM AndAlso Not ma.NM Then
                  intTime = 1 'Vormittag
                ElseIf Not ma.VM AndAlso ma.NM Then
                  intTime = 2 'Nachmittag
                End If

                Dim spsText = New StackPanel() With {.Orientation = Orientation.Horizontal}
                Dim strImgPfad As String = "/WinPlanerInfoboard;component/Graphics/worker_32.png"
                Dim uriImgPathKind As UriKind = New UriKind
                uriImgPathKind = UriKind.Relative
                Dim imgWorker As New Image
                ' Only profile 1 shows large images, and it uses the employee's own picture when
                ' GetBildPfad finds a path to an existing file. Otherwise the packaged worker icon
                ' is used through a relative pack URI.
                If My.Settings.ProfilSelected = 1 Then
                  imgWorker.Height = 48 : imgWorker.Width = 48
                  Dim strPfad = Me.GetBildPfad(ma.Nummer)
                  If strPfad <> String.Empty AndAlso IO.File.Exists(strPfad) Then
                    strImgPfad = strPfad
                    uriImgPathKind = UriKind.Absolute
                  End If
                Else
                  imgWorker.Height = 20 : imgWorker.Width = 20
                End If
                imgWorker.Stretch = Stretch.Fill
                imgWorker.Source = New BitmapImage(New Uri(strImgPfad, uriImgPathKind))
                spsText.Children.Add(imgWorker)

                Dim dblFont As Double = 14
                Dim fntWeight As FontWeight
                ' The first matching case wins, so an entry flagged both BL and TL gets the
                ' site-manager style (bold, 18). TL gets bold 16, and all others get normal 14.
                Select Case True
                  Case ma.BL
                    fntWeight = FontWeights.Bold
                    dblFont = 18
                  Case ma.TL
                    dblFont = 16
                    fntWeight = FontWeights.Bold
                  Case Else
                    fntWeight = FontWeights.Normal
                End Select
                spsText.Children.Add(New TextBlock With {.Text = strText, .Margin = New Thickness(5, 0, 0, 0), .FontWeight = fntWeight, .FontSize = dblFont})

                Dim rlbit = New RadListBoxItem()
                Select Case intTime
                  Case 0 : rlbit.Background = Settings.scbDauerGT
                  Case 1 : rlbit.Background = Settings.scbDauerVM
                  Case 2 : rlbit.Background = Settings.scbDauerNM
                End Select

                rlbit.Content = spsText
                items.Add(rlbit)
              End If
            Next
            Grid.SetColumn(radlistMA, 0)
            myProjektDaten.Children.Add(radlistMA)

            intLfdN = 0
            'Fahrzeuge und Geräte 
            Dim radlistFzMa As New RadListBox With
              {
                .Background = IIf(objPrj.PrjNr = "99999999", New SolidColorBrush(Colors.White), Me.Background),
                .Margin = New Thickness(0, -1, 0, 0),
                .FontSize = 13
              }
            Dim itemsFahrzeuge = radlistFzMa.Items
            itemsFahrzeuge.Clear()
            itemsFahrzeuge.Add(New RadListBoxItem With {.Content = " Fahrzeuge, Geräte:", .FontWeight = FontWeights.Bold})

            ' Vehicles (type 1) are matched on the project number and type only. Numbering
            ' continues into the machines below, because both share one list and intLfdN is not
            ' reset between them.
            Dim FahrzeugeLst = AppSettings.Projektdaten.FindAll(Function(f) f.PrjNr = objPrj.PrjNr And f.Typ = 1)
            For Each ma As DataObjectProjektdaten In FahrzeugeLst
              intLfdN += 1
              Dim strText = intLfdN.ToString & ". " & ma.Bezeichnung
              Dim intTime = 0
              If ma.VM AndAlso Not ma.NM Then
                intTime = 1
              ElseIf Not ma.VM AndAlso ma.NM Then
                intTime = 2
              End If

              ' On the standard project, each vehicle gets the name of its standard-project entry,
              ' looked up by StdPrjIndex in the list loaded by InitControls.
              If objPrj.PrjNr = "99999999" Then

                Dim stdPrjAus As DataObjectProjektStandard = AppSettings.ProjektListStandard.Find(Function(fnd) fnd.StdPrjIndex = ma.StdPrjIndex)
                If Not IsNothing(stdPrjAus) Then strText &= " (" & stdPrjAus.Bezeichnung & ")"
              End If


              Dim spsText = New StackPanel() With {.Orientation = Orientation.Horizontal}
              Dim imgVehicle = New Image() With {.Height = 32, .Width = 32}
              Dim strImgPfad As String = "/WinPlanerInfoboard;component/Graphics/vehicle_32.png"
              imgVehicle.Stretch = Stretch.Uniform
              imgVehicle.Source = New BitmapImage(New Uri(strImgPfad, UriKind.Relative))
              spsText.Children.Add(imgVehicle)
              spsText.Children.Add(New TextBlock With {.Text = strText, .Margin = New Thickness(5, 0, 0, 0)})
              Dim rlbit = New RadListBoxItem()
              Select Case intTime
                Case 0 : rlbit.Background = Settings.scbDauerGT
                Case 1 : rlbit.Background = Settings.scbDauerVM
                Case 2 : rlbit.Background = Settings.scbDauerNM
              End Select

              rlbit.Content = spsText
              itemsFahrzeuge.Add(rlbit)
            Next


            ' Machines (type 2) follow the same rules as the vehicles above but use the excavator
            ' icon.
            Dim MaschinenLst = AppSettings.Projektdaten.FindAll(Function(f) f.PrjNr = objPrj.PrjNr And f.Typ = 2)
            For Each ma As DataObjectProjektdaten In MaschinenLst
              intLfdN += 1
              Dim strText = intLfdN.ToString & ". " & ma.Bezeichnung
              Dim intTime = 0
              If ma.VM AndAlso Not ma.NM Then
                intTime = 1
              ElseIf Not ma.VM AndAlso ma.NM Then
                intTime = 2
              End If


              If objPrj.PrjNr = "99999999" Then

                Dim stdPrjAus As DataObjectProjektStandard = AppSettings.ProjektListStandard.Find(Function(fnd) fnd.StdPrjIndex = ma.StdPrjIndex)
                If Not IsNothing(stdPrjAus) Then strText &= " (" & stdPrjAus.Bezeichnung & ")"
              End If

              Dim spsText = New StackPanel() With {.Orientation = Orientation.Horizontal}
              Dim imgVehicle = New Image() With {.Height = 32, .Width = 32}
              Dim strImgPfad As String = "/WinPlanerInfoboard;component/Graphics/excavator_32.png"
              imgVehicle.Stretch = Stretch.Uniform
              imgVehicle.Source = New BitmapImage(New Uri(strImgPfad, UriKind.Relative))
              spsText.Children.Add(imgVehicle)
              spsText.Children.Add(New TextBlock With {.Text = strText, .Margin = New Thickness(5, 0, 0, 0)})
              Dim rlbit = New RadListBoxItem()
              Select Case intTime
                Case 0 : rlbit.Background = Settings.scbDauerGT
                Case 1 : rlbit.Background = Settings.scbDauerVM
                Case 2 : rlbit.Background = Settings.scbDauerNM
              End Select

              rlbit.Content = spsText
              itemsFahrzeuge.Add(rlbit)
            Next
            Grid.SetColumn(radlistFzMa, 1)
            myProjektDaten.Children.Add(radlistFzMa)

            ' With no vehicles and no machines, the second column gets width 0, so the employee
            ' list fills the whole tile.
            If FahrzeugeLst.Count = 0 And MaschinenLst.Count = 0 Then
              'Fahrzeug/Masch-Spalte nicht benötigt, wenn es eine RadListbox gibt, deren Breite 0 ist
              myProjektDaten.ColumnDefinitions.Item(1).Width = New GridLength(0)
            End If


            .Content = myProjektDaten
          End With
          radTile.Items.Add(myRADCI)
        End If
      Next
      ' The previous tile view is removed first, so each call leaves exactly one RadTileView in
      ' the layout root.
      With LayoutRootTileView.Children
        .Clear()
        .Add(radTile)
      End With

      Me.Cursor = Nothing

    Catch ex As Exception
      Me.Cursor = Nothing
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try

  End Sub

  ''' <summary>
  ''' Looks up the employee by Nummer in AppSettings.Mitarbeiter, which InitControls fills. Returns
  ''' the stored picture path, or an empty string when no employee matches.
  ''' </summary>
  Private Function GetBildPfad(ByVal pstrNummer As String) As String

    Try
      Dim objMA = AppSettings.Mitarbeiter.Find(Function(fnd) fnd.Nummer = pstrNummer)
      If Not IsNothing(objMA) Then
        Return objMA.BildPfad
      End If
      Return String.Empty

    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try
  End Function

  ''' <summary>
  ''' Validates the configuration in a fixed order and returns False at the first failure after
  ''' showing a message. The failures are a missing server path, a missing calsavex.ini, a non-SQL
  ''' connection, and an error while loading the global settings. The caller then shuts down.
  ''' </summary>
  Private Function GetAppSettings() As Boolean
    Try

      Dim ecM As String = ""
      Dim ecD As String = ""

      ' Velvelor Pfad über Registry auslesen
      If String.IsNullOrEmpty(AppSettings.VelvelorPathServer) Then
        ecM = "Fehler beim Überprüfen der Dateipfade."
        ecD = "ungültiger Eintrag in der Registrierung." & vbNewLine &
              "Schlüssel: Software\Contoso\Pfade, Zeichenkette: VelveLor." & vbNewLine &
              "Bitte melden Sie dies dem Contoso-Support."
        Common.VB.Dialogs.CdMsgBox.ShowMsg(ecM, "Fehlermeldung", ecM & vbNewLine & vbNewLine & ecD, "Details", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error, System.Windows.MessageBoxResult.None)
        Return False
      End If

      ' Datenbank nach calsavex.ini überprüfen
      If Not System.IO.File.Exists(AppSettings.VelvelorPathServer & "calsavex.ini") Then
        ecM = "Fehler beim Überprüfen der Dateipfade."
        ecD = "Datei: calsavex.ini im Ordner: " & AppSettings.VelvelorPathServer & " nicht gefunden." & " " &
                "" & vbNewLine &
                "Möglicherweise ist der Eintrag in der Registrierung " &
                "(Schlüssel: Software\Contoso\Pfade, Zeichenkette: VelveLor) ungültig." & vbNewLine &
                "Bitte melden Sie dies dem Contoso-Support."
        Common.VB.Dialogs.CdMsgBox.ShowMsg(ecM, "Fehlermeldung", ecM & vbNewLine & vbNewLine & ecD, "Details", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error, System.Windows.MessageBoxResult.None)
        Return False
      End If

      ' Datenzugriff
      AppSettings.DataAccess = New DataAccess()

      With AppSettings.DataAccess
        .DatabasePath = AppSettings.VelvelorPathServer & "Daten"
        ' Server, user and password come from the [Version] section of calsavex.ini. An empty
        ' server entry means Access and anything else means SQL, and only SQL is accepted below.
        .Server = IniFileHelper.ReadFromIni("Version", "SQLServer", "", AppSettings.VelvelorPathServer & "calsavex.ini")
        .User = IniFileHelper.ReadFromIni("Version", "SQLUser", "", AppSettings.VelvelorPathServer & "calsavex.ini")
        .Password = IniFileHelper.ReadFromIni("Version", "SQLPasswort", "", AppSettings.VelvelorPathServer & "calsavex.ini")
        .DBType = If(String.IsNullOrEmpty(.Server), DataAccess.EnumDBType.Access, DataAccess.EnumDBType.SQL)
      End With

      ' DB - Typ überprüfen
      If AppSettings.DataAccess.DBType <> DataAccess.EnumDBType.SQL Then
        ecM = "Fehler beim Überprüfen der Datenbank-Verbindung."
        ecD = "Keine SQL-Server-Datenbank-Verbindung erkannt."
        Common.VB.Dialogs.CdMsgBox.ShowMsg(ecM, "Fehlermeldung", ecM & vbNewLine & vbNewLine & ecD, "Details", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error, System.Windows.MessageBoxResult.None)
        Return False
      End If


      ' globale Einstellungen lesen
      Dim setWPlaner As XPlanerGlobalEinstellungen = PlanData.GetXPlanerGlobalEinstellungen(ecD)
      If Not String.IsNullOrEmpty(ecD) Then
        ecM = "Fehler beim Laden der globalen WinPlaner-Einstellungen."
        Common.VB.Dialogs.CdMsgBox.ShowMsg(ecM, "Fehlermeldung", ecM & vbNewLine & vbNewLine & ecD, "Details", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error, System.Windows.MessageBoxResult.None)
        Return False
      End If
      ' The company number comes from the last company in the global settings, or 1 when no
      ' settings record exists.
      AppSettings.DataAccess.FirmenNr = If(IsNothing(setWPlaner), 1, setWPlaner.Letzte_Firma)

      Return True

    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Applies the saved background and the selected date, loads the reference lists, validates the
  ''' site-manager parameter, colours the legend and starts the refresh timer.
  ''' </summary>
  Private Sub InitControls()

    Try

      Dim myBrushConverter As BrushConverter

      'Background aus den App-Settings laden
      If Not IsNothing(My.Settings.Background) Then
        myBrushConverter = New BrushConverter()
        ' The stored string is a colour such as "#FF336699", written by the background menu, and
        ' BrushConverter turns it back into a brush.
        LayoutRootTileView.Background = myBrushConverter.ConvertFromString(My.Settings.Background)
      End If

      'Datum eintragen
      radcalTagesplanung.SelectedDate = AppSettings.SelectedDate
      SetDatumInfoText()

      'Mitarbeiter
      AppSettings.Mitarbeiter = PlanData.GetDataMitarbeiter(True, True)

      'Übergabeparameter - Bauleiter Nummer
      If Not String.IsNullOrEmpty(AppSettings.BauleiterNummer) Then
        ' An unknown site-manager number from the command line is reported and cleared, so the
        ' window works unfiltered. A known one appends the manager's name to the title.
        Dim objMA = AppSettings.Mitarbeiter.Find(Function(fnd) fnd.Nummer = AppSettings.BauleiterNummer)
        If IsNothing(objMA) Then
          MessageBox.Show("ungültiger Übergabeparameter: BauleiterNummer: " & AppSettings.BauleiterNummer & ".", "prüfe Übergabeparameter.....", MessageBoxButton.OK, MessageBoxImage.Information)
          AppSettings.BauleiterNummer = String.Empty
        Else
          Me.Title &= " (Bauleiter: " & objMA.Name1 & ")"
        End If
      End If

      AppSettings.Fahrzeuge = PlanData.GetDataFahrzeugeMaschinen(True, True)
      AppSettings.Maschinen = PlanData.GetDataFahrzeugeMaschinen(False, True)

      Dim strMessage As String = String.Empty
      ' A failure to load the standard projects is only reported, and startup continues. The
      ' standard-project tile then shows vehicles and machines without their added names.
      AppSettings.ProjektListStandard = PlanData.GetDataProjektAuswahlStandard(strMessage)
      If Not String.IsNullOrEmpty(strMessage) Then
        CdMsgBox.ShowMsg("Fehler beim Laden der Standardprojekte.", "Fehlermeldung", "Fehler beim Laden der Standardprojekte." & vbNewLine & vbNewLine & strMessage, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
      End If

      'Definition der verwendeten Farben festlegen
      borDauer1.Background = Settings.scbDauerGT
      borDauer2.Background = Settings.scbDauerVM
      borDauer3.Background = Settings.scbDauerNM


      'Timer starten
      Me.SetTimer()

    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

    End Try

  End Sub

  ''' <summary>
  ''' The timer ticks every minute, not every refresh interval. The tick handler counts the minutes
  ''' down and reloads when the count reaches zero.
  ''' </summary>
  Private Sub SetTimer()

    Try
      _dispTimer = New DispatcherTimer()
      AddHandler _dispTimer.Tick, New EventHandler(AddressOf Event_dispTimer_Tick)
      _dispTimer.Interval = New TimeSpan(0, 1, 0)
      _dispTimer.Start()
      If _intRefreshIntervall = 1 Then
        txbRefreshTimer.Text = "nächste Aktualisierung in einer Minute."
      Else
        txbRefreshTimer.Text = _DefTextAktualisierung & _intRefreshIntervall.ToString & " Minuten."
      End If


    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

    End Try

  End Sub

  Private Sub Event_dispTimer_Tick(ByVal sender As Object, ByVal e As EventArgs)
    ' The Static counter keeps its value between ticks. The value -1 marks the first tick, which
    ' starts the countdown at 4 for an interval of 5. The counter then goes 3, 2, 1, 0, so the
    ' reload happens on the fifth tick, and resetting it to 5 keeps a 5-minute cycle.
    Static _sngCounter As Integer = -1

    Try
      'Minutenzähler updaten
      If _sngCounter < 0 Then
        _sngCounter = _intRefreshIntervall - 1
      Else
        _sngCounter -= 1
      End If

      'Neue Daten laden
      If _sngCounter = 0 Then
        System.Diagnostics.Debug.Write("Refreshing Data")

        'am Folgetag gilt der heutige Tag weiterhin als aktueller, solange die aktuelle Zeit noch nicht die Uhrzeit, ab der der nächste Tag angezeigt werden soll, überschritten wird
        'erst, wenn diese überschritten wurde, wird der nächste Tag aktueller


        If AppSettings.SelectedDate <> Date.Today Then AppSettings.SelectedDate = Date.Today

        Dim strMaxTime As String = My.Settings.NextDayCallTime
        Dim tmMaxTimeOfDay As TimeSpan

        If Not IsNothing(strMaxTime) Then
          If TimeSpan.TryParse(strMaxTime, tmMaxTimeOfDay) Then
            ' A NextDayCallTime of 00:00, which is also what the settings menu shows for a missing
            ' or invalid value, turns off the switch to the next day.
            If tmMaxTimeOfDay.Hours > 0 Or tmMaxTimeOfDay.Minutes > 0 Then
              ' Both times are compared as minutes since midnight. For example, a setting of 16:30
              ' is 990 and a current time of 17:05 is 1025, so from then on the board shows the
              ' next working day.
              Dim intNextDayCallTimeMinutesOfTheDay As Integer = (DateTime.Now.Hour * 60) + DateTime.Now.Minute
              Dim intTimeNextDayCall As Integer = (tmMaxTimeOfDay.Hours * 60) + tmMaxTimeOfDay.Minutes
              If intNextDayCallTimeMinutesOfTheDay >= intTimeNextDayCall Then

                'neuen Tag anzeigen
                Select Case True
                  ' Friday and Saturday jump to Monday (3 and 2 days ahead). Sunday and every
                  ' other day move one day ahead.
                  Case Weekday(AppSettings.SelectedDate) = vbFriday
                    AppSettings.SelectedDate = DateAdd(DateInterval.Day, 3, AppSettings.SelectedDate)
                  Case Weekday(AppSettings.SelectedDate) = vbSaturday
                    AppSettings.SelectedDate = DateAdd(DateInterval.Day, 2, AppSettings.SelectedDate)
                  Case Weekday(AppSettings.SelectedDate) = vbSunday
                    AppSettings.SelectedDate = DateAdd(DateInterval.Day, 1, AppSettings.SelectedDate)
                  Case Else
                    AppSettings.SelectedDate = DateAdd(DateInterval.Day, 1, AppSettings.SelectedDate)
                End Select
              End If
            End If
          End If
        End If

        GetDataForTagesplanung()

        SetDataTagesplanung()
        SetDatumInfoText()

        ' Resetting to the full interval restarts the countdown for the next reload.
        _sngCounter = _intRefreshIntervall
      End If

      ' The countdown text shows the minutes left until the next reload.
      If _sngCounter = 1 Then
        txbRefreshTimer.Text = "nächste Aktualisierung in einer Minute..."
      Else
        txbRefreshTimer.Text = _DefTextAktualisierung & _sngCounter.ToString & " Minuten..."
      End If

    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

    End Try

  End Sub

  ''' <summary>
  ''' A manual refresh always goes back to today, without the next-day switch that the timer
  ''' applies.
  ''' </summary>
  Private Sub Event_radmnuitmRefresh_Click(sender As Object, e As RadRoutedEventArgs) Handles radmnuitmRefresh.Click

    Try
      If AppSettings.SelectedDate <> Date.Today Then AppSettings.SelectedDate = Date.Today
      GetDataForTagesplanung()
      SetDataTagesplanung()
      SetDatumInfoText()

    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

    End Try
  End Sub

  Private Sub radmnuitmKalender_Click(ByVal sender As Object, ByVal e As RadRoutedEventArgs) Handles radmnuitmKalender.Click
    radcalTagesplanung.Visibility = Windows.Visibility.Visible
  End Sub

  ''' <summary>
  ''' Choosing a date loads and shows that day's plan and hides the calendar again. The date stays
  ''' in use until a timer refresh or a menu action moves it back to today.
  ''' </summary>
  Private Sub Event_radcalTagesplanung_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles radcalTagesplanung.SelectionChanged

    Try
      If Not TypeOf sender Is RadCalendar Then Exit Sub
      AppSettings.SelectedDate = CType(sender, RadCalendar).SelectedDate
      GetDataForTagesplanung()
      SetDataTagesplanung()
      radcalTagesplanung.Visibility = Windows.Visibility.Hidden
      SetDatumInfoText()

    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

    End Try

  End Sub

  Private Sub SetDatumInfoText()

    Try
      Dim dtmSelectedDate As Date = AppSettings.SelectedDate
      txbDatum.Text = "Tagesplanung für: " & dtmSelectedDate.ToString("dd.MM.yyyy")

    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

    End Try

  End Sub

  Private Sub Event_radmnuitmHeute_Click(ByVal sender As Object, ByVal e As RadRoutedEventArgs) Handles radmnuitmHeute.Click

    Try
      radcalTagesplanung.SelectedDate = Date.Today
      AppSettings.SelectedDate = Date.Today
      GetDataForTagesplanung()
      SetDataTagesplanung()
      SetDatumInfoText()

    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

    End Try

  End Sub

  ''' <summary>
  ''' All twenty colour items share this handler. Each item's own background becomes the window
  ''' background and is saved as a colour string, which InitControls restores at the next start. The
  ''' cast requires the item's background to be a SolidColorBrush.
  ''' </summary>
  Private Sub radmnuitmF1_Click(sender As Object, e As RadRoutedEventArgs) _
      Handles radmnuitmF1.Click, radmnuitmF2.Click, radmnuitmF3.Click, radmnuitmF4.Click, radmnuitmF5.Click, radmnuitmF6.Click, radmnuitmF7.Click,
              radmnuitmF8.Click, radmnuitmF9.Click, radmnuitmF10.Click, radmnuitmF11.Click, radmnuitmF12.Click, radmnuitmF13.Click, radmnuitmF14.Click, radmnuitmF15.Click,
              radmnuitmF16.Click, radmnuitmF17.Click, radmnuitmF18.Click, radmnuitmF19.Click, radmnuitmF20.Click

    If Not TypeOf sender Is RadMenuItem Then Exit Sub

    Dim radmnuitm As RadMenuItem = CType(sender, RadMenuItem)
    Dim brsBackground As Brush = radmnuitm.Background
    LayoutRootTileView.Background = brsBackground
    My.Settings.Background = CType(brsBackground, SolidColorBrush).Color.ToString
    My.Settings.Save()

  End Sub

  ''' <summary>
  ''' The handlers are detached while the check marks are synchronised with the saved settings.
  ''' Otherwise setting IsChecked here would fire the Checked events, which would save the settings
  ''' and rebuild the tiles. The Finally block re-attaches them even after an error. RemoveHandler
  ''' does nothing when a handler is not attached, so each opening leaves exactly one attachment.
  ''' </summary>
  Private Sub Event_radmnuitmProfile_SubmenuOpened(sender As Object, e As RadRoutedEventArgs) Handles radmnuitmProfile.SubmenuOpened

    Try
      RemoveHandler radmnuitmProfil1.Checked, AddressOf Event_radmnuitmProfil_CheckedOrUnChecked
      RemoveHandler radmnuitmProfil2.Checked, AddressOf Event_radmnuitmProfil_CheckedOrUnChecked
      RemoveHandler radmnuitmProfil3.Checked, AddressOf Event_radmnuitmProfil_CheckedOrUnChecked
      RemoveHandler radmnuitmStdProjekt.Checked, AddressOf Event_radmnuitmProfil_CheckedOrUnChecked
      RemoveHandler radmnuitmStdProjekt.Unchecked, AddressOf Event_radmnuitmProfil_CheckedOrUnChecked

      radmnuitmProfil1.IsChecked = False
      radmnuitmProfil2.IsChecked = False
      radmnuitmProfil3.IsChecked = False
      Select Case My.Settings.ProfilSelected
        Case 1 : radmnuitmProfil1.IsChecked = True
        Case 2 : radmnuitmProfil2.IsChecked = True
        Case 3 : radmnuitmProfil3.IsChecked = True
      End Select
      radmnuitmStdProjekt.IsChecked = My.Settings.Standardprojekte

    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    Finally
      AddHandler radmnuitmProfil1.Checked, AddressOf Event_radmnuitmProfil_CheckedOrUnChecked
      AddHandler radmnuitmProfil2.Checked, AddressOf Event_radmnuitmProfil_CheckedOrUnChecked
      AddHandler radmnuitmProfil3.Checked, AddressOf Event_radmnuitmProfil_CheckedOrUnChecked
      AddHandler radmnuitmStdProjekt.Checked, AddressOf Event_radmnuitmProfil_CheckedOrUnChecked
      AddHandler radmnuitmStdProjekt.Unchecked, AddressOf Event_radmnuitmProfil_CheckedOrUnChecked

    End Try

  End Sub

  ''' <summary>
  ''' The three profile items act as one choice, so checking one unchecks the other two. Only their
  ''' Checked events are handled, so unchecking them here does not call this handler again. The
  ''' standard-project item handles both Checked and Unchecked. Any change is saved and the tiles
  ''' are rebuilt at once.
  ''' </summary>
  Private Sub Event_radmnuitmProfil_CheckedOrUnChecked(ByVal sender As Object, ByVal e As RoutedEventArgs)

    Try
      Select Case True
        Case sender Is radmnuitmProfil1
          radmnuitmProfil2.IsChecked = False : radmnuitmProfil3.IsChecked = False
          My.Settings.ProfilSelected = 1
        Case sender Is radmnuitmProfil2
          radmnuitmProfil1.IsChecked = False : radmnuitmProfil3.IsChecked = False
          My.Settings.ProfilSelected = 2
        Case sender Is radmnuitmProfil3
          radmnuitmProfil1.IsChecked = False : radmnuitmProfil2.IsChecked = False
          My.Settings.ProfilSelected = 3
        Case sender Is radmnuitmStdProjekt
          My.Settings.Standardprojekte = CType(sender, RadMenuItem).IsChecked
      End Select
      My.Settings.Save()
      SetDataTagesplanung()

    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

    End Try
  End Sub

  ''' <summary>
  ''' Fills the configuration controls from the saved settings. A missing or unparsable
  ''' NextDayCallTime is shown as 00:00, which the timer treats as turned off.
  ''' </summary>
  Private Sub Event_radmnuitmBackground_SubmenuOpened(sender As Object, e As RadRoutedEventArgs)

    Try
      radsldAbstandProjekte.Value = My.Settings.ProjektSpacing
      chkBauleiterAnzeigen.IsChecked = My.Settings.BauleiterAnzeigen
      Select Case My.Settings.AdresseAnzeigen
        Case 0 : radradAdresseKeine.IsChecked = True
        Case 1 : radradAdresseProjekt.IsChecked = True
        Case 2 : radradAdresseBaustelle.IsChecked = True
      End Select

      Dim strMaxTime As String = My.Settings.NextDayCallTime
      Dim tmMaxTimeOfDay As TimeSpan
      If TimeSpan.TryParse(strMaxTime, tmMaxTimeOfDay) Then
        raddtpNextDayCallTime.SelectedTime = tmMaxTimeOfDay
      Else
        raddtpNextDayCallTime.SelectedTime = New TimeSpan(0, 0, 0)
      End If

    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

    End Try

  End Sub

  Private Sub Event_radbtnAbstandProjekte_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)

    Try
      ' The tiles are rebuilt only when the slider value differs from the saved spacing. The
      ' submenu closes in either case.
      If radsldAbstandProjekte.Value <> My.Settings.ProjektSpacing Then
        My.Settings.ProjektSpacing = radsldAbstandProjekte.Value
        My.Settings.Save()
        SetDataTagesplanung()
      End If
      radmnuitmKonfiguration.IsSubmenuOpen = False
    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

    End Try

  End Sub

  ''' <summary>
  ''' The setting is saved but the tiles are not rebuilt. The change appears at the next rebuild
  ''' from the timer, a refresh, a date change or a profile change.
  ''' </summary>
  Private Sub Event_chkBauleiterAnzeigen_CheckedOrUnchecked(ByVal sender As Object, ByVal e As RoutedEventArgs)

    Try
      If Not My.Settings.BauleiterAnzeigen = chkBauleiterAnzeigen.IsChecked Then
        My.Settings.BauleiterAnzeigen = chkBauleiterAnzeigen.IsChecked
        My.Settings.Save()
      End If

    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

    End Try

  End Sub

  ''' <summary>
  ''' The three radio buttons map to 0 (none), 1 (project) and 2 (site). SetDataTagesplanung only
  ''' tests for a value greater than 0, and the change takes effect at the next rebuild.
  ''' </summary>
  Private Sub radradAdresse_CheckedOrUnchecked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)

    Try
      If Not TypeOf sender Is RadRadioButton Then Exit Sub
      Select Case True
        Case sender Is radradAdresseKeine : My.Settings.AdresseAnzeigen = 0
        Case sender Is radradAdresseProjekt : My.Settings.AdresseAnzeigen = 1
        Case sender Is radradAdresseBaustelle : My.Settings.AdresseAnzeigen = 2
      End Select

      My.Settings.Save()

    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

    End Try
  End Sub


  Private Sub Event_raddtpNextDayCallTime_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs)

    Try
      If IsNothing(raddtpNextDayCallTime.SelectedTime) Then Exit Sub

      Dim NextDayCallTime As TimeSpan = raddtpNextDayCallTime.SelectedTime
      ' Hours and minutes are stored as zero-padded text such as "16:30", which TimeSpan.TryParse
      ' in the tick handler and the settings menu reads back. Seconds are dropped.
      My.Settings.NextDayCallTime = Format(NextDayCallTime.Hours, "00") & ":" & Format(NextDayCallTime.Minutes, "00")

      My.Settings.Save()
    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

    End Try

  End Sub

End Class
