' Drives a week-planning scheduler of projects. UpdateWeekView reloads the shared
' WochenplanungList and ArbAufTermine for the seven days starting at the week start of
' AppSettings.SelectedDate, then rebuilds the scheduler's view model from them. Drag-and-drop
' actions arrive through UpdateAfterDropEvent, which adds projects, employees or vehicles/machines
' to a day's project, saves through PlanData.ProjektData and rebuilds the view model. Scheduler
' events are intercepted: opening an appointment shows a modal project-detail window via
' ProjektEdit, deleting raises ProjektDeleteWithFeedback, and inline editing is cancelled.
' Appointments are tied to projects through their Url, whose first character marks a repair ("R")
' and whose remainder is the project number.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Controls
Imports DataObjects
Imports Common.VB.Dialogs
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.ScheduleView

Partial Public Class WochenplanungProjekt

#Region "Properties"

    ''' <summary>
    ''' These are Shared events, so a handler attached once receives raises from every instance of
    ''' this control.
    ''' </summary>
    Public Shared Event UpdateAfterDragDrop As EventHandler
    Public Shared Event ProjektDelete As EventHandler
    ''' <summary>
    ''' Raised with the deleted project as sender and a PrjDeleteWithFeedbackEventArgs. A subscriber
    ''' reports a cancellation through UserCanceled, which the deletion handler reads after the
    ''' raise returns.
    ''' </summary>
    Public Shared Event ProjektDeleteWithFeedback As EventHandler
    Public Shared Event EventDragInitialize As EventHandler

    ''' <summary>
    ''' Passed into each view model rebuilt here to decide whether work orders from ArbAufTermine
    ''' are shown. Event_VisibilityArbAuftraege passes its own value instead.
    ''' </summary>
    Public Property DisplayArbAuftraegeWochenplan As Boolean
    Private ReadOnly Property MainWindow As Main
        Get
            ' The cast throws InvalidCastException if the application's main window is not a Main.
            Return CType(Application.Current.MainWindow, Main)
        End Get
    End Property
    ''' <summary>
    ''' Set to True after each employee added by drag and drop. Nothing in this class resets it.
    ''' </summary>
    Public Property Refresh As Boolean
    ''' <summary>
    ''' Setting True subscribes to the scheduler's visible-range changes and to the main window's
    ''' work-order visibility notice, then reloads the week at once. Setting False unsubscribes
    ''' both, so the view stops reloading on navigation.
    ''' </summary>
    Public Property VisibilityChangedToWeekView As Boolean
        Get
            Return _VisibilityChangedToWeekView
        End Get
        Set(value As Boolean)
            _VisibilityChangedToWeekView = value
            If value Then
                AddHandler radschedWochenplanungProjekt.VisibleRangeChanged, AddressOf Event_radschedWochenplanung_VisibleRangeChanged
                AddHandler Main.InformWochenplanArbAuftraege, AddressOf Event_VisibilityArbAuftraege
                UpdateWeekView()
            Else
                RemoveHandler radschedWochenplanungProjekt.VisibleRangeChanged, AddressOf Event_radschedWochenplanung_VisibleRangeChanged
                RemoveHandler Main.InformWochenplanArbAuftraege, AddressOf Event_VisibilityArbAuftraege
            End If
        End Set
    End Property
    ''' <summary>
    ''' Shared across instances and replaced wholesale by UpdateWeekView. Drop and delete handlers
    ''' change it in place and rebuild the view model straight from it.
    ''' </summary>
    Public Shared Property WochenplanungList As List(Of DataObjectProjekt)
    ''' <summary>
    ''' Work-order entries for the seven days of the current week. UpdateWeekView rebuilds it, and
    ''' every new view model receives it unchanged.
    ''' </summary>
    Public Shared Property ArbAufTermine As List(Of ViewModels.ArbeitsauftragViewModel)

#End Region

#Region "Methods/Functions"

    ''' <summary>
    ''' Opens the modal project-detail window for the clicked appointment and reloads the week after
    ''' it closes. The Url is split into the repair flag and project number. The matching project is
    ''' the one in WochenplanungList whose first position falls on the appointment's day. If none
    ''' matches, no window is shown.
    ''' </summary>
    Private Sub ProjektEdit(pApp As Appointment)

        Try
            Dim xProjektDetail As WochenplanPrjDetail = New WochenplanPrjDetail
            Dim xReparatur As Boolean
            Dim xProjektNr As String

            If Not String.IsNullOrEmpty(pApp.Url) Then

                ' Example: Url "R1234" gives repair True and number "1234". Any other first
                ' character gives repair False, with the rest as the number.
                xReparatur = (pApp.Url.Substring(0, 1) = "R")
                xProjektNr = pApp.Url.Substring(1)

                ' Drops the time of day so the comparison below matches positions whose Datum
                ' carries no time.
                Dim xDate As DateTime = New DateTime(DatePart(DateInterval.Year, pApp.Start), DatePart(DateInterval.Month, pApp.Start), DatePart(DateInterval.Day, pApp.Start))
                ' Declared outside the loop so that after Exit For it still holds the matched
                ' project used below.
                Dim xNew As DataObjectProjekt = Nothing

                'selektiertes Projekt und Datum ermitteln...
                Dim xTagFound As Boolean = False
                For Each xNew In WochenplanungList
                    If xNew.PrjNr = xProjektNr AndAlso xNew.Reparatur = xReparatur Then
                        If xNew.ItemsSource.Count > 0 Then
                            ' Only the first position is compared. If its Datum is the appointment
                            ' day, the project counts as found; otherwise the inner loop stops and
                            ' the search moves to the next project.
                            For Each xProjektPosition As DataObjectProjektPosition In xNew.ItemsSource
                                If xProjektPosition.Datum <> xDate Then Exit For
                                xTagFound = True
                                Exit For
                            Next
                        End If
                        If xTagFound Then Exit For
                    End If
                Next

                If xTagFound Then
                    ' The same width of 225 goes to each position's StdBezeichnungColWidth, to the
                    ' Bezeichnung header column and to RestoreColWidthBezeichnung, so row cells
                    ' and header line up.
                    Dim xColHeaderWidth As Integer = 225
                    xNew.ItemsSource.ForEach(Sub(x As DataObjectProjektPosition) x.StdBezeichnungColWidth = xColHeaderWidth)
                    xProjektDetail.ucWinPlanerProjekt.colBezeichnungHeader.Width = New GridLength(xColHeaderWidth)

                    ' AppSettings.Projekte is replaced by a one-element list holding only this
                    ' project, the same shared selection the drop handlers set before saving.
                    AppSettings.Projekte = New List(Of DataObjectProjekt)
                    AppSettings.Projekte.Add(xNew)
                    AppSettings.SelectedDate = xNew.PrjStart.Value

                    'evtl. Spaltenbreite der Bezeichnung festlegen...
                    'hinweis: restorecolwidth setzt den xaxml aillerdings erst sichtbar, nach dem Close!!
                    'hinweis: IsLoaded wird off-topic genutzt msgbox-probleme bei save-colwidth zu umgehen...
                    With xProjektDetail
                        .ucWinPlanerProjekt.RestoreColWidthBezeichnung = xColHeaderWidth

                        ' PrjNr "99999999" marks the standard-project entry. For it the window is
                        ' titled accordingly, the begin picker, picture/note/weather tabs and
                        ' three buttons are hidden, and the BL/TL columns collapse to zero width.
                        If xNew.PrjNr = "99999999" Then
                            .Title = "Standardprojekte"

                            'Projektkopf und Tab Bilder ausblenden, sonst komlizierte Dateistruktur...
                            'bzw. fehlende Tooltips...
                            With .ucWinPlanerProjekt
                                .raddtpPrjBeginn.Visibility = Visibility.Collapsed
                                .radtabitmBilder.Visibility = Visibility.Collapsed
                                .radtabitmNotiz.Visibility = Visibility.Collapsed
                                .radtabitmWetter.Visibility = Visibility.Collapsed
                                .btnBautagebuch.Visibility = Visibility.Collapsed
                                .btnProjektStdErfassung.Visibility = Visibility.Collapsed
                                .btnProjektPinned.Visibility = Visibility.Collapsed

                                .colStdPrjHeader.Width = New GridLength(80)
                                .colBLHeader.Width = New GridLength(0)
                                .colTLHeader.Width = New GridLength(0)
                            End With
                        Else
                            ' Example: PrjNr "4711" with Suchbegriff "Halle" gives the title "4711
                            ' [Halle]". An empty Suchbegriff gives just "4711".
                            .Title = xNew.PrjNr & If(Not String.IsNullOrEmpty(xNew.Suchbegriff), " [" & xNew.Suchbegriff & "]", String.Empty)
                        End If
                        .WindowStartupLocation = WindowStartupLocation.CenterScreen
                        ' The tab's Tag keeps the full Url, so the repair prefix stays attached to
                        ' the window next to the bare number stored in the control's Tag below.
                        CType(.ucWinPlanerProjekt.radtabProjekt, FrameworkElement).Tag = pApp.Url
                        .ucWinPlanerProjekt.txtInfotext.Text = xNew.ZusatzInfoboard
                        ' A missing PrjStart is given a fixed default date, so its hour and minute
                        ' (then 00:00) can be read for the begin-time picker.
                        If IsNothing(xNew.PrjStart) Then xNew.PrjStart = New Date(2000, 1, 1)
                        .ucWinPlanerProjekt.raddtpPrjBeginn.SelectedTime = New TimeSpan(DatePart(DateInterval.Hour, xNew.PrjStart.Value), DatePart(DateInterval.Minute, xNew.PrjStart.Value), 0)
                        .ucWinPlanerProjekt.Name = "WinPlanerProjekt"
                        .ucWinPlanerProjekt.Tag = xNew.PrjNr
                        .ucWinPlanerProjekt.Reparatur = xNew.Reparatur
                        ' The list is bound to the same position list object held by the project
                        ' in WochenplanungList, not to a copy.
                        CType(.ucWinPlanerProjekt.radlstProjekt, ItemsControl).ItemsSource = xNew.ItemsSource

                        .ucWinPlanerProjekt.lblColHeaderBL.Content = My.Settings.ProjektColHeader1
                        .ucWinPlanerProjekt.lblColHeaderTL.Content = My.Settings.ProjektColHeader2

                        'Bauphasen...nummer, ohne PhasenZusatzNr (ausschließlich gleiche Phasen!)...
                        Dim xBauphasen As New List(Of String)
                        ' Collects distinct phase names by looking up each position's BZPGUID in
                        ' AppSettings.Bauphasen. Positions without a BZPGUID or without a match
                        ' are skipped, and a name already collected is not added again.
                        For Each xItem As DataObjectProjektPosition In xNew.ItemsSource
                            If Not String.IsNullOrEmpty(xItem.BZPGUID) Then
                                Dim xBauphase As DataObjectBauphase = AppSettings.Bauphasen.Find(Function(a As DataObjectBauphase) a.BZPGUID = xItem.BZPGUID)
                                If Not IsNothing(xBauphase) AndAlso xBauphasen.IndexOf(xBauphase.Bezeichnung) < 0 Then
                                    xBauphasen.Add(xBauphase.Bezeichnung)
                                End If
                            End If
                        Next

                        ' Names are joined with ", " and the trailing separator is cut: ["Rohbau",
                        ' "Dach"] gives "Bauphasen: Rohbau, Dach". No phases gives "Bauphasen:
                        ' keine" with two spaces.
                        Dim xBTxt As String = "Bauphasen: "
                        If xBauphasen.Count > 0 Then
                            For Each xPhase As String In xBauphasen
                                xBTxt &= xPhase & ", "
                            Next
                            xBTxt = xBTxt.Substring(0, xBTxt.Length - 2)
                        Else
                            xBTxt &= " keine"
                        End If
                        .ucWinPlanerProjekt.txbBauphasen.Text = xBTxt

                        ' The fixed end date is shown as dd.MM.yy only for ordinary projects that
                        ' have one. Otherwise the text block is collapsed.
                        If xNew.PrjEndeFix.HasValue And xNew.PrjNr <> "99999999" Then
                            .ucWinPlanerProjekt.txbFixTermin.Text = " Fixtermin: " & xNew.PrjEndeFix.Value.ToString("dd.MM.yy") & Space(1)
                        Else
                            .ucWinPlanerProjekt.txbFixTermin.Visibility = Visibility.Collapsed

                        End If

                        ' ShowDialog blocks until the window closes. UpdateWeekView then reloads
                        ' the week from PlanData, replacing WochenplanungList and the view model.
                        .ShowDialog()
                        UpdateWeekView()
                    End With
                End If
            End If

        Catch ex As Exception
            ' Any exception, including from Url parsing or PrjStart access, is shown in a message
            ' box rather than propagated.
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Subscribes this instance to the shared drop notification of DragDropDataConverterWochenplan.
    ''' It is called once from the constructor, after InitializeComponent, because the handler uses
    ''' the named scheduler control.
    ''' </summary>
    Private Sub RegisterDragDropEvents()
        'GridView drop event...
        AddHandler DragDropDataConverterWochenplan.UpdateAfterDragDrop, AddressOf UpdateAfterDropEvent
    End Sub

    ''' <summary>
    ''' Applies a drop described by a WoPlAction sender; senders of any other type do nothing. Each
    ''' case first checks that Source is "WochenplanProjekt" and returns otherwise, so drops meant
    ''' for other views are ignored. Content1 to Content4 carry payloads cast to the types each case
    ''' expects.
    ''' </summary>
    Private Sub UpdateAfterDropEvent(sender As Object, e As EventArgs)

        Try

            Dim mainwin As Main = CType(Application.Current.MainWindow, Main)
            If TypeOf sender Is WoPlAction Then
                Dim xAction As WoPlAction = CType(sender, WoPlAction)

                Select Case xAction.Action

                    Case WoPlAction.Actions.InsertProjekt  'Projekt wurde selektiert....
                        If xAction.Source <> "WochenplanProjekt" Then Exit Sub
                        'Die WochenplanungList um ein Nothing-Projekt erweitern (analog Grid/Winplaner Projektwechsel)...
                        'hinweis: das Nothing-Projekt wird auch durch die AppSettingsProjektliste angezeigt...
                        Dim xProjekt As DataObjectProjekt = CType(xAction.Content1, DataObjectProjekt)
                        ' A deep copy is appended, and its positions are then replaced by a fresh
                        ' empty list, so the new project starts without employees or equipment.
                        ' Nothing is saved here; the view model is rebuilt straight from the list.
                        WochenplanungList.Add(DataObjectProjekt.DeepCopyDataObjectProjekt(xProjekt))

                        'Itemssource neu füllen, aber direkt und nicht als Kopie (da nicht verbunden?)...
                        WochenplanungList(WochenplanungList.Count - 1).ItemsSource = New List(Of DataObjectProjektPosition)

                        'reset the viewmodel...
                        radschedWochenplanungProjekt.DataContext = New ViewModels.ViewModelWochenplanungProjekt(radschedWochenplanungProjekt, WochenplanungList, ArbAufTermine, DisplayArbAuftraegeWochenplan)

                    Case WoPlAction.Actions.InsertStandardProjekt  'Standardprojekte werden als neues Projekt dem Planer zugeordnet...
                        If xAction.Source <> "WochenplanProjekt" Then Exit Sub
                        'Die WochenplanungList um notherland ergänzen...
                        'hinweis: notherland wird auch durch die AppSettingsProjektliste angezeigt...
                        Dim xProjektStandards As DataObjectProjektStandard = CType(xAction.Content1, DataObjectProjektStandard)

                        ' The new entry gets the standard-project number "99999999", no positions
                        ' and the start of the dropped standard. As with InsertProjekt, it is only
                        ' added to the list and shown, not saved.
                        WochenplanungList.Add(New DataObjectProjekt With {.Aktiviert = True, .Arbeitsauftrag = False, .ItemsSource = New List(Of DataObjectProjektPosition), .PrjNr = "99999999", .Reparatur = False, .PrjStart = xProjektStandards.PrjStart})

                        'reset viewmodel...
                        radschedWochenplanungProjekt.DataContext = New ViewModels.ViewModelWochenplanungProjekt(radschedWochenplanungProjekt, WochenplanungList, ArbAufTermine, DisplayArbAuftraegeWochenplan)

                    Case WoPlAction.Actions.InsertMA  'Mitarbeiter wird mit Tagen einem Projekt zugeordnet. Tag wird durchs Projekt gegeben!
                        If xAction.Source <> "WochenplanProjekt" Then Exit Sub

                        Dim xProjekt As DataObjectProjekt = CType(xAction.Content1, DataObjectProjekt)
                        Dim xMitarbeiter As DataObjectMitarbeiter = CType(xAction.Content2, DataObjectMitarbeiter)   'GetMitarbeiter For The Ko, comes from MouseMove in VM, other than others

                        ' The Kolonne index stays 0 when nothing is selected in the main window's
                        ' Kolonne box.
                        Dim xKoIndex As Integer = 0
                        If Not IsNothing(mainwin.radcboKolonne.SelectedItem) Then
                            xKoIndex = CType(mainwin.radcboKolonne.SelectedItem, DataObjectKolonne).KO_Index
                        End If

                        ' True whenever the mode box is not on the Mitarbeiter item. In that case
                        ' every employee whose KO_Indices contains the Kolonne index is taken;
                        ' otherwise the employees selected in the main window's grid are taken.
                        ' The grid selection is cleared either way.
                        Dim xSiteIsMitarbeiter As Boolean = CBool(IIf(mainwin.radcboModus.SelectedItem Is mainwin.radcboitmModusMitarbeiter, False, True))
                        Dim xMitarbeiterList As New List(Of DataObjectMitarbeiter)

                        If xSiteIsMitarbeiter Then
                            'Kolonnenmitarbeiter vom Planer übernehmen...
                            For Each xMit As DataObjectMitarbeiter In AppSettings.Mitarbeiter
                                If xMit.KO_Indices.IndexOf(xKoIndex) >= 0 Then xMitarbeiterList.Add(xMit)
                            Next
                        Else
                            'Grid selektierte Mitarbeiter vom Planer übernehmen...
                            Dim xSelectedItems As ObservableCollection(Of Object) = mainwin.radgrdMitarbeiter.SelectedItems
                            If xSelectedItems.Count > 0 Then
                                For Each xitem In xSelectedItems
                                    xMitarbeiterList.Add(xitem)
                                Next
                            End If
                        End If
                        mainwin.radgrdMitarbeiter.UnselectAll()

                        'die daClass ermglicht die Existenz des xNew auch im Lambda...(alternativ xnew As Lambda...)
                        'teure Sache, langsam...
                        Dim xNew As DataObjectProjekt = WochenplanungList.Find(Function(a As DataObjectProjekt) a.PrjStart = xProjekt.PrjStart And a.PrjNr = xProjekt.PrjNr And a.Reparatur = xProjekt.Reparatur)
                        ' The drop target is found by start, number and repair flag. If it is no
                        ' longer in the list, nothing is added.
                        If IsNothing(xNew) Then Exit Sub

                        ' Each employee is checked, added and saved on its own. A Cancel in a
                        ' later prompt therefore leaves earlier employees saved and skips the
                        ' final view-model rebuild and reload.
                        For Each xItem As DataObjectMitarbeiter In xMitarbeiterList

                            'auch, wenn der Mitarbeiter bereits diesem Projekt zugeordnet ist, darf er nochmals hinzugefügt werden
                            'jedoch nie "doppelt",, auch wenn die Liste der Mitarbeiter doppelt ist!
                            Dim xMitExist As Boolean = True
                            If xNew.ItemsSource.Count > 0 Then
                                For Each xMitItem As DataObjectProjektPosition In xNew.ItemsSource
                                    If xMitItem.Typ = Settings.PositionTyp.Mitarbeiter And xMitItem.Nummer = xItem.Nummer Then
                                        xMitExist = False
                                        Exit For
                                    End If
                                Next
                            End If
                            If Not xMitExist Then Continue For

                            'überprüfen ob Mitarbeiter bereits einem anderen Projekt zugeordnet ist...
                            Dim xList As List(Of DataObjectProjekt) = WochenplanungList.FindAll(Function(a As DataObjectProjekt) a.PrjStart = xProjekt.PrjStart.Value)
                            ' Every project starting at the same moment is searched, the target
                            ' included. For each one already holding this employee, the user
                            ' chooses: Yes stops checking and adds, No marks the employee to be
                            ' skipped, and Cancel aborts the whole drop.
                            If xList.Count > 0 Then
                                For Each xPrj As DataObjectProjekt In xList
                                    Dim xFound As DataObjectProjektPosition = xPrj.ItemsSource.Find(Function(f As DataObjectProjektPosition) f.Typ = Settings.PositionTyp.Mitarbeiter And f.Nummer = xItem.Nummer)
                                    If Not IsNothing(xFound) Then
                                        Dim xResult As MessageBoxResult = MessageBox.Show(xItem.Name1 & " wurde bereits dem Projekt: " & If(xFound.PrjNr = "99999999", "Standardprojekt", xFound.PrjNr) & " zugeordnet." & vbCrLf & "Mitarbeiter dennoch übernehmen?", "prüfe Mitarbeiterzuordnung...", MessageBoxButton.YesNoCancel, MessageBoxImage.Question)
                                        Select Case xResult
                                            Case MessageBoxResult.Yes
                                                Exit For
                                            Case MessageBoxResult.No
                                                xMitExist = False
                                            Case MessageBoxResult.Cancel
                                                Exit Sub
                                        End Select
                                    End If
                                Next
                            End If
                            If Not xMitExist Then Continue For

                            Dim xLohnarten As List(Of DataObjectLohnart)
                            ' The Lohnart set depends on the dragged employee's Projektzuordnung
                            ' (xMitarbeiter, not the loop item). For other assignments it also
                            ' depends on EvdaVelInterface.Instance.ZeitAppRegistriert.
                            If xMitarbeiter.Projektzuordnung = "99999999" Then
                                xLohnarten = DataObjectLohnart.GetNewLohnartenInstance(True, True)
                            Else
                                xLohnarten = If(EvdaVelInterface.Instance.ZeitAppRegistriert, DataObjectLohnart.GetNewLohnartenInstance(False, False), DataObjectLohnart.GetNewLohnartenInstance(True, False))
                            End If

                            Dim xStdZusatz As String = String.Empty
                            Dim xStdCheckBezeichnung As String = String.Empty
                            Dim xProjektStandardIndex As Integer = 0
                            Dim xKoID As Integer = 0
                            ' Standard-project targets get StdPrjIndex 1000, with the description
                            ' and selected index derived from it. Ordinary projects keep 0 and
                            ' empty text.
                            If xNew.PrjNr = "99999999" Then
                                xStdCheckBezeichnung = AppSettings.GetStdProjektBezeichnung(1000, "", xStdZusatz)
                                xKoID = 1000
                                xProjektStandardIndex = DataObjectProjektStandard.GetSelectedIndexProjektStandard(xKoID)
                            End If

                            ' The new position is dated at the project's start and begins with
                            ' zero hours and BL/TL off. It receives
                            ' AppSettings.ProjektListStandard only for standard-project targets.
                            xNew.ItemsSource.Add(New DataObjectProjektPosition With {.BL = False, .GUID = Guid.NewGuid.ToString, .Datum = xProjekt.PrjStart.Value, .FM_Index = 0, .NM = True, .Name = xItem.Name1, .Nummer = xItem.Nummer, .PrjNr = xProjekt.PrjNr, .ProjekteStandard = If(xNew.PrjNr = "99999999", AppSettings.ProjektListStandard, Nothing), .ProjektStandardSelectedIndex = xProjektStandardIndex, .StdPrjIndex = xKoID, .StdPrjBezeichnung = xStdCheckBezeichnung, .StdLohnart = xLohnarten, .Stunden = 0, .TL = False, .Typ = Settings.PositionTyp.Mitarbeiter, .VM = True})

                            'Firma RE löschen... 
                            Dim xFirma = xNew.ItemsSource.Find(Function(f As DataObjectProjektPosition) f.Typ = Settings.PositionTyp.Mitarbeiter And f.Nummer = "9999")
                            ' After each addition, any Mitarbeiter position with Nummer "9999" is
                            ' removed from the target, so it never stays next to an added
                            ' employee.
                            If Not IsNothing(xFirma) Then xNew.ItemsSource.Remove(xFirma)

                            'ein Projekt (nur eins) mit den Mitarbeitern, die ihm zugeordnet wurden...
                            AppSettings.Projekte = New List(Of DataObjectProjekt)
                            ' AppSettings.Projekte holds only this project when SetDataProjekt is
                            ' called for it, and the save runs once per added employee.
                            AppSettings.Projekte.Add(xNew)
                            PlanData.ProjektData.SetDataProjekt(xProjekt.PrjNr, xProjekt.Reparatur, xProjekt.PrjStart.Value, Nothing, Nothing, True)

                            ' Tests xProjekt rather than xNew; both carry the same PrjNr because
                            ' xNew was found by it.
                            If xProjekt.PrjNr = "99999999" Then
                                MessageBox.Show("Ändern Sie bei Bedarf den Typ (Urlaub, Krankheit, ...) des Standardprojekts (durch 'Doppelklick' auf den neu erstellten Eintrag).", "Hinweis...", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                            End If

                            'Flag zum Update im Maincode...
                            Refresh = True
                        Next

                        'reset the viewmodel...
                        radschedWochenplanungProjekt.DataContext = New ViewModels.ViewModelWochenplanungProjekt(radschedWochenplanungProjekt, WochenplanungList, ArbAufTermine, DisplayArbAuftraegeWochenplan)
                        ' Unlike the vehicle/machine case, this case also reloads the whole week
                        ' from PlanData after rebuilding the view model.
                        UpdateWeekView()

                    Case WoPlAction.Actions.InsertFzMs  'Fahrzeug/Maschine wird mit Tagen einem Projekt zugeordnet...
                        If xAction.Source <> "WochenplanProjekt" Then Exit Sub

                        Dim xProjekt As DataObjectProjekt = CType(xAction.Content1, DataObjectProjekt)
                        Dim xFM As DataObjectFahrzeugMaschine = CType(xAction.Content2, DataObjectFahrzeugMaschine)
                        ' Typ 1 takes the selection from the vehicle grid; any other Typ uses the
                        ' machine grid. Only the grid used is cleared afterwards.
                        Dim xSiteIsFahrzeug As Boolean = (xFM.Typ = 1)

                        Dim xFmList As New List(Of DataObjectFahrzeugMaschine)
                        Dim xSelectedItems As ObservableCollection(Of Object)
                        If xSiteIsFahrzeug Then
                            xSelectedItems = mainwin.radgrdFahrzeuge.SelectedItems
                        Else
                            xSelectedItems = mainwin.radgrdMaschinen.SelectedItems
                        End If

                        If xSelectedItems.Count > 0 Then
                            For Each xitem In xSelectedItems
                                xFmList.Add(xitem)
                            Next
                        End If

                        If xSiteIsFahrzeug Then
                            mainwin.radgrdFahrzeuge.UnselectAll()
                        Else
                            mainwin.radgrdMaschinen.UnselectAll()
                        End If

                        'die daClass ermglicht die Existenz des xNew auch im Lambda...(alternativ xnew As Lambda...)
                        'teuere Sache, langsam...
                        Dim xNew As DataObjectProjekt = WochenplanungList.Find(Function(a As DataObjectProjekt) a.PrjStart = xProjekt.PrjStart And a.PrjNr = xProjekt.PrjNr And a.Reparatur = xProjekt.Reparatur)
                        ' Same target lookup as for employees. If the target has vanished, the
                        ' drop ends without changes.
                        If IsNothing(xNew) Then Exit Sub

                        For Each xItem As DataObjectFahrzeugMaschine In xFmList

                            ' Here any existing position with the same FM_Index blocks the
                            ' addition, regardless of its Typ.
                            Dim xMitExist As Boolean = True
                            If xNew.ItemsSource.Count > 0 Then
                                For Each xMitItem As DataObjectProjektPosition In xNew.ItemsSource
                                    If xMitItem.FM_Index = xItem.FM_Index Then
                                        xMitExist = False
                                        Exit For
                                    End If
                                Next
                            End If
                            If Not xMitExist Then Continue For

                            'überprüfen ob die FM bereits einem anderen Projekt zugeordnet ist...
                            Dim xList As List(Of DataObjectProjekt) = WochenplanungList.FindAll(Function(a As DataObjectProjekt) a.PrjStart = xProjekt.PrjStart.Value)
                            ' Same three-way prompt as for employees: Yes adds despite the
                            ' conflict, No skips this item, and Cancel ends the drop with earlier
                            ' items already saved.
                            If xList.Count > 0 Then
                                For Each xPrj As DataObjectProjekt In xList
                                    Dim xFound As DataObjectProjektPosition = xPrj.ItemsSource.Find(Function(f As DataObjectProjektPosition) f.FM_Index = xItem.FM_Index)
                                    If Not IsNothing(xFound) Then
                                        Dim xResult As MessageBoxResult = MessageBox.Show(xItem.Bezeichnung & " wurde bereits dem Projekt: " & xFound.PrjNr & " zugeordnet." & vbCrLf & "Fahrzeug/Maschine dennoch übernehmen?", "prüfe Fahrzeug bzw. Maschinen - Zuordnung...", MessageBoxButton.YesNoCancel, MessageBoxImage.Question)
                                        Select Case xResult
                                            Case MessageBoxResult.Yes
                                                Exit For
                                            Case MessageBoxResult.No
                                                xMitExist = False
                                            Case MessageBoxResult.Cancel
                                                Exit Sub
                                        End Select
                                    End If
                                Next
                            End If
                            If Not xMitExist Then Continue For

                            ' Equipment positions carry no Nummer or BZPGUID, and their BL, TL and
                            ' standard-project columns are collapsed.
                            xNew.ItemsSource.Add(New DataObjectProjektPosition With {.GUID = Guid.NewGuid.ToString, .BZPGUID = String.Empty, .Datum = xProjekt.PrjStart.Value, .FM_Index = xItem.FM_Index, .NM = True, .Name = xItem.Bezeichnung, .Nummer = String.Empty, .PrjNr = xProjekt.PrjNr, .Typ = xItem.Typ, .VM = True, .IsBLTLVisible = False, .BL = False, .TL = False, .BLVisibility = Visibility.Collapsed, .TLVisibility = Visibility.Collapsed, .StdProjektVisibility = Visibility.Collapsed})

                            'ein Projekt (nur eins) mit den Mitarbeitern, die ihm zugeordnet wurden...
                            AppSettings.Projekte = New List(Of DataObjectProjekt)
                            AppSettings.Projekte.Add(xNew)
                            ' Saved per item, as for employees. Afterwards only the view model is
                            ' rebuilt, without a reload and without setting Refresh.
                            PlanData.ProjektData.SetDataProjekt(xProjekt.PrjNr, xProjekt.Reparatur, xProjekt.PrjStart.Value, Nothing, Nothing, True)

                        Next

                        'reset the viewmodel...
                        radschedWochenplanungProjekt.DataContext = New ViewModels.ViewModelWochenplanungProjekt(radschedWochenplanungProjekt, WochenplanungList, ArbAufTermine, DisplayArbAuftraegeWochenplan)

                    Case WoPlAction.Actions.MoveProject  'ein Projekt wird mit Datum auf ein anderes Projekt gezogen...
                        If xAction.Source <> "WochenplanProjekt" Then Exit Sub
                        ' Content1 and Content3 are the source project and date; Content2 and
                        ' Content4 are the target project and date.
                        Dim xProjektQ As ProjektResource = CType(xAction.Content1, ProjektResource)
                        Dim xProjektZ As ProjektResource = CType(xAction.Content2, ProjektResource)
                        Dim xDatumQ As Date = CType(xAction.Content3, Date)
                        Dim xDatumZ As Date = CType(xAction.Content4, Date)

                        'xProjektZ wurde bereits für den neuen Eintrag aus der DB gelesen, muss für das Löschen aber wieder auf das alte Datum...
                        Dim xprj = New WochenplanCopyOrMove
                        ' The dialog offers moving or copying to the target date. Cancel ends
                        ' here, Copy goes straight to saving the target, and Move first checks and
                        ' deletes the source.
                        With xprj
                            .txbInfoText.Text = "Bitte wählen Sie eine der folgenden Optionen aus: " & vbCrLf &
                                                "(Hinweis: beim Kopieren bleibt die ursprüngliche Planung am " & xDatumQ.ToString("dd.MM.yy") & " erhalten.)"
                            .radbtnMove.Content = "Verschieben des Projekts auf den " & xDatumZ.ToString("dd.MM.yy")
                            .radbtnCopy.Content = "Kopieren des Projekts auf den " & xDatumZ.ToString("dd.MM.yy")
                            .ShowDialog()

                            Select Case xprj.DialogResult
                                Case WochenplanCopyOrMove.DialogResultValue.Cancel
                                    Exit Sub
                                Case WochenplanCopyOrMove.DialogResultValue.PlanungCopy
                                    'kopieren...
                                Case WochenplanCopyOrMove.DialogResultValue.PlanungMove
                                    ' A move is refused when any source position for that day
                                    ' already has Stunden above zero, and then nothing is deleted
                                    ' or saved. A source project not found in the list is deleted
                                    ' without this check.
                                    Dim xProjekt As DataObjectProjekt = WochenplanungList.Find(Function(a As DataObjectProjekt) a.PrjNr = xProjektQ.PrjNr And a.Reparatur = xProjektQ.Reparatur And a.PrjStart.Value = xDatumQ)
                                    If Not IsNothing(xProjekt) Then
                                        For Each xit As DataObjectProjektPosition In xProjekt.ItemsSource
                                            If Not IsNothing(xit.Stunden) AndAlso xit.Stunden > 0 Then
                                                MessageBox.Show("das Verlagern von Projekt: " & xProjektQ.PrjNr & " (" & xProjektQ.Suchbegriff & ") ist nicht möglich da am: " & xDatumQ.ToString("dd.MM.yy") & " bereits Lohnwerte verbucht wurden.", "prüfe Lohnwerte (Nachkalkulation)...", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                                                Exit Sub
                                            End If
                                        Next
                                    End If
                                    'löschen...
                                    PlanData.ProjektData.DeleteProjekt(xProjektQ.PrjNr, xProjektQ.Reparatur, xDatumQ)
                            End Select
                            ' Both Copy and Move end by saving the target project at the target
                            ' date and reloading the week.
                            PlanData.ProjektData.SetDataProjekt(xProjektZ.PrjNr, xProjektZ.Reparatur, xDatumZ, Nothing, Nothing, False)
                            UpdateWeekView()

                        End With

                End Select

                Exit Sub
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub


#Region "Weekview Events"

    ''' <summary>
    ''' Reloads the displayed week. All planning projects come from PlanData, and each project's
    ''' PrjStart is reset to its first position's Datum; projects without positions keep theirs.
    ''' Wage values are then loaded for the week, and work orders are fetched day by day.
    ''' </summary>
    Public Sub UpdateWeekView()

        Try
            ' If this returns day D, the range loaded is D through D+6: seven days, both ends
            ' inclusive.
            Dim xStart As DateTime = Common.VB.Classes.DateTimeFunctions.GetDatumErsterTagWoche(AppSettings.SelectedDate)
            WochenplanungList = PlanData.ProjektData.GetDataProjekteTagesplanung(Nothing, False, True)
            For Each xItem As DataObjectProjekt In WochenplanungList
                If xItem.ItemsSource.Count > 0 Then xItem.PrjStart = xItem.ItemsSource(0).Datum
            Next

            Dim xErrTxt As String = String.Empty
            PlanData.ProjektData.GetDataLohnwerte(WochenplanungList, xErrTxt, xStart, DateAdd(DateInterval.Day, 6, xStart))
            ' Errors from the wage load are only reported; the method continues and still shows
            ' the week.
            If Not String.IsNullOrEmpty(xErrTxt) Then
                Dim xCaption As String = "Fehler beim Laden der Lohnwerte."
                CdMsgBox.ShowMsg(xCaption, "Fehlermeldung", xCaption & vbCrLf & vbCrLf & xErrTxt, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
            End If

            'Arbeitsaufträge, Termine und Rubriken...
            ArbAufTermine = New List(Of ViewModels.ArbeitsauftragViewModel)
            ' Each fetched entry is copied into a new ArbeitsauftragViewModel with Datum forced to
            ' the loop day, so every entry carries the day it was requested for.
            Dim xDate As Date = xStart
            Do While xDate <= DateAdd(DateInterval.Day, 6, xStart)
                Dim xList As List(Of ViewModels.ArbeitsauftragViewModel) = PlanData.ProjektData.GetDataArbeitsauftraegeTagesplanung(xDate, False)
                For Each xItem As ViewModels.ArbeitsauftragViewModel In xList
                    Dim xArbeitsauftrag As New ViewModels.ArbeitsauftragViewModel(New Common.VB.Data.Entities.Arbeitsauftrag)

                    xArbeitsauftrag.AdresseKey = xItem.AdresseKey
                    xArbeitsauftrag.ArbAufRubrikGUID = xItem.ArbAufRubrikGUID
                    xArbeitsauftrag.ArbeitsauftragGUID = xItem.ArbeitsauftragGUID
                    xArbeitsauftrag.AuftragKey = xItem.AuftragKey
                    xArbeitsauftrag.Datum = xDate
                    xArbeitsauftrag.Dokument = xItem.Dokument
                    xArbeitsauftrag.DokumentGUID = xItem.DokumentGUID
                    xArbeitsauftrag.RecordNr = xItem.RecordNr
                    xArbeitsauftrag.Rubrik = xItem.Rubrik

                    ArbAufTermine.Add(xArbeitsauftrag)
                Next
                xDate = DateAdd(DateInterval.Day, 1, xDate)
            Loop

            With radschedWochenplanungProjekt
                'Größe der Headers ermöglicht bei 0 die Optimierung wie Sybtemplates und DateLines überlagert...
                .ActiveViewDefinition.MinTimeRulerExtent = 0
                ' The scheduler moves to the same week start used for loading, so the shown range
                ' and the loaded data cover the same days.
                .CurrentDate = Common.VB.Classes.DateTimeFunctions.GetDatumErsterTagWoche(AppSettings.SelectedDate)
                ' A new view model replaces the old one, rebuilding the appointments from the
                ' freshly loaded lists.
                .DataContext = New ViewModels.ViewModelWochenplanungProjekt(radschedWochenplanungProjekt, WochenplanungList, ArbAufTermine, DisplayArbAuftraegeWochenplan)
            End With

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

#End Region

#End Region

#Region "Events radschedWochenplanungProjekt"

    'Überprüfung der Übernahme der Zuordnung zu durchgeführten Aktionen im Planprogramm...
    Private Sub Event_radschedWochenplanungProjekt_AppointmentDeleting(sender As Object, e As AppointmentDeletingEventArgs) Handles radschedWochenplanungProjekt.AppointmentDeleting

        ' Deletion is routed through ProjektDeleteWithFeedback. The project is matched by Url
        ' prefix and number plus a PrjStart equal to the appointment start. For a match, the
        ' scheduler's own delete is cancelled, and the list entry is removed only if the
        ' subscriber did not set UserCanceled. Without a match, the scheduler deletes normally.
        Try

            Dim xUrl As String = CType(e.Appointment, Appointment).Url
            Dim xDate As Date = e.Appointment.Start

            ' Urls shorter than two characters cannot hold both the repair prefix and a number, so
            ' they are left to the scheduler.
            If Not IsNothing(xUrl) AndAlso xUrl.Length >= 2 Then
                Dim xReparatur As Boolean = xUrl.StartsWith("R")
                Dim xNr As String = xUrl.Substring(1)
                Dim xProjekt As DataObjectProjekt = WochenplanungList.Find(Function(a As DataObjectProjekt) a.PrjNr = xNr And a.Reparatur = xReparatur And a.PrjStart.Value = xDate)

                If Not IsNothing(xProjekt) Then

                    ' SelectedDate is set to the appointment start before raising, so the shared
                    ' setting names the day being deleted while subscribers run.
                    AppSettings.SelectedDate = xDate
                    Dim xPrjDeleteWithFeedbackEventArgs As New PrjDeleteWithFeedbackEventArgs With {.DeleteWithDialog = True}
                    RaiseEvent ProjektDeleteWithFeedback(xProjekt, xPrjDeleteWithFeedbackEventArgs)

                    If Not xPrjDeleteWithFeedbackEventArgs.UserCanceled Then
                        WochenplanungList.Remove(xProjekt)
                        radschedWochenplanungProjekt.DataContext = New ViewModels.ViewModelWochenplanungProjekt(radschedWochenplanungProjekt, WochenplanungList, ArbAufTermine, DisplayArbAuftraegeWochenplan)
                    End If

                    ' Cancelling the control's own delete leaves removal to the rebuilt view
                    ' model, which no longer contains the project once deletion went ahead.
                    e.Cancel = True
                    e.Handled = True
                End If

            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub


    ''' <summary>
    ''' Replaces the scheduler's built-in dialogs. The appointment editor is suppressed and
    ''' ProjektEdit opens for the selected appointment instead. Other scheduler dialogs are
    ''' cancelled with a default result of True, so their action proceeds without a prompt.
    ''' </summary>
    Private Sub Event_radschedWochenplanung_ShowDialog(sender As Object, e As ShowDialogEventArgs) Handles radschedWochenplanungProjekt.ShowDialog

        Try
            Dim AppEv As Appointment = CType(CType(sender, RadScheduleView).SelectedAppointment, Appointment)

            If TypeOf e.DialogViewModel Is AppointmentDialogViewModel Then
                e.Cancel = True
                If Not IsNothing(AppEv) Then ProjektEdit(AppEv)

            ElseIf TypeOf e.DialogViewModel Is SchedulerDialogViewModel Then
                e.DefaultDialogResult = True
                e.Cancel = True
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Attached only while VisibilityChangedToWeekView is True. On navigation it stores the first
    ''' day of the newly visible week as SelectedDate, so UpdateWeekView loads the week the user
    ''' moved to.
    ''' </summary>
    Private Sub Event_radschedWochenplanung_VisibleRangeChanged(sender As Object, e As EventArgs)

        Try
            AppSettings.SelectedDate = Common.VB.Classes.DateTimeFunctions.GetDatumErsterTagWoche(radschedWochenplanungProjekt.VisibleRange.Start)
            UpdateWeekView()

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' The main window raises this with the new visibility as a boxed Boolean sender. The view
    ''' model is rebuilt from the already loaded lists with that value, without reloading.
    ''' </summary>
    Private Sub Event_VisibilityArbAuftraege(sender As Object, e As EventArgs)

        Try
            Dim xVisible As Boolean = DirectCast(sender, Boolean)
            radschedWochenplanungProjekt.DataContext = New ViewModels.ViewModelWochenplanungProjekt(radschedWochenplanungProjekt, WochenplanungList, ArbAufTermine, xVisible)

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Always cancelled, so appointments cannot be edited inside the scheduler. Changes go through
    ''' ProjektEdit and the drop handlers.
    ''' </summary>
    Private Sub Event_radschedWochenplanungProjekt_AppointmentEditing(sender As Object, e As AppointmentEditingEventArgs) Handles radschedWochenplanungProjekt.AppointmentEditing
        e.Cancel = True
    End Sub

#End Region

End Class
