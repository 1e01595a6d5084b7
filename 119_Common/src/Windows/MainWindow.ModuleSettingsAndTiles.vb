' Applies the per-module settings to the main window's tiles and refreshes each tile's summary and
' detail view from newly loaded data. SetModuleSettings reads AppSettings.InfoCenterModule to
' show, hide and order the tiles, then turns print options on or off so they match the enabled
' modules. Most UIAktualisieren methods store their argument, or an empty replacement for Nothing,
' in a shared AppSettings data context, bind a view to it, and rebuild the tile's short list and
' count label. The app import methods instead keep one context instance, clear and refill its
' list, and then select their tab. Each method reports exceptions through CdMsgBox.ShowErr and
' does not rethrow them.
Imports System
Imports System.ComponentModel
Imports System.Linq
Imports System.Windows
Imports System.Windows.Documents
Imports System.Windows.Media
Imports Hardcodet.Wpf.TaskbarNotification
Imports Syncfusion.Licensing
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.TileView
Imports Telerik.Windows.Data
Imports Common.VB
Imports Common.VB.Classes
Imports Common.VB.Interfaces
Imports Common.VB.Dialogs
Imports System.Windows.Threading
Imports Calvario.Configuration
Imports Codex.INetConCheck
Imports Calvario.AppLicenseCheck
Imports System.Windows.Forms
Imports Dokumentenmanagement.API
Imports System.Windows.Controls

