' Drives the employee week-planning schedule view. UpdateWeekView reloads all planned projects,
' their wage values and the week's work orders into the shared WochenplanungList and
' ArbAufTermine, then sets a new ViewModelWochenplanungMitarbeiter as the ScheduleView's
' DataContext. Drops reported by DragDropDataConverterWochenplan arrive in UpdateAfterDropEvent,
' which adds employee, vehicle or machine positions to a project in that list, saves the project
' through ProjektData and usually reloads the week. Opening an appointment leads to ProjektEdit
' and a WochenplanPrjDetail window; deleting one asks which employees to remove and raises
' ProjektDeleteWithFeedback. Range changes and work-order visibility are followed only while
' VisibilityChangedToWeekView is True, because that setter attaches and detaches those handlers,
' and several steps pass data on through AppSettings.Projekte and AppSettings.SelectedDate.
Imports System.ComponentModel
Imports Common.VB.Classes
Imports Common.VB.Data.Entities
Imports DataObjects
Imports PlanData
Imports Telerik.Windows
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.GridView
Imports Telerik.Windows.Controls.ScheduleView
Imports ViewModels


''' <summary>
''' Code-behind of the week-plan control. The two shared lists are common to every instance and are
''' replaced wholesale by UpdateWeekView, so a project object taken from WochenplanungList before a
''' call to UpdateWeekView no longer belongs to the list afterwards.
''' </summary>
Public Class WochenplanungMitarbeiter


#Region "Member"

    ''' <summary>
    ''' Backing field of DisplayArbAuftraegeWochenplan; it is passed as the last argument of most
    ''' view models built in this class.
    ''' </summary>
    Private _DisplayArbAuftraegeWochenplan As Boolean

    ''' <summary>
    ''' Backing field of Refresh, which UpdateAfterDropEvent sets to True after it has saved an
    ''' added position.
    ''' </summary>
    Private _Refresh As Boolean

    ''' <summary>
    ''' Backing field of VisibilityChangedToWeekView; the property setter, not this field, attaches
    ''' or detaches the handlers.
    ''' </summary>
    Private _VisibilityChangedToWeekView As Boolean

    ''' <summary>
    ''' speichert alle Projekte, für welche im Angezeigten Zeitraum Termine vorliegen
    ''' </summary>
    Public Shared Property WochenplanungList As List(Of DataObjects.DataObjectProjekt)

    ''' <summary>
    ''' Work orders of the displayed week, one ArbeitsauftragViewModel per order and day, rebuilt by
    ''' UpdateWeekView for the seven days from the week's first day and handed to every view model
    ''' built here.
    ''' </summary>
    Public Shared Property ArbAufTermine As List(Of ViewModels.ArbeitsauftragViewModel)

    ''' <summary>
    ''' Answer of GetOptionSelectMitarbeiter when moving an appointment. MitarbeiterCancel is the
    ''' first member, so it is also the enum's zero default and the result when the dialog closes
    ''' without a button click.
    ''' </summary>
    Public Enum OptionsSelectMitarbeiter
        MitarbeiterCancel
        MitarbeiterSingle
        MitarbeiterAll
    End Enum

    ''' <summary>
    ''' Answer of GetOptionDeleteMitarbeiter; same layout as OptionsSelectMitarbeiter, with
    ''' MitarbeiterCancel as the zero default.
    ''' </summary>
    Public Enum OptionsDeleteMitarbeiter
        MitarbeiterCancel
        MitarbeiterSingle
        MitarbeiterAll
    End Enum

#End Region 'Member

#Region "Events"

    ''' <summary>
    ''' wird benötigt, um nach Drapdrop einen Refresh des Wochenplans durchzuführen
    ''' </summary>
    Public Shared Event UpdateAfterDragDrop As EventHandler

    ''' <summary>
    ''' wird ausgelöst, wenn ein Projekt gelöscht werden soll
    ''' </summary>
    Public Shared Event ProjektDelete As EventHandler

    ''' <summary>
    ''' wird ausgelöst, wenn ein Projekt gelöscht werden soll
    ''' </summary>
    Public Shared Event ProjektDeleteWithFeedback As EventHandler

    Public Shared Event EventDragInitialize As EventHandler

#End Region

#Region "Properties"


    ''' <summary>
    ''' Whether work orders appear in the schedule; it is read each time a view model is built, so a
    ''' change takes effect only at the next rebuild.
    ''' </summary>
    Public Property DisplayArbAuftraegeWochenplan() As Boolean
        Get
            Return _DisplayArbAuftraegeWochenplan
        End Get
        Set(ByVal value As Boolean)
            _DisplayArbAuftraegeWochenplan = value

        End Set
    End Property

    ''' <summary>
    ''' Casts the application's main window to Main; CType throws InvalidCastException if the main
    ''' window is of another type.
    ''' </summary>
    Private ReadOnly Property MainWindow() As Main
        Get
            Return CType(Application.Current.MainWindow, Main)
        End Get
    End Property

    ''' <summary>
    ''' Set to True by UpdateAfterDropEvent only on paths that saved a project through
    ''' ProjektData.SetDataProjekt.
    ''' </summary>
    Public Property Refresh() As Boolean
        Get
            Return _Refresh
        End Get
        Set(ByVal value As Boolean)
            _Refresh = value

        End Set
    End Property

    ''' <summary>
    ''' While True, range changes of the schedule and Main.InformWochenplanArbAuftraege
    ''' notifications are handled here, and setting True also reloads the week at once. Setting
    ''' False removes both handlers, so the view then stops reloading when the user navigates.
    ''' </summary>
    Public Property VisibilityChangedToWeekView() As Boolean
        Get
            Return _VisibilityChangedToWeekView
        End Get
        Set(ByVal value As Boolean)
            _VisibilityChangedToWeekView = value
            If _VisibilityChangedToWeekView = True Then
                ' Navigating to another week in the ScheduleView then reloads data through
                ' Event_radschedWochenplanung_VisibleRangeChanged.
                AddHandler radschedWochenplanungMitarbeiter.VisibleRangeChanged, AddressOf Event_radschedWochenplanung_VisibleRangeChanged
                ' Main.InformWochenplanArbAuftraege is a shared event; its handler here receives
                ' the display flag as the sender argument.
                AddHandler Main.InformWochenplanArbAuftraege, AddressOf Event_VisibilityArbAuftraege
                ' bei Wochenplan auch Wochenansicht updaten
                UpdateWeekView()
            Else
                ' RemoveHandler with the same AddressOf targets detaches the handlers added in the
                ' True branch; removing a handler that is not attached has no effect.
                RemoveHandler radschedWochenplanungMitarbeiter.VisibleRangeChanged, AddressOf Event_radschedWochenplanung_VisibleRangeChanged
                RemoveHandler Main.InformWochenplanArbAuftraege, AddressOf Event_VisibilityArbAuftraege
            End If

        End Set
    End Property