Namespace Windows
Partial Public Class MainWindow
    Inherits System.Windows.Window
    Implements IViewStateManagerClient

    ''' <summary>
    ''' Maps each module entry to its tile by ModulName. A negative ModulIndex hides the tile.
    ''' Otherwise ModulIndex becomes the tile's Position. For example, an entry with ModulIndex 2 is
    ''' shown at position 2, and an entry with ModulIndex -1 is collapsed.
    ''' </summary>
    Private Sub SetModuleSettings()

        Dim intModulIndex As Integer = 0
        Dim Tile As RadTileViewItem = Nothing

        Try

            For Each itmModul As Classes.DataObjectModul In Classes.AppSettings.InfoCenterModule
                Select Case itmModul.ModulName
                    Case "PrjRep"
                        Tile = Me.radtivitmPrjRep
                    Case "Wartung"
                        Tile = Me.radtivitmWartung
                    Case "Apps"
                        Tile = Me.radtivitmApps
                    Case "OP"
                        Tile = Me.radtivitmOP
                    Case "Mitarbeiter"
                        Tile = radtivitmMitarbeiter
                    Case "Termine"
                        Tile = radtivitmTermine
                    Case "Abwesenheit"
                        Tile = radtivitmAbwesenheit
                    Case "Archiv"
                        Tile = radtivitmArchiv
                    Case "RechPruef"
                        Tile = Me.radtivitmRechPruef
                End Select

                ' Find returns the first entry with this name, so if names are duplicated, the
                ' first entry's index is used for every one of them.
                intModulIndex = Classes.AppSettings.InfoCenterModule.Find(Function(fc) fc.ModulName = itmModul.ModulName).ModulIndex

                With Tile
                    If intModulIndex < 0 Then
                        .Visibility = Visibility.Collapsed
                    Else
                        .Visibility = Visibility.Visible
                        .Position = intModulIndex

                        ' The absence tile is hidden when the database type is JET, even if its
                        ' module is enabled. Setting Position to -1 also keeps it out of the
                        ' maximize check below.
                        If itmModul.ModulName = "Abwesenheit" And Classes.AppSettings.DataAccess.DBType = Common.VB.Classes.DataAccess.EnumDBType.JET Then
                            .Visibility = Visibility.Collapsed
                            .Position = -1
                        End If

                        ' Only the tile placed at position 0 is maximized. The state of the other
                        ' tiles is left unchanged.
                        If .Position = 0 Then .TileState = TileViewItemState.Maximized
                    End If
                End With
            Next

            ' Each print option's Enabled flag follows whether its source module has ModulIndex >=
            ' 0. PrjRep controls five options, and Apps, Archiv, Mitarbeiter, OP, Termine and
            ' Wartung control one each. Every name looked up here must exist in InfoCenterModule.
            ' Otherwise Find returns Nothing, the ModulIndex access throws, and the Catch below
            ' reports the error.
            With Classes.AppSettings.DruckDataContext.DruckEinstellungen
                Dim blnPRRChecked As Boolean = Classes.AppSettings.InfoCenterModule.Find(Function(fc) fc.ModulName = "PrjRep").ModulIndex >= 0
                Dim blnWartungChecked As Boolean = Classes.AppSettings.InfoCenterModule.Find(Function(fc) fc.ModulName = "Wartung").ModulIndex >= 0
                Dim blnAppsChecked As Boolean = Classes.AppSettings.InfoCenterModule.Find(Function(fc) fc.ModulName = "Apps").ModulIndex >= 0
                Dim blnOPChecked As Boolean = Classes.AppSettings.InfoCenterModule.Find(Function(fc) fc.ModulName = "OP").ModulIndex >= 0
                Dim blnMitarbeiterChecked As Boolean = Classes.AppSettings.InfoCenterModule.Find(Function(fc) fc.ModulName = "Mitarbeiter").ModulIndex >= 0
                Dim blnTermineChecked As Boolean = Classes.AppSettings.InfoCenterModule.Find(Function(fc) fc.ModulName = "Termine").ModulIndex >= 0
                Dim blnArchivChecked As Boolean = Classes.AppSettings.InfoCenterModule.Find(Function(fc) fc.ModulName = "Archiv").ModulIndex >= 0

                .AbgabeDruckenEnabled = blnPRRChecked
                ' Disabling an option also clears its choice, so a hidden module cannot stay
                ' selected for printing. Enabling it again does not restore the old choice.
                If Not .AbgabeDruckenEnabled Then .AbgabeDrucken = False
                .AppProjekteDruckenEnabled = blnAppsChecked
                If Not .AppProjekteDruckenEnabled Then .AppProjekteDrucken = False
                .AuftragsBeginnDruckenEnabled = blnPRRChecked
                If Not .AuftragsBeginnDruckenEnabled Then .AuftragsBeginnDrucken = False
                .AuftragsEndeDruckenEnabled = blnPRRChecked
                If Not .AuftragsEndeDruckenEnabled Then .AuftragsEndeDrucken = False
                .ErinnerungenDruckenEnabled = blnArchivChecked
                If Not .ErinnerungenDruckenEnabled Then .ErinnerungenDrucken = False
                .GeburtstageDruckenEnabled = blnMitarbeiterChecked
                If Not .GeburtstageDruckenEnabled Then .GeburtstageDrucken = False
                .MahnungenDruckenEnabled = blnOPChecked
                If Not .MahnungenDruckenEnabled Then .MahnungenDrucken = False
                .TermineDruckenEnabled = blnTermineChecked
                If Not .TermineDruckenEnabled Then .TermineDrucken = False
                .WartungenDruckenEnabled = blnWartungChecked
                If Not .WartungenDruckenEnabled Then .WartungenDrucken = False
                .WiedervorlageDruckenEnabled = blnPRRChecked
                If Not .WiedervorlageDruckenEnabled Then .WiedervorlageDrucken = False
                .ZuschlagDruckenEnabled = blnPRRChecked
                If Not .ZuschlagDruckenEnabled Then .ZuschlagDrucken = False
            End With

            ' The newsletter menu item is shown for any DisplayNewsletter value of zero or more.
            If Classes.AppSettings.Einstellungen.DisplayNewsletter < 0 Then
                radmnuitmNewsInfo.Visibility = Visibility.Collapsed
            Else
                radmnuitmNewsInfo.Visibility = Visibility.Visible
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Comparison for sorting newsletters with the newest first. The result of CompareTo is
    ''' negated, so when item1 has the later Datum it gets a negative value and sorts ahead of
    ''' item2. Equal dates return 0.
    ''' </summary>
    Public Shared Function SortNewsletterByDatumDesc(ByVal item1 As Classes.Newsletter, ByVal item2 As Classes.Newsletter) As Integer

        Return -item1.Datum.CompareTo(item2.Datum)

    End Function

    ''' <summary>
    ''' VelveLorClosedTimer must already be assigned when this runs. Each call adds another Tick
    ''' handler, so the handler runs once per call made.
    ''' </summary>
    Private Sub StartVelveLorExitTimer()

        Try
            ' The timer fires every two seconds. Start has no effect on the interval if the timer
            ' is already running.
            VelveLorClosedTimer.Interval = New System.TimeSpan(0, 0, 2)
            AddHandler VelveLorClosedTimer.Tick, AddressOf Evt_VelveLorClosedTimer_Tick
            VelveLorClosedTimer.Start()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub


    ''' <summary>
    ''' Replaces the shared absence context, using an empty Termine when Nothing is passed. A new
    ''' view model is bound to the scheduler on every call.
    ''' </summary>
    Public Sub UIAktualisierenAbwesenheiten(ByVal pAbwesenheiten As Classes.Termine)

        Try

            Classes.AppSettings.AbwesenheitDataContext = If(pAbwesenheiten Is Nothing, New Classes.Termine, pAbwesenheiten)
            Dim objAbwesenheitVM As New ViewModels.AbwesenheitenViewModel
            Me.ucAbwesenheit.radschedAbwesenheit.DataContext = objAbwesenheitVM

            Me.radlstAbwesenheit.Items.Clear()
            ' Only entries whose EndeZeit falls on today are listed, each shown as "GroupName
            ' (Bezeichnung)". Entries that end on other days are still in the scheduler's data but
            ' not in this list.
            For Each itmTermin As Classes.Termin In Classes.AppSettings.AbwesenheitDataContext.Liste
                ' This compares the date part of EndeZeit with today, so any time of day on
                ' today counts.
                If itmTermin.EndeZeit.Date = Date.Today Then Call Me.radlstAbwesenheit.Items.Add(New RadListBoxItem With {.Content = itmTermin.GroupName & " (" & itmTermin.Bezeichnung & ")"})
            Next

            ' The label counts the list items just added, not the whole absence list. For example,
            ' 5 absences with 2 ending today give "Heute: 2 Abwesenheiten".
            Dim intCount As Integer = radlstAbwesenheit.Items.Count
            If intCount = 0 Then
                Me.lblAbwesenheit.Content = "Heute: keine Abwesenheiten"
            ElseIf intCount = 1 Then
                Me.lblAbwesenheit.Content = "Heute: eine Abwesenheit"
            ElseIf intCount > 1 Then
                Me.lblAbwesenheit.Content = "Heute: " & radlstAbwesenheit.Items.Count.ToString & " Abwesenheiten"
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    Private ReadOnly Property CodexAppProDoksVM As ViewModels.CalvarioAppProDoksViewModel

    Private Sub UIAktualisierenCodexAppProBilder()

        ' The shared view model reloads its content before the photo tab is brought to the front.
        Me.CalvarioAppProDoksVM.Refresh()

        Me.ucSelreVex.radtabAppPhoto.IsSelected = True

    End Sub

    Private Sub UIAktualisierenAppBilder(ByVal pAppBilder As Classes.ImportBilder)

        Try

            ' The context is created only on the first call and reused afterwards, so the grid
            ' keeps the same DataContext instance. Clear and AddBilder then refill it in place.
            ' pAppBilder must not be Nothing, because its Liste is read.
            If IsNothing(Classes.AppSettings.AppsBilderDataContext) Then Classes.AppSettings.AppsBilderDataContext = New Classes.ImportBilder
            Me.ucSelreVex.radgrdAppsBilder.DataContext = Classes.AppSettings.AppsBilderDataContext

            Classes.AppSettings.AppsBilderDataContext.Liste.Clear()
            Classes.AppSettings.AppsBilderDataContext.AddBilder(pAppBilder.Liste)

            Me.ucSelreVex.radtabAppPhoto.IsSelected = True

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    Private Sub UIAktualisierenAppDokus(ByVal pAppDokus As Classes.ImportDokus)

        Try

            ' Same pattern as the image import: one reused context is cleared and refilled from
            ' pAppDokus.Liste, which must not be Nothing.
            If IsNothing(Classes.AppSettings.AppsDokusDataContext) Then Classes.AppSettings.AppsDokusDataContext = New Classes.ImportDokus
            Me.ucSelreVex.radgrdAppsDoku.DataContext = Classes.AppSettings.AppsDokusDataContext

            Classes.AppSettings.AppsDokusDataContext.Liste.Clear()
            Classes.AppSettings.AppsDokusDataContext.AddDokus(pAppDokus.Liste)

            Me.ucSelreVex.radtabAppDoku.IsSelected = True

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    Private Sub UIAktualisierenAppProjekte(ByVal pAppProjekte As Classes.AppProjekte)

        Try

            ' Same reuse pattern as the other import methods. The info label is chosen after the
            ' refill, based on whether any projects were added.
            If IsNothing(Classes.AppSettings.AppsDachDataContext) Then Classes.AppSettings.AppsDachDataContext = New Classes.AppProjekte
            Me.ucSelreVex.radtabAppDach.DataContext = Classes.AppSettings.AppsDachDataContext

            Classes.AppSettings.AppsDachDataContext.Liste.Clear()
            Classes.AppSettings.AppsDachDataContext.AddProjekte(pAppProjekte.Liste)
            If Classes.AppSettings.AppsDachDataContext.Liste.Count > 0 Then
                Me.ucSelreVex.lblInfoDachApp.Content = "Folgende Projekte wurden von der DachApp bearbeitet und können in Velvelor eingelagert werden:"
            Else
                Me.ucSelreVex.lblInfoDachApp.Content = "Es liegen keine Projekte von der DachApp für den Import in Velvelor vor."
            End If

            Me.ucSelreVex.radtabAppDach.IsSelected = True

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    Private Sub UIAktualisierenAppZeiten(ByVal pAppZeiten As Classes.ImportZeiten)

        Try

            ' Same reuse pattern: the time entries context is cleared and refilled, then the time
            ' tab is selected.
            If IsNothing(Classes.AppSettings.AppsZeitenDataContext) Then Classes.AppSettings.AppsZeitenDataContext = New Classes.ImportZeiten
            Me.ucSelreVex.radgrdAppsZeiten.DataContext = Classes.AppSettings.AppsZeitenDataContext

            Classes.AppSettings.AppsZeitenDataContext.Liste.Clear()
            Classes.AppSettings.AppsZeitenDataContext.AddZeiten(pAppZeiten.Liste)

            Me.ucSelreVex.radtabAppZeit.IsSelected = True

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    Private Sub UIAktualisierenDruckListen(ByVal pDruckListen As Classes.DruckListen)

        Try

            ' Swapping in a new DruckListen object does not, by itself, update the combo box here.
            ' UpdateTarget forces the ItemsSource binding to be read again.
            Classes.AppSettings.DruckDataContext.DruckListen = If(pDruckListen Is Nothing, New Classes.DruckListen, pDruckListen)
            Call Me.radcboListen.GetBindingExpression(System.Windows.Controls.ComboBox.ItemsSourceProperty).UpdateTarget()
            ' Selects the first list only when lists exist and nothing is selected yet, so an
            ' existing selection is kept.
            If Me.radcboListen.Items.Count > 0 And Me.radcboListen.SelectedIndex < 0 Then Me.radcboListen.SelectedIndex = 0

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    Private Sub UIAktualisierenErinnerungen(ByVal pErinnerungen As Classes.Erinnerungen)

        Try

            ' Stores the reminders, or an empty Erinnerungen for Nothing, and rebinds the archive
            ' grid so it shows the new data.
            Classes.AppSettings.ErinnerungDataContext = If(pErinnerungen Is Nothing, New Classes.Erinnerungen, pErinnerungen)
            With Me.ucArchiv.radgrdErinnerungen
                .DataContext = Classes.AppSettings.ErinnerungDataContext
                .Rebind()
            End With

            Me.radlstArchiv.Items.Clear()

            ' The count label uses the full reminder list. Each reminder also gets one list item
            ' below.
            Dim intCount As Integer = Classes.AppSettings.ErinnerungDataContext.Liste.Count
            If intCount = 0 Then
                Me.lblArchiv.Content = "keine Erinnerungen"
            ElseIf intCount = 1 Then
                Me.lblArchiv.Content = "eine Erinnerung"
            ElseIf intCount > 1 Then
                Me.lblArchiv.Content = Classes.AppSettings.ErinnerungDataContext.Liste.Count.ToString & " Erinnerungen"
            End If

            For Each itmErinnerung As Classes.Erinnerung In Classes.AppSettings.ErinnerungDataContext.Liste
                Dim strListItem As String = Trim(itmErinnerung.Titel)
                Dim intPos As Integer = InStr(strListItem, " ")
                ' A title containing a space is shortened to its first three characters, a period,
                ' and everything after the first space. For example, "Termin Kunde" has its space
                ' at position 7, so it becomes "Ter" & ". " & "Kunde", giving "Ter. Kunde". A
                ' title without a space is kept as trimmed.
                If intPos > 0 Then strListItem = Strings.Left(strListItem, 3) & ". " & Mid(strListItem, intPos + 1)
                ' The project number is appended only when one is present.
                If Not String.IsNullOrEmpty(itmErinnerung.ProjektNr) Then strListItem = strListItem & " (Prj. " & itmErinnerung.ProjektNr & ")"

                Me.radlstArchiv.Items.Add(New RadListBoxItem With {.Content = strListItem})
            Next

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    Private Sub UIAktualisierenGeburtstage(ByVal pGeburtstage As Classes.Geburtstage)

        Try

            ' Stores the birthdays, or an empty Geburtstage for Nothing, and rebinds the grid
            ' before the tile list is rebuilt.
            Classes.AppSettings.GeburtstageDataContext = If(pGeburtstage Is Nothing, New Classes.Geburtstage, pGeburtstage)
            With Me.ucGeburtstage.radgrdGeburtstage
                .DataContext = Classes.AppSettings.GeburtstageDataContext
                .Rebind()
            End With

            Me.radlstMitarbeiter.Items.Clear()

            Dim intCount As Integer = Classes.AppSettings.GeburtstageDataContext.Liste.Count
            If intCount = 0 Then
                Me.lblGebTage.Content = "keine Geburtstage"
            ElseIf intCount > 0 Then
                ' IIf evaluates both branches and returns Object, which is why the result is
                ' converted with ToString.
                Me.lblGebTage.Content = IIf(Classes.AppSettings.GeburtstageDataContext.Liste.Count = 1, "ein Geburtstag", Classes.AppSettings.GeburtstageDataContext.Liste.Count.ToString & " Geburtstage").ToString

                For Each itmGeb As Classes.Geburtstag In Classes.AppSettings.GeburtstageDataContext.Liste
                    ' DateDiff with DateInterval.Year subtracts calendar years and ignores month
                    ' and day. So a Datum thirty calendar years before today's year gives 30, even
                    ' if that day has not yet come this year.
                    Dim lngAlter As Long = DateDiff(DateInterval.Year, itmGeb.Datum, Date.Today)
                    Me.radlstMitarbeiter.Items.Add(New RadListBoxItem With {.Content = itmGeb.Datum.ToString("dd.MM.yy") & " (" & itmGeb.Name & ", " & lngAlter.ToString & " Jahre)"})
                Next
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    Private Sub UIAktualisierenGeneralData(ByVal pGeneralData As Classes.GeneralData)

        Try

            ' The greeting grid binds to the shared general data, or to an empty GeneralData when
            ' Nothing is passed.
            Classes.AppSettings.GeneralDataContext = If(pGeneralData Is Nothing, New Classes.GeneralData, pGeneralData)
            Me.grdGreeting.DataContext = Classes.AppSettings.GeneralDataContext

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    Private Sub UIAktualisierenOP(ByVal pBuchungen As Classes.Buchungen)

        Try

            ' Stores the postings, or an empty Buchungen for Nothing, and rebinds the grid before
            ' the tile summary is rebuilt.
            Classes.AppSettings.OPDataContext = If(pBuchungen Is Nothing, New Classes.Buchungen, pBuchungen)
            With Me.ucOP.radgrdOP
                .DataContext = Classes.AppSettings.OPDataContext
                .Rebind()
            End With

            Call Me.radlstOP.Items.Clear()
            ' The tile shows one total of all Ausstand values, not one line per posting. Positive
            ' and negative amounts offset each other: amounts of 100 and -100 sum to 0.
            Dim dblOP As Double = Classes.AppSettings.OPDataContext.Liste.Sum(Function(fc) fc.Ausstand)
            Me.radlstOP.Items.Clear()
            ' A zero total shows a green "keine". Any other total, including a negative one, is
            ' shown in red and bold as currency in the current culture.
            If dblOP = 0 Then
                Call Me.radlstOP.Items.Add(New RadListBoxItem With {.Content = "keine", .Foreground = New SolidColorBrush(Colors.Green), .FontWeight = FontWeights.Normal})
            Else
                Call Me.radlstOP.Items.Add(New RadListBoxItem With {.Content = dblOP.ToString("C", Globalization.CultureInfo.CurrentCulture), .Foreground = New SolidColorBrush(Colors.Red), .FontWeight = FontWeights.Bold})
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

End Class
End Namespace