#End Region

    ''' <summary>
    ''' The drag-drop subscription is made once per instance, regardless of
    ''' VisibilityChangedToWeekView, so drops are processed even while the week view is not active.
    ''' </summary>
    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' nach Drag/Drop-Operation die Wochenansicht updaten
        RegisterDragDropEvents()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub


    ''' <summary>
    ''' Opens the detail window for the project behind an appointment. The project must be in
    ''' WochenplanungList and own a position dated on the appointment's start day; otherwise nothing
    ''' is shown. Any exception is reported through CdMsgBox.ShowErr and ends the method without a
    ''' reload.
    ''' </summary>
    Private Sub ProjektEdit(pApp As Appointment)
        Try
            Dim winPlanerProj As New WochenplanPrjDetail

            ' prüfen, ob die Appnk. einen Projekt- oder Reparaturtermin darstellt
            If Not (String.IsNullOrEmpty(pApp.Url)) Then
                ' An empty or missing Url leaves the method without action. The first character
                ' "R" sets blnProjekt, which is matched against Reparatur, and the rest is PrjNr;
                ' e.g. Url "R1234" looks for PrjNr "1234" with Reparatur True, any other first
                ' character for Reparatur False.
                Dim blnProjekt As Boolean = pApp.Url.Substring(0, 1) = "R"
                Dim strPrjNr As String = pApp.Url.Substring(1)
                ' Keeps only the date part of the appointment start; e.g. a start at 07:30 becomes
                ' midnight of the same day, so it matches positions whose Datum has no time part.
                Dim datAppStart As Date = New Date(DatePart(DateInterval.Year, pApp.Start), DatePart(DateInterval.Month, pApp.Start), DatePart(DateInterval.Day, pApp.Start))
                ' Declared outside the loop because the For Each uses it as its control variable,
                ' so after the loop it still holds the last project visited.
                Dim objPrj As DataObjectProjekt = Nothing
                Dim blnTerminExists As Boolean = False
                ' Prjekt in WochenplanungList finden
                For Each objPrj In WochenplanungList
                    If objPrj.PrjNr = strPrjNr AndAlso objPrj.Reparatur = blnProjekt Then
                        If objPrj.ItemsSource.Count > 0 Then
                            ' prüfen, ob der Termin zu diesem Projekt vorhande ist
                            For Each objPosition In objPrj.ItemsSource
                                ' Exact Date comparison: a position matches only if its Datum is
                                ' at midnight of the appointment's day.
                                If objPosition.Datum = datAppStart Then
                                    blnTerminExists = True
                                    ' Exit For leaves only the inner position loop; the check
                                    ' after it leaves the project loop.
                                    Exit For
                                End If
                            Next
                        End If
                        If blnTerminExists Then Exit For
                    End If
                Next
                ' Without a match the loop variable still points at the last project of the list,
                ' so it is reset here to keep that project from being opened.
                If Not blnTerminExists Then objPrj = Nothing

                ' Projektdetails anzeigen
                If Not IsNothing(objPrj) Then
                    ' The same width of 225 is written to each position, to the header column and
                    ' to RestoreColWidthBezeichnung, so rows and header stay aligned.
                    Dim strStdBezeichnungColWidth As Integer = 225
                    objPrj.ItemsSource.ForEach(Sub(f) f.StdBezeichnungColWidth = strStdBezeichnungColWidth)
                    winPlanerProj.ucWinPlanerProjekt.colBezeichnungHeader.Width = New GridLength(strStdBezeichnungColWidth)

                    ' zunächst die Liste der DataObjectProjektDaten eines einzelnen Projekts aufbauen
                    AppSettings.Projekte = New List(Of DataObjectProjekt)
                    AppSettings.Projekte.Add(objPrj)

                    ' nun das Durchscrollen in WinPlanerProjekt über die PrjList deaktivieren
                    AppSettings.SelectedDate = objPrj.PrjStart.Value

                    With winPlanerProj

                        .ucWinPlanerProjekt.RestoreColWidthBezeichnung = strStdBezeichnungColWidth

                        ' PrjNr "99999999" is treated as the standard project throughout this
                        ' class: the window is titled Standardprojekte, the start picker, the
                        ' picture, note and weather tabs and three buttons are hidden, and the BL
                        ' and TL columns shrink to zero width.
                        If objPrj.PrjNr = "99999999" Then
                            .Title = "Standardprojekte"
                            With winPlanerProj.ucWinPlanerProjekt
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

                            ' Title is PrjNr plus the search term in brackets when there is one;
                            ' e.g. PrjNr "1234" with Suchbegriff "Halle" gives "1234 [Halle]",
                            ' with an empty Suchbegriff just "1234".
                            .Title = objPrj.PrjNr & If(Not String.IsNullOrEmpty(objPrj.Suchbegriff), " [" & objPrj.Suchbegriff & "]", String.Empty)

                        End If
                        .WindowStartupLocation = WindowStartupLocation.CenterScreen
                        ' The full Url, including its first character, is stored in the project
                        ' tab's Tag.
                        .ucWinPlanerProjekt.radtabProjekt.Tag = pApp.Url

                        .ucWinPlanerProjekt.txtInfotext.Text = objPrj.ZusatzInfoboard

                        ' ohne Projektstart können keine Lohnwerte geladen werden; sie sind aber für die Projektansicht mit Stunden erforderlich
                        If IsNothing(objPrj.PrjStart) Then
                            ' Writes a fixed start at midnight into the project itself when none
                            ' exists, so PrjStart.Value below cannot fail.
                            objPrj.PrjStart = New Date(2000, 1, 1, 0, 0, 0)
                        End If

                        ' Only hour and minute of the start go into the time picker; seconds are
                        ' set to zero.
                        Dim tsPrjBeginnZeit As New TimeSpan(DatePart(DateInterval.Hour, objPrj.PrjStart.Value), DatePart(DateInterval.Minute, objPrj.PrjStart.Value), 0)
                        .ucWinPlanerProjekt.raddtpPrjBeginn.SelectedTime = tsPrjBeginnZeit

                        .ucWinPlanerProjekt.Name = "WinPlanerProjekt"
                        .ucWinPlanerProjekt.Tag = objPrj.PrjNr

                        .ucWinPlanerProjekt.Reparatur = objPrj.Reparatur
                        ' The list is assigned without copying, so edits made in the window change
                        ' the position objects held in WochenplanungList directly.
                        .ucWinPlanerProjekt.radlstProjekt.ItemsSource = objPrj.ItemsSource

                        .ucWinPlanerProjekt.lblColHeaderBL.Content = My.Settings.ProjektColHeader1
                        .ucWinPlanerProjekt.lblColHeaderTL.Content = My.Settings.ProjektColHeader2

                        ' ermittelt alle Bauphasen eines Proejkts
                        Dim lstBezeichnungenBauphasen As New List(Of String)
                        ' Collects each distinct Bauphase name referenced through a position's
                        ' BZPGUID; positions without BZPGUID or whose GUID is not found in
                        ' AppSettings.Bauphasen are skipped, and the IndexOf check keeps
                        ' duplicates out.
                        For Each objEntry As DataObjectProjektPosition In objPrj.ItemsSource
                            If Not String.IsNullOrEmpty(objEntry.BZPGUID) Then
                                Dim objBZP As DataObjects.DataObjectBauphase = AppSettings.Bauphasen.Find(Function(f) f.BZPGUID = objEntry.BZPGUID)
                                If Not IsNothing(objBZP) AndAlso lstBezeichnungenBauphasen.IndexOf(objBZP.Bezeichnung) < 0 Then lstBezeichnungenBauphasen.Add(objBZP.Bezeichnung)
                            End If
                        Next

                        ' die Bauphase bzw. Bauphasen anzeigen
                        Dim strBauphasen As String = "Bauphasen: "
                        ' Names are joined with ", " and the trailing separator is cut off; e.g.
                        ' phases A and B give "Bauphasen: A, B". Without phases the text becomes
                        ' "Bauphasen:  keine" with two spaces, because the prefix already ends in
                        ' one.
                        If lstBezeichnungenBauphasen.Count > 0 Then
                            For Each strItem In lstBezeichnungenBauphasen
                                strBauphasen &= strItem & ", "
                            Next
                            strBauphasen = strBauphasen.Substring(0, strBauphasen.Length - 2)

                        Else
                            strBauphasen &= " keine"
                        End If

                        .ucWinPlanerProjekt.txbBauphasen.Text = strBauphasen

                        ' The fixed end date is shown as dd.MM.yy only for non-standard projects
                        ' that have one; otherwise the text block is collapsed. And evaluates both
                        ' operands, which causes no side effects here.
                        If objPrj.PrjEndeFix.HasValue And (objPrj.PrjNr <> "99999999") Then
                            .ucWinPlanerProjekt.txbFixTermin.Text = " Fixtermin: " & objPrj.PrjEndeFix.Value.ToString("dd.MM.yy") & Space(1)
                        Else
                            .ucWinPlanerProjekt.txbFixTermin.Visibility = Visibility.Collapsed
                        End If

                        ' The window is modal, so the week view is reloaded only after it closes.
                        .ShowDialog()

                        UpdateWeekView()

                    End With
                End If

            End If

        Catch ex As Exception
            ' A missing WochenplanungList or any other exception is shown here, and no reload
            ' happens.
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Registriert die Event-Handler für das Drag-and-Drop-Verhalten.
    ''' </summary>
    Private Sub RegisterDragDropEvents()
        ' Subscribes to the shared UpdateAfterDragDrop event of DragDropDataConverterWochenplan;
        ' this class never removes the handler, so every constructed instance stays subscribed and
        ' receives each drop notification.
        AddHandler DragDropDataConverterWochenplan.UpdateAfterDragDrop, AddressOf UpdateAfterDropEvent
    End Sub

    ''' <summary>
    ''' Applies a drop described by a WoPlAction passed as sender. Each case acts only when Source
    ''' is "WochenplanMitarbeiter", and Content1 to Content3 carry different types per action, as
    ''' cast in each case. Senders of other types are ignored, and every exception is reported by
    ''' CdMsgBox.ShowErr.
    ''' </summary>
    Private Sub UpdateAfterDropEvent(sender As Object, e As EventArgs)
        Try

            Dim objMainWindow As Main = CType(Application.Current.MainWindow, Main)

            ' Projektliste updaten = hinzufügen
            If TypeOf (sender) Is WoPlAction Then
                Dim action = CType(sender, WoPlAction)

                ' Actions other than the five handled cases pass through without effect.
                Select Case action.Action
                    Case WoPlAction.Actions.InsertProjekt ' MitarbeiterProjekt

                        If action.Source = "WochenplanMitarbeiter" Then

                            Dim objSource = CType(action.Content1, DataObjects.DataObjectProjekt)
                            Dim objTarget = CType(action.Content2, MitarbeiterResource)
                            ' A project is identified by the triple PrjStart, PrjNr and Reparatur;
                            ' And evaluates all three comparisons.
                            Dim objProj = WochenplanungList.Find(Function(f) f.PrjStart = objSource.PrjStart And f.PrjNr = objSource.PrjNr And f.Reparatur = objSource.Reparatur)

                            ' Vorgangscheck: Projekt der Liste hinzufügen
                            If IsNothing(objProj) Then

                                ' das Projekt in die Liste aufnehmen
                                Dim objTmp As DataObjects.DataObjectProjekt = DataObjectProjekt.DeepCopyDataObjectProjekt(objSource)
                                ' A deep copy is stored, so the positions added below go to the
                                ' copy and not to the dragged source object.
                                WochenplanungList.Add(objTmp)
                                If IsNothing(objTmp.ItemsSource) Then
                                    objTmp.ItemsSource = New List(Of DataObjectProjektPosition)
                                End If

                                ' The second search with the same key returns the copy just added,
                                ' because the copy carries the source's key values.
                                objProj = WochenplanungList.Find(Function(f) f.PrjStart = objSource.PrjStart And f.PrjNr = objSource.PrjNr And f.Reparatur = objSource.Reparatur)

                            End If

                            ' prüfen, ob der Mitarbeiter bereits diesem Projekt zugeordnet ist 
                            Dim objMitarb = objProj.ItemsSource.Find(Function(f) f.Typ = Settings.PositionTyp.Mitarbeiter And f.Nummer = objTarget.Nummer)
                            ' An employee already on this project ends the handler without saving
                            ' or refreshing anything.
                            If Not IsNothing(objMitarb) Then Exit Sub

                            ' Projekttyp abhängige Lohnartenliste holen
                            Dim objLohnarten As List(Of DataObjects.DataObjectLohnart)
                            ' The three branches pick the GetNewLohnartenInstance flag pair. The
                            ' standard project gets one pair, other projects when
                            ' EvdaVelInterface reports ZeitAppRegistriert get another, and all
                            ' remaining projects a third.
                            If objProj.PrjNr = "99999999" Then
                                objLohnarten = DataObjects.DataObjectLohnart.GetNewLohnartenInstance(True, True)
                            ElseIf EvdaVelInterface.Instance.ZeitAppRegistriert Then
                                objLohnarten = DataObjects.DataObjectLohnart.GetNewLohnartenInstance(False, False)
                            Else
                                objLohnarten = DataObjects.DataObjectLohnart.GetNewLohnartenInstance(True, False)
                            End If

                            ' For regular projects the standard-project fields stay 0 and empty;
                            ' for the standard project they are filled for index 1000 through
                            ' GetStdProjektBezeichnung and GetSelectedIndexProjektStandard.
                            Dim intStdProjektIndex As Integer = 0
                            Dim strStdProjektBezeichnung As String = String.Empty
                            Dim strBezeichnungStd As String = String.Empty
                            Dim intStdPrjIndex As Integer = 0
                            If objProj.PrjNr = "99999999" Then
                                Dim strAnsprechpartner As String = ""
                                strStdProjektBezeichnung = AppSettings.GetStdProjektBezeichnung(1000, strAnsprechpartner, strBezeichnungStd)
                                intStdPrjIndex = 1000
                                intStdProjektIndex = DataObjectProjektStandard.GetSelectedIndexProjektStandard(intStdPrjIndex)
                            End If

                            With objProj.ItemsSource
                                ' New employee position dated at the project start, with zero
                                ' hours, BL and TL off and NM and VM on; ProjekteStandard carries
                                ' AppSettings.ProjektListStandard only for the standard project.
                                .Add(New DataObjectProjektPosition() With {
                                         .BL = False,
                                         .GUID = Guid.NewGuid.ToString,
                                         .Datum = objSource.PrjStart.Value,
                                         .FM_Index = 0, ' wo das vom Mitarbeiter kommt, weiß ich nicht und hier braucht es das nicht
                                         .NM = True,
                                         .Name = objTarget.DisplayName,
                                         .Nummer = objTarget.Nummer,
                                         .PrjNr = objSource.PrjNr,
                                         .ProjekteStandard = If(objProj.PrjNr = "99999999", AppSettings.ProjektListStandard, Nothing),
                                         .ProjektStandardSelectedIndex = intStdProjektIndex,
                                         .StdPrjIndex = intStdPrjIndex,
                                         .StdPrjBezeichnung = strStdProjektBezeichnung,
                                         .StdLohnart = objLohnarten,
                                         .Stunden = 0,
                                         .TL = False,
                                         .Typ = Settings.PositionTyp.Mitarbeiter,
                                         .VM = True
                                         })
                            End With

                            ' Projekt in AppSettings-Liste aufnehmen
                            AppSettings.Projekte = New List(Of DataObjectProjekt)
                            ' AppSettings.Projekte is replaced by a one-element list holding this
                            ' project right before the save, as in every save of this handler.
                            AppSettings.Projekte.Add(objProj)

                            ' Projekt in CommonPlanBZP-DB sichern
                            ProjektData.SetDataProjekt(objProj.PrjNr, objProj.Reparatur, objProj.PrjStart.Value, Nothing, Nothing, True)

                            ' The duplicate-employee path above returns before this point, so
                            ' Refresh is set only after a save.
                            Me.Refresh = True

                            ' Kennzeichnung, dass die dat.Liste geändert wurde, um Grid zu refreshe, in Combobox in Wochenansicht zu aktualisieren
                            radschedWochenplanungMitarbeiter.DataContext = New ViewModels.ViewModelWochenplanungMitarbeiter(radschedWochenplanungMitarbeiter, WochenplanungList, ArbAufTermine, DisplayArbAuftraegeWochenplan)

                            ' 28.02.2018 gemäß aktuell gültigem Datum aktualisieren
                            UpdateWeekView()

                        End If

                    Case WoPlAction.Actions.InsertStandardProjekt ' MitarbeiterProjektAuswahl

                        If action.Source = "WochenplanMitarbeiter" Then

                            Dim objSource = CType(action.Content1, DataObjects.DataObjectProjektStandard)
                            ' Only an empty standard project with the dropped PrjStart is added to
                            ' the in-memory list; no position is created, nothing is saved through
                            ' ProjektData and no reload follows in this case.
                            Dim objProj As New DataObjects.DataObjectProjekt With {.Aktiviert = True,
                                .Arbeitsauftrag = False,
                                .ItemsSource = New List(Of DataObjects.DataObjectProjektPosition),
                                .PrjNr = "99999999",
                                .Reparatur = False,
                                .PrjStart = objSource.PrjStart}

                            WochenplanungList.Add(objProj)

                            ' Kennzeichnung, dass die dat.Liste geändert wurde, um Grid zu refreshe, in Combobox in Wochenansicht zu aktualisieren
                            radschedWochenplanungMitarbeiter.DataContext = New ViewModels.ViewModelWochenplanungMitarbeiter(radschedWochenplanungMitarbeiter, WochenplanungList, ArbAufTermine, DisplayArbAuftraegeWochenplan)

                        End If

                    Case WoPlAction.Actions.InsertMA ' MitarbeitContainerDrop

                        If action.Source = "WochenplanMitarbeiter" Then

                            ' Content1 may be Nothing; Content3 is the drop day, converted with
                            ' CDate.
                            Dim objProj = CType(action.Content1, DataObjects.DataObjectProjekt)
                            Dim objSource = CType(action.Content2, MitarbeiterResource)
                            Dim datDrop = CDate(action.Content3)

                            If IsNothing(objProj) Then

                                ' Without a target project, a new standard project starting on the
                                ' drop day is created and added to WochenplanungList.
                                objProj = New DataObjects.DataObjectProjekt With {.PrjNr = "99999999",
                                    .Reparatur = False,
                                    .PrjStart = datDrop,
                                    .ItemsSource = New List(Of DataObjects.DataObjectProjektPosition)
                                    }

                                WochenplanungList.Add(objProj)

                            End If

                            Dim lstTarget As New List(Of DataObjects.DataObjectMitarbeiter)

                            ' Zielprojektliste aufbauen
                            Dim objTarget = AppSettings.Mitarbeiter.Find(Function(f) f.Nummer = objSource.Nummer)
                            If Not IsNothing(objTarget) Then
                                lstTarget.Add(objTarget)
                            End If

                            ' die aktuelle Selektion - die übergeordnete, Mutterklasse Main steuert die Selektion - aufheben und dann das Feld an der Zielposition selektieren
                            objMainWindow.radgrdMitarbeiter.UnselectAll()

                            ' Looks the project up again by its key: for a newly created project
                            ' this returns that same object, for a passed one the list entry with
                            ' equal key.
                            Dim objProjektWoPl = WochenplanungList.Find(Function(f) f.PrjStart = objProj.PrjStart And f.PrjNr = objProj.PrjNr And f.Reparatur = objProj.Reparatur)

                            If Not IsNothing(objProjektWoPl) Then

                                For Each objTargetItem In lstTarget

                                    ' Vorgangscheck: prüfen, ob das Projekt/Standardprojekt nur noch mit einer Position an diesem Datum vorhanden ist
                                    ' Ist diese eine Position ein Mitarbeiter, der per DragDrop übernommen werden soll, die daraus resultierende Position löschen
                                    Dim blnMoveMitarbeiter As Boolean = True

                                    ' The employee is skipped if an employee position with the
                                    ' same Nummer already belongs to this project.
                                    If objProjektWoPl.ItemsSource.Count > 0 Then

                                        For Each objPos In objProjektWoPl.ItemsSource
                                            If objPos.Typ = Settings.PositionTyp.Mitarbeiter And (objPos.Nummer = objTargetItem.Nummer) Then
                                                blnMoveMitarbeiter = False
                                                Exit For
                                            End If

                                        Next

                                    End If
                                    If blnMoveMitarbeiter Then

                                        ' Vorgangscheck: Mitarbeiter, der versucht wird zu übernehmen in anderen Projekten desselben Tages vorhanden ist; Nachfrage
                                        Dim lstProjektWoPl As List(Of DataObjectProjekt) = WochenplanungList.FindAll(Function(f) f.PrjStart = objProj.PrjStart.Value)

                                        ' All projects with the same PrjStart are checked, this
                                        ' one included. For each one holding the employee the user
                                        ' decides: Yes stops checking and adds, Cancel ends the
                                        ' whole handler, and No marks the employee as not added
                                        ' while the loop keeps checking the remaining projects.
                                        If lstProjektWoPl.Count > 0 Then
                                            For Each objProjektInList In lstProjektWoPl
                                                Dim objPos = objProjektInList.ItemsSource.Find(Function(f) f.Typ = Settings.PositionTyp.Mitarbeiter And (f.Nummer = objTargetItem.Nummer))
                                                If Not IsNothing(objPos) Then
                                                    ' The standard number appears as the word
                                                    ' Standardprojekt in the question.
                                                    Dim dlgrResult = MessageBox.Show(objTargetItem.Name1 & " wurde bereits dem Projekt: " & If(objPos.PrjNr = "99999999", "Standardprojekt", objPos.PrjNr) & " zugeordnet." & vbCrLf & "Mitarbeiter dennoch übernehmen?", "prüfe Mitarbeiterzuordnung...", MessageBoxButton.YesNoCancel, MessageBoxImage.Question)
                                                    Select Case dlgrResult
                                                        Case MessageBoxResult.Yes
                                                            Exit For
                                                        Case MessageBoxResult.Cancel
                                                            Exit Sub
                                                        Case MessageBoxResult.No
                                                            blnMoveMitarbeiter = False
                                                    End Select
                                                End If
                                            Next

                                        End If
                                        If blnMoveMitarbeiter Then

                                            ' Projekttyp abhängige Lohnartenliste holen
                                            Dim objLohnarten As List(Of DataObjects.DataObjectLohnart)
                                            ' Same three-way Lohnarten selection as in the
                                            ' InsertProjekt case.
                                            If objProj.PrjNr = "99999999" Then
                                                objLohnarten = DataObjects.DataObjectLohnart.GetNewLohnartenInstance(True, True)
                                            ElseIf EvdaVelInterface.Instance.ZeitAppRegistriert Then
                                                objLohnarten = DataObjects.DataObjectLohnart.GetNewLohnartenInstance(False, False)
                                            Else
                                                objLohnarten = DataObjects.DataObjectLohnart.GetNewLohnartenInstance(True, False)
                                            End If

                                            Dim intStdProjektIndex = 0
                                            Dim strStdProjektBezeichnung = String.Empty
                                            Dim strStdProjektKunde = String.Empty
                                            Dim intStdPrjIndex As Integer = 0
                                            ' Tests objProjektWoPl, while the Lohnarten choice
                                            ' above tests objProj; both carry the same PrjNr
                                            ' because the lookup key includes it.
                                            If objProjektWoPl.PrjNr = "99999999" Then
                                                Dim strAnsprechpartner As String = ""
                                                strStdProjektBezeichnung = AppSettings.GetStdProjektBezeichnung(1000, strAnsprechpartner, strStdProjektKunde)
                                                intStdPrjIndex = 1000
                                                intStdProjektIndex = DataObjectProjektStandard.GetSelectedIndexProjektStandard(intStdPrjIndex)
                                            End If

                                            With objProjektWoPl.ItemsSource
                                                ' Same field set as in InsertProjekt, with the
                                                ' employee's Name1 as name and the project start as
                                                ' date.
                                                .Add(New DataObjectProjektPosition() With {
                                                     .BL = False,
                                                     .GUID = Guid.NewGuid.ToString,
                                                     .Datum = objProj.PrjStart.Value,
                                                     .FM_Index = 0,
                                                     .NM = True,
                                                     .Name = objTargetItem.Name1,
                                                     .Nummer = objTargetItem.Nummer,
                                                     .PrjNr = objProj.PrjNr,
                                                     .ProjekteStandard = If(objProjektWoPl.PrjNr = "99999999", AppSettings.ProjektListStandard, Nothing),
                                                     .ProjektStandardSelectedIndex = intStdProjektIndex,
                                                     .StdPrjIndex = intStdPrjIndex,
                                                     .StdPrjBezeichnung = strStdProjektBezeichnung,
                                                     .StdLohnart = objLohnarten,
                                                     .Stunden = 0,
                                                     .TL = False,
                                                     .Typ = Settings.PositionTyp.Mitarbeiter,
                                                     .VM = True
                                                 })
                                            End With

                                            ' Position "Mitarbeiter in diesem Tag" entfernen, da obsolet
                                            Dim objPosMitarbInDay = objProjektWoPl.ItemsSource.Find(Function(f) f.Typ = Settings.PositionTyp.Mitarbeiter And f.Nummer = "9999")

                                            ' Once a real employee has been added, the employee
                                            ' position with Nummer "9999" is removed from the
                                            ' project, if there is one.
                                            If Not IsNothing(objPosMitarbInDay) Then objProjektWoPl.ItemsSource.Remove(objPosMitarbInDay)

                                            ' Projekt in AppSettings-Liste aufnehmen
                                            AppSettings.Projekte = New List(Of DataObjectProjekt)
                                            ' AppSettings.Projekte gets objProjektWoPl, while the
                                            ' save below uses objProj's key; both keys are equal
                                            ' because the lookup matched on them.
                                            AppSettings.Projekte.Add(objProjektWoPl)

                                            ' Projekt in CommonPlanBZP-DB sichern
                                            ProjektData.SetDataProjekt(objProj.PrjNr, objProj.Reparatur, objProj.PrjStart.Value, Nothing, Nothing, True)

                                            Me.Refresh = True

                                        End If


                                    End If
                                Next

                                ' Kennzeichnung, dass die dat.Liste geändert wurde, um Grid zu refreshe, in Combobox in Wochenansicht zu aktualisieren
                                radschedWochenplanungMitarbeiter.DataContext = New ViewModels.ViewModelWochenplanungProjekt(radschedWochenplanungMitarbeiter, WochenplanungList, ArbAufTermine, DisplayArbAuftraegeWochenplan)

                                ' 28.02.2018 gemäß aktuell gültigem Datum aktualisieren
                                UpdateWeekView()

                                ' Shown whenever the project was found, whether or not a position
                                ' was added and whether or not it is the standard project.
                                MessageBox.Show("Ändern Sie bei Bedarf den Typ (Urlaub, Krankheit, ...) des Standardprojekts (durch 'Doppelklick' auf den neu erstellten Eintrag).", "Hinweis...", MessageBoxButton.OK, MessageBoxImage.Information)

                            End If

                        End If

                    Case WoPlAction.Actions.InsertFzMs ' DropFahrzeugMaschineMitarbeiter

                        If action.Source = "WochenplanMitarbeiter" Then
                            ' Content1 is the list of target projects, Content2 the dragged
                            ' vehicle or machine.
                            Dim lstProjektSource As List(Of DataObjects.DataObjectProjekt) = CType(action.Content1, List(Of DataObjects.DataObjectProjekt))
                            Dim objTarget = CType(action.Content2, DataObjects.DataObjectFahrzeugMaschine)
                            ' Typ 1 takes the selection from radgrdFahrzeuge, any other value from
                            ' radgrdMaschinen.
                            Dim blnFahrzeug As Boolean = objTarget.Typ = 1

                            ' Only the first project of the list is tested for the standard number
                            ' before the whole drop is abandoned.
                            If lstProjektSource.Count > 0 AndAlso lstProjektSource.Item(0).PrjNr = "99999999" Then
                                ' Fahrzeuge an Standardprojekte können nicht zugeordnet werden, daher Abbruch der Routine
                                Exit Sub
                            End If

                            ' die aktuelle Selektion - die übergeordnete, Mutterklasse Main steuert die Selektion - aufheben und dann das Feld an der Zielposition selektieren
                            Dim lstFahrzeugMaschine As New List(Of DataObjects.DataObjectFahrzeugMaschine)

                            ' The new positions come from the grid's current selection, so several
                            ' vehicles or machines can be dropped at once; objTarget only decides
                            ' which grid is read. The selection is cleared right after it has been
                            ' copied.
                            If blnFahrzeug Then
                                For Each item In objMainWindow.radgrdFahrzeuge.SelectedItems
                                    lstFahrzeugMaschine.Add(CType(item, DataObjects.DataObjectFahrzeugMaschine))
                                Next
                                objMainWindow.radgrdFahrzeuge.UnselectAll()
                            Else
                                For Each item In objMainWindow.radgrdMaschinen.SelectedItems
                                    lstFahrzeugMaschine.Add(CType(item, DataObjects.DataObjectFahrzeugMaschine))
                                Next
                                objMainWindow.radgrdMaschinen.UnselectAll()
                            End If

                            For Each objProjektSource In lstProjektSource

                                ' Source projects not found in WochenplanungList by PrjStart,
                                ' PrjNr and Reparatur are skipped without a view update. For each
                                ' found project the view model is rebuilt once after all items,
                                ' and no UpdateWeekView reload follows in this case.
                                Dim objProj = WochenplanungList.Find(Function(f) f.PrjStart = objProjektSource.PrjStart And f.PrjNr = objProjektSource.PrjNr And f.Reparatur = objProjektSource.Reparatur)

                                If Not IsNothing(objProj) Then
                                    ' Darf FM noch aufgenommen werden
                                    For Each objFahrMasch In lstFahrzeugMaschine

                                        ' Vorgangscheck: prüfen, ob das FahrzeugMaschine dem Projekt bereits zugeordent ist 
                                        Dim blnOK As Boolean = True
                                        ' An item is rejected if any position of this project
                                        ' already has the same FM_Index.
                                        If objProj.ItemsSource.Count > 0 Then
                                            For Each objProjektPos In objProj.ItemsSource
                                                If objProjektPos.FM_Index = objFahrMasch.FM_Index Then
                                                    blnOK = False
                                                    Exit For
                                                End If
                                            Next
                                        End If
                                        If blnOK Then

                                            ' Vorgangscheck: FM bereits an einem anderen Projekt des Tages zugeordnet? Nachfrage .
                                            Dim lstProjektWoPl As List(Of DataObjectProjekt) = WochenplanungList.FindAll(Function(f) f.PrjStart = objProjektSource.PrjStart.Value)

                                            ' Same Yes/No/Cancel handling as for employees: Yes
                                            ' adds despite another assignment that day, Cancel
                                            ' ends the handler, and No skips this item while the
                                            ' loop goes on.
                                            If lstProjektWoPl.Count > 0 Then
                                                For Each objProjektInList In lstProjektWoPl
                                                    Dim objFM As DataObjectProjektPosition = objProjektInList.ItemsSource.Find(Function(f) f.FM_Index = objFahrMasch.FM_Index)
                                                    If Not IsNothing(objFM) Then
                                                        ' Unlike the employee question, the project number
                                                        ' is shown as stored, including the standard number.
                                                        Dim dlgrResult = MessageBox.Show(objFahrMasch.Bezeichnung & " wurde bereits dem Projekt: " & objFM.PrjNr & " zugeordnet." & vbCrLf & "Fahrzeug/Maschine dennoch übernehmen?", "prüfe Fahrzeug bzw. Maschinen - Zuordnung...", MessageBoxButton.YesNoCancel, MessageBoxImage.Question)
                                                        Select Case dlgrResult
                                                            Case MessageBoxResult.Yes
                                                                Exit For
                                                            Case MessageBoxResult.Cancel
                                                                Exit Sub
                                                            Case MessageBoxResult.No
                                                                blnOK = False
                                                        End Select
                                                    End If
                                                Next

                                            End If
                                            If blnOK Then

                                                With objProj.ItemsSource
                                                    ' Vehicle and machine positions have no Nummer and
                                                    ' no BZPGUID, take Typ from the item, and hide the
                                                    ' BL, TL and standard-project columns.
                                                    Dim objNew = New DataObjectProjektPosition()
                                                    objNew.GUID = Guid.NewGuid.ToString
                                                    objNew.BZPGUID = String.Empty
                                                    objNew.Datum = objProjektSource.PrjStart.Value
                                                    objNew.FM_Index = objFahrMasch.FM_Index
                                                    objNew.NM = True
                                                    objNew.Name = objFahrMasch.Bezeichnung
                                                    objNew.Nummer = String.Empty
                                                    objNew.PrjNr = objProjektSource.PrjNr
                                                    objNew.Typ = objFahrMasch.Typ
                                                    objNew.VM = True
                                                    objNew.IsBLTLVisible = False
                                                    objNew.BL = False
                                                    objNew.TL = False
                                                    objNew.BLVisibility = Visibility.Collapsed
                                                    objNew.TLVisibility = Visibility.Collapsed
                                                    objNew.StdProjektVisibility = Visibility.Collapsed
                                                    .Add(objNew)
                                                End With

                                                ' Projekt in AppSettings-Liste aufnehmen
                                                AppSettings.Projekte = New List(Of DataObjectProjekt)
                                                ' Each added item causes its own save of the source
                                                ' project.
                                                AppSettings.Projekte.Add(objProj)

                                                ' Projekt in CommonPlanBZP-DB sichern
                                                ProjektData.SetDataProjekt(objProjektSource.PrjNr, objProjektSource.Reparatur, objProjektSource.PrjStart.Value, Nothing, Nothing, True)
                                            End If

                                        End If

                                    Next

                                    ' Kennzeichnung, dass die dat.Liste geändert wurde, um Grid zu refreshe, in Combobox in Wochenansicht zu aktualisieren
                                    radschedWochenplanungMitarbeiter.DataContext = New ViewModels.ViewModelWochenplanungMitarbeiter(radschedWochenplanungMitarbeiter, WochenplanungList, ArbAufTermine, DisplayArbAuftraegeWochenplan)

                                End If

                            Next

                        End If

                    Case WoPlAction.Actions.MoveProject ' VerlagerungMitarbeiter

                        If action.Source = "WochenplanMitarbeiter" Then
                            ' Content1 is the GUID of the dragged position, Content2 the target
                            ' date.
                            Dim strGUID = DirectCast(action.Content1, String)
                            Dim datZiel = DirectCast(action.Content2, Date)

                            Dim lstGUID As New List(Of String)

                            ' Only the first project containing that GUID is used, because of the
                            ' Exit For below.
                            For Each objProj In WochenplanungList

                                Dim objPos = objProj.ItemsSource.Find(Function(f) f.GUID = strGUID)

                                If Not IsNothing(objPos) Then
                                    ' Other employee positions of the same project; positions of
                                    ' other types never move along.
                                    Dim lstSourceGleichProjekt = objProj.ItemsSource.FindAll(Function(f) f.GUID <> strGUID And f.Typ = Settings.PositionTyp.Mitarbeiter)

                                    lstGUID.Add(strGUID)

                                    ' eine Liste, d.h. es sollen auch alle Mitarbeiter des Projekts verlagert werden
                                    If lstSourceGleichProjekt.Count > 0 Then

                                        ' The dialog appears only if at least one other employee
                                        ' is on the project; otherwise the single GUID moves
                                        ' without asking.
                                        Dim optOptions = GetOptionSelectMitarbeiter(objPos.Name, datZiel)

                                        ' nachfragen, ob alle Mitarbeiter in dieses Projekt übernommen werden sollen
                                        Select Case optOptions
                                            Case OptionsSelectMitarbeiter.MitarbeiterAll
                                                With lstGUID

                                                    For Each objLgParent In lstSourceGleichProjekt
                                                        .Add(objLgParent.GUID)
                                                    Next

                                                End With
                                            Case OptionsSelectMitarbeiter.MitarbeiterCancel

                                                Exit Sub

                                            ' MitarbeiterSingle leaves lstGUID holding the dragged
                                            ' GUID only.
                                            Case OptionsSelectMitarbeiter.MitarbeiterSingle

                                        End Select

                                    End If

                                    Exit For

                                End If
                            Next

                            ' Mitarbeiter an anderes Datum innerhalb eines Projekts verschieben; wenn eine Projektliste vorliegt, alle anderen Mitarbeiter mitverschieben
                            ProjektData.MoveMitarbeiterNewDate(lstGUID, datZiel)

                            ' If no project held the GUID, an empty list has been passed to
                            ' MoveMitarbeiterNewDate before this reload.
                            UpdateWeekView()

                        End If

                End Select

            End If

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Shows a modal RadWindow with three buttons and returns which one was clicked. Each click
    ''' lambda writes the captured local optResult and closes the window, and optResult is read
    ''' right after ShowDialog; closing the window another way leaves the initial MitarbeiterCancel.
    ''' The target date appears as dd.MM.yy in the label.
    ''' </summary>
    Private Function GetOptionSelectMitarbeiter(pstrMitarbeiterName As String, pdatZiel As Date) As OptionsSelectMitarbeiter


        Dim optResult As OptionsSelectMitarbeiter = OptionsSelectMitarbeiter.MitarbeiterCancel

        Dim stpOptions As New StackPanel With {.Orientation = Orientation.Vertical,
            .Margin = New Thickness(10)
            }

        Dim btnMoveSingle As New RadButton With {.FontSize = 14,
            .Content = " nur Mitarbeiter: " & pstrMitarbeiterName & " verschieben ",
            .Margin = New Thickness(0, 0, 0, 5),
            .MinWidth = 200}

        Dim btnMoveAll As New RadButton With {.FontSize = 14,
            .Content = "alle Mitarbeiter des Projekts verschieben ",
            .Margin = New Thickness(0, 0, 0, 5),
            .MinWidth = 200}

        Dim btnCancel As New Telerik.Windows.Controls.RadButton With {.FontSize = 14,
            .Content = " Abbrechen ",
            .MinWidth = 200}

        stpOptions.Children.Add(New Telerik.Windows.Controls.Label With {.Height = 30, .Content = "Termine verschieben auf Zieldatum: " & pdatZiel.ToString("dd.MM.yy"),
            .VerticalAlignment = VerticalAlignment.Center, .FontSize = 14})
        stpOptions.Children.Add(btnMoveSingle)
        stpOptions.Children.Add(btnMoveAll)
        stpOptions.Children.Add(btnCancel)

        ' Owner is the main window cast to ContentControl, so CenterOwner places the dialog over
        ' it.
        Dim winOptions As New RadWindow With {.Header = "Termin(e) verlagern...",
            .Content = stpOptions,
            .WindowStartupLocation = WindowStartupLocation.CenterOwner,
            .ResizeMode = ResizeMode.NoResize,
            .Width = 340,
            .Height = 180,
            .Owner = CType(Application.Current.MainWindow, Windows.Controls.ContentControl)
            }

        AddHandler btnMoveSingle.Click, Sub(sender, e)
                                            optResult = OptionsSelectMitarbeiter.MitarbeiterSingle
                                            winOptions.Close()
                                        End Sub
        AddHandler btnMoveAll.Click, Sub(sender, e)
                                         optResult = OptionsSelectMitarbeiter.MitarbeiterAll
                                         winOptions.Close()
                                     End Sub
        AddHandler btnCancel.Click, Sub(sender, e)
                                        optResult = OptionsSelectMitarbeiter.MitarbeiterCancel
                                        winOptions.Close()
                                    End Sub

        winOptions.ShowDialog()

        Return optResult

    End Function

    ''' <summary>
    ''' Delete counterpart of GetOptionSelectMitarbeiter with the same structure and the same cancel
    ''' default; only the texts and the returned enum differ.
    ''' </summary>
    Private Function GetOptionDeleteMitarbeiter(pstrMitarbeiterName As String, pdatZiel As Date) As OptionsDeleteMitarbeiter


        Dim optResult As OptionsDeleteMitarbeiter = OptionsDeleteMitarbeiter.MitarbeiterCancel

        Dim stpOptions As New StackPanel With {.Orientation = Orientation.Vertical,
            .Margin = New Thickness(10)
            }

        Dim btnMoveSingle As New RadButton With {.FontSize = 14,
            .Content = " nur Mitarbeiter: " & pstrMitarbeiterName & " löschen ",
            .Margin = New Thickness(0, 0, 0, 5),
            .MinWidth = 200}

        Dim btnMoveAll As New RadButton With {.FontSize = 14,
            .Content = "alle Mitarbeiter löschen ",
            .Margin = New Thickness(0, 0, 0, 5),
            .MinWidth = 200}

        Dim btnCancel As New Telerik.Windows.Controls.RadButton With {.FontSize = 14,
            .Content = " Abbrechen ",
            .MinWidth = 200}

        stpOptions.Children.Add(New Telerik.Windows.Controls.Label With {.Height = 30, .Content = "Mitarbeiter löschen am: " & pdatZiel.ToString("dd.MM.yy"),
            .VerticalAlignment = VerticalAlignment.Center, .FontSize = 14})
        stpOptions.Children.Add(btnMoveSingle)
        stpOptions.Children.Add(btnMoveAll)
        stpOptions.Children.Add(btnCancel)

        Dim winOptions As New RadWindow With {.Header = "Termin(e) löschen...",
            .Content = stpOptions,
            .WindowStartupLocation = WindowStartupLocation.CenterOwner,
            .ResizeMode = ResizeMode.NoResize,
            .Width = 340,
            .Height = 180,
            .Owner = CType(Application.Current.MainWindow, Windows.Controls.ContentControl)
            }

        AddHandler btnMoveSingle.Click, Sub(sender, e)
                                            optResult = OptionsDeleteMitarbeiter.MitarbeiterSingle
                                            winOptions.Close()
                                        End Sub
        AddHandler btnMoveAll.Click, Sub(sender, e)
                                         optResult = OptionsDeleteMitarbeiter.MitarbeiterAll
                                         winOptions.Close()
                                     End Sub
        AddHandler btnCancel.Click, Sub(sender, e)
                                        optResult = OptionsDeleteMitarbeiter.MitarbeiterCancel
                                        winOptions.Close()
                                    End Sub

        winOptions.ShowDialog()

        Return optResult

    End Function


    ''' <summary>
    ''' Reloads everything the week view shows for the week containing AppSettings.SelectedDate and
    ''' sets a new view model. A failed wage load is shown but does not stop the reload, while any
    ''' exception aborts it through CdMsgBox.ShowErr and leaves the lists already replaced in place.
    ''' </summary>
    Public Sub UpdateWeekView()
        Try

            ' aktuelle Kw berechnen
            Dim datStartKW As Date = DateTimeFunctions.GetDatumErsterTagWoche(AppSettings.SelectedDate)

            ' hier auch die Daten für die Wochenplan-Projekte laden - sie sind im Mitarbeiter-Wochenplan nicht verfügbar
            WochenplanungList = ProjektData.GetDataProjekteTagesplanung(Date.MinValue, False, True)

            ' Projects without positions keep the PrjStart they were loaded with; the others take
            ' the Datum of ItemsSource(0), which the key comparisons elsewhere in this class then
            ' use.
            For Each objPrj In WochenplanungList
                If objPrj.ItemsSource.Count > 0 Then objPrj.PrjStart = objPrj.ItemsSource(0).Datum
            Next

            ' da Lohnwerte erforderlich sind, hier für die übergebene Wochenplanungsliste die Lohnwerte holen
            ' statt des prozentualen Reparaturfaktors kommen hier die m³ dazu
            Dim strError As String = String.Empty
            ' The range runs from the week's first day to six days later, offsets 0 to 6, seven
            ' days in all; errors come back through strError.
            ProjektData.GetDataLohnwerte(WochenplanungList, strError, datStartKW, DateAdd(DateInterval.Day, 6, datStartKW))

            If Not String.IsNullOrEmpty(strError) Then

                Dim strMsg As String = "Fehler beim Laden der Lohnwerte."

                Common.VB.Dialogs.CdMsgBox.ShowMsg(strMsg, "Fehlermeldung",
                                    strMsg & vbNewLine & vbNewLine & strError,
                                    "Details", MessageBoxButton.OK,
                                    MessageBoxImage.Error, MessageBoxResult.None)

            End If

            ArbAufTermine = New List(Of ArbeitsauftragViewModel)
            ' Covers the same seven days inclusively: d starts at datStartKW and the loop ends
            ' after datStartKW plus 6, with one GetDataArbeitsauftraegeTagesplanung call per day.
            Dim d As Date = datStartKW
            While d <= DateAdd(DateInterval.Day, 6, datStartKW)
                Dim objArbauftraege = ProjektData.GetDataArbeitsauftraegeTagesplanung(d, False)
                For Each objAuf In objArbauftraege
                    ' Each view model wraps a fresh Arbeitsauftrag and copies the loaded fields,
                    ' with Datum set to the queried day rather than taken from the loaded order.
                    Dim objVmAuf As New ArbeitsauftragViewModel(New Arbeitsauftrag)
                    objVmAuf.AdresseKey = objAuf.AdresseKey
                    objVmAuf.ArbAufRubrikGUID = objAuf.ArbAufRubrikGUID
                    objVmAuf.ArbeitsauftragGUID = objAuf.ArbeitsauftragGUID
                    objVmAuf.AuftragKey = objAuf.AuftragKey
                    objVmAuf.Datum = d
                    objVmAuf.Dokument = objAuf.Dokument
                    objVmAuf.DokumentGUID = objAuf.DokumentGUID
                    objVmAuf.RecordNr = objAuf.RecordNr
                    objVmAuf.Rubrik = objAuf.Rubrik

                    ArbAufTermine.Add(objVmAuf)
                Next
                d = DateAdd(DateInterval.Day, 1, d)
            End While

            With radschedWochenplanungMitarbeiter
                ' CurrentDate is set to the same week start as datStartKW before the new
                ' DataContext is assigned.
                .ActiveViewDefinition.MinTimeRulerExtent = 0
                .CurrentDate = DateTimeFunctions.GetDatumErsterTagWoche(AppSettings.SelectedDate)
                .DataContext = New ViewModels.ViewModelWochenplanungMitarbeiter(radschedWochenplanungMitarbeiter, WochenplanungList, ArbAufTermine, DisplayArbAuftraegeWochenplan)
            End With
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Handles deletion itself and cancels the ScheduleView's own removal once the Url is usable.
    ''' Url decoding follows the same rules as in ProjektEdit, and the project must match PrjNr,
    ''' Reparatur and a PrjStart exactly equal to the appointment start, time included. A missing
    ''' Url or one shorter than two characters leaves the event untouched.
    ''' </summary>
    Private Sub Event_radschedWochenplanungMitarbeiter_AppointmentDeleting(sender As Object, e As AppointmentDeletingEventArgs) Handles radschedWochenplanungMitarbeiter.AppointmentDeleting
        ' Stays True unless the user picks all employees, in which case the feedback handler is
        ' told to delete without its own dialog.
        Dim blnDeleteWithDialog As Boolean = True
        Try
            ' CType throws InvalidCastException if the deleted appointment is not an Appointment.
            Dim strURL As String = CType(e.Appointment, Appointment).Url
            Dim datStart As Date = e.Appointment.Start

            If Not IsNothing(strURL) AndAlso strURL.Length >= 2 Then

                Dim blnProjekt As Boolean = strURL.StartsWith("R")
                Dim strPrjNr As String = strURL.Substring(1)

                ' Projekt aus WochenplanungList löschen

                Dim objProj = WochenplanungList.Find(Function(f) f.PrjNr = strPrjNr And f.Reparatur = blnProjekt And f.PrjStart.Value = datStart)

                If Not IsNothing(objProj) Then
                    ' The choice dialog appears only when the project has more than one employee
                    ' position; with one or none the whole project deletion follows directly.
                    Dim lstSourceGleichProjekt = objProj.ItemsSource.FindAll(Function(f) f.Typ = Settings.PositionTyp.Mitarbeiter)

                    If lstSourceGleichProjekt.Count > 1 Then

                        ' The dialog shows the name of the appointment's first resource.
                        Dim optOptions = GetOptionDeleteMitarbeiter(CType(e.Appointment.Resources(0), Resource).ResourceName, datStart)

                        Select Case optOptions
                            Case OptionsDeleteMitarbeiter.MitarbeiterSingle
                                ' Only this appointment's UniqueId is deleted through
                                ' DeletePrjDatenByGUIDs; e.Cancel stays False, so the ScheduleView
                                ' removes the appointment itself and WochenplanungList is not
                                ' changed.
                                ProjektData.DeletePrjDatenByGUIDs(New List(Of String) From {CType(e.Appointment, Appointment).UniqueId})
                                Exit Sub
                            Case OptionsDeleteMitarbeiter.MitarbeiterAll
                                ' blnDeleteWithDialog false (siehe unten)
                                blnDeleteWithDialog = False
                            Case OptionsDeleteMitarbeiter.MitarbeiterCancel
                                e.Cancel = True
                                e.Handled = True
                                Exit Sub
                        End Select

                    End If
                End If

                ' SelectedDate is set to the appointment start before the event is raised.
                AppSettings.SelectedDate = datStart

                ' Projekt löschen

                Dim ev As New PrjDeleteWithFeedbackEventArgs
                ev.DeleteWithDialog = blnDeleteWithDialog

                ' The project is the sender and may be Nothing if no match was found; handlers
                ' report back through ev.UserCanceled.
                RaiseEvent ProjektDeleteWithFeedback(objProj, ev)

                ' das Projekt aus der Datenanzeigeliste entfernen? Wenn die Meldungen gespeichert werden sollen, muss es gelassen werden.
                If Not ev.UserCanceled Then
                    ' unabhängig davon, ob das Projekt erfolgreich gelöscht wurde, aus der Liste entfernen 
                    WochenplanungList.Remove(objProj)
                    ' After the removal the view model is rebuilt from the shortened list without
                    ' reloading from storage.
                    radschedWochenplanungMitarbeiter.DataContext = New ViewModels.ViewModelWochenplanungMitarbeiter(radschedWochenplanungMitarbeiter, WochenplanungList, ArbAufTermine, DisplayArbAuftraegeWochenplan)
                End If

                ' Cancelling here keeps the ScheduleView from removing the appointment on its own;
                ' the display follows the rebuilt view model instead.
                e.Cancel = True
                e.Handled = True

            End If

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the ScheduleView's built-in dialogs: the appointment edit dialog is suppressed and
    ''' ProjektEdit opens instead, and SchedulerDialogViewModel dialogs such as confirmations are
    ''' suppressed with a positive default result, so they count as confirmed without being shown.
    ''' </summary>
    Private Sub Event_radschedWochenplanung_ShowDialog(sender As Object, e As ShowDialogEventArgs) Handles radschedWochenplanungMitarbeiter.ShowDialog
        Try
            ' The selected appointment, not an event argument, decides which project opens.
            Dim objSender As Appointment = CType(CType(sender, RadScheduleView).SelectedAppointment, Appointment)

            If TypeOf (e.DialogViewModel) Is AppointmentDialogViewModel Then

                ' änderungen in Formular WochenplanPrjDetail vornehmen und in diesem ebenso speichern
                ' Nach dem Schließen des Detailfensters die Wochenplansicht updaten: Public Sub UpdateWeekView()
                e.Cancel = True

                If Not IsNothing(objSender) Then
                    ProjektEdit(objSender)
                End If

            ElseIf TypeOf (e.DialogViewModel) Is SchedulerDialogViewModel Then

                e.DefaultDialogResult = True
                e.Cancel = True

            End If
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Moves AppSettings.SelectedDate to the first day of the week now visible and reloads;
    ''' attached only while VisibilityChangedToWeekView is True.
    ''' </summary>
    Private Sub Event_radschedWochenplanung_VisibleRangeChanged(sender As Object, e As EventArgs)
        Try
            AppSettings.SelectedDate = DateTimeFunctions.GetDatumErsterTagWoche(radschedWochenplanungMitarbeiter.VisibleRange.Start)

            UpdateWeekView()

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Main passes the new display flag as sender, and only the view model is rebuilt with it,
    ''' without reloading data. DisplayArbAuftraegeWochenplan keeps its old value, and later
    ''' rebuilds in this class use that property.
    ''' </summary>
    Private Sub Event_VisibilityArbAuftraege(sender As Object, e As EventArgs)
        Try
            Dim blnDisplay = DirectCast(sender, Boolean)

            radschedWochenplanungMitarbeiter.DataContext = New ViewModels.ViewModelWochenplanungMitarbeiter(radschedWochenplanungMitarbeiter, WochenplanungList, ArbAufTermine, blnDisplay)

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Every edit started in the schedule itself is cancelled; together with the ShowDialog
    ''' handler, changes go through the detail window.
    ''' </summary>
    Private Sub Event_radschedWochenplanungMitarbeiter_AppointmentEditing(sender As Object, e As AppointmentEditingEventArgs) Handles radschedWochenplanungMitarbeiter.AppointmentEditing

        ' die Erfassung von Urlaubstagen, etc... soll ausschließlich über die Projektzeiterfassung möglich sein
        e.Cancel = True

    End Sub


End Class
