' Handles the planning window's switch between the day plan and the two week plans, the deletion
' and creation of projects, command-line start values, and matching a selected resource to project
' positions. After data changes, the handlers here mostly call SetDataTagesplanung and then
' UpdateLayoutPlanung so the day plan and project tiles are rebuilt from the changed data.
' AppSettings is the shared state: SelectedDate is the day that display, the wage check and
' deletion work on, and ProjektList is the project lookup that EditArbAuf reloads. The constructor
' connects the project controls' events to the handlers below, and work on positions and new
' projects goes to DragDropActions and PlanData.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Documents
Imports System.Windows.Interop
Imports System.Windows.Markup
Imports Telerik.Windows.Data
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.DragDrop
Imports Telerik.Windows.Controls.ScheduleView

Imports System.Windows.Media
Imports System.Windows.Threading

Imports Telerik.Windows.Controls.TileView
Imports Telerik.Windows.Controls.ChartView
Imports Telerik.Windows.Controls.GridView

Imports CalendarWeekRule = System.Globalization.CalendarWeekRule
Imports System.ComponentModel
Imports Telerik.Windows.Controls.GridView.Search
Imports DataObjects
Imports Common.VB.Classes
Imports Common.VB.Dialogs

Partial Public Class Main
    Inherits Window

#Region "Tagesplanung Display Funktionen"
    ''' <summary>
    ''' Shows one of three planning layouts, chosen by a ViewPlanung value. Only the day plan
    ''' reloads data here. The week plans are only made visible and marked with
    ''' VisibilityChangedToWeekView = True and Refresh = False. Any error is shown in a message box
    ''' and is not rethrown.
    ''' </summary>
    Private Sub SwitchView(ByVal pintActViewPlanung As Integer)
        Try
            Select Case pintActViewPlanung
                Case ViewPlanung.Tagesplan
                    stpViewTagesplan.Visibility = Windows.Visibility.Visible
                    stpViewWochenplan.Visibility = Windows.Visibility.Collapsed
                    radtabPlanung.Visibility = Windows.Visibility.Visible

                    grdWochenplanungProjekt.Visibility = Windows.Visibility.Collapsed
                    grdWochenplanungMitarbeiter.Visibility = Windows.Visibility.Collapsed
                    ucWochenplanungProjekt.VisibilityChangedToWeekView = False

                    ' Setting SelectedDate from code would raise SelectionChanged and run the
                    ' date-change handler on top of the RefreshAll call below. The handler is
                    ' detached first, and the Finally block attaches it again even if loading
                    ' fails, so it is never lost or attached twice.
                    RemoveHandler raddtpTagesplanung.SelectionChanged, AddressOf Event_raddtpTagesplanung_SelectionChanged
                    Try
                        raddtpTagesplanung.SelectedDate = AppSettings.SelectedDate
                        txbWochentag.Text = DateTimeFunctions.GetWochentag(AppSettings.SelectedDate, False)
                        ' Day stepping and "today" only apply to the day plan, so these menu items
                        ' are shown here and hidden again in the week branch.
                        RefreshAll(False)
                    Finally
                        AddHandler raddtpTagesplanung.SelectionChanged, AddressOf Event_raddtpTagesplanung_SelectionChanged
                    End Try

                    radmnuitmHeute.Visibility = Windows.Visibility.Visible
                    radmnuitmTagMinus.Visibility = Windows.Visibility.Visible
                    radmnuitmTagPlus.Visibility = Windows.Visibility.Visible

                    ' The notes row takes its height from the user setting: 45 when notes are on,
                    ' 0 when they are off, which hides the row without taking it out of the grid.
                    If My.Settings.NotizenAnzeigen = True Then
                        rowNotizen.Height = New GridLength(45) ' Zeilenhöhe der Notizen ist hier zu setzen
                    Else
                        rowNotizen.Height = New GridLength(0) ' keine Anzeige von Notizen in der Tagesplanung
                    End If

                ' Both week views share this branch. They hide the day-plan panel and tabs, and
                ' the inner If decides which of the two week grids and user controls becomes
                ' active.
                Case ViewPlanung.WochenplanProjekt, ViewPlanung.WochenplanMitarbeiter
                    stpViewTagesplan.Visibility = Windows.Visibility.Collapsed
                    stpViewWochenplan.Visibility = Windows.Visibility.Visible

                    radtabPlanung.Visibility = Windows.Visibility.Collapsed

                    ' The week control that is not shown is left untouched. Only the control being
                    ' made visible gets its flags set.
                    If pintActViewPlanung = ViewPlanung.WochenplanProjekt Then
                        grdWochenplanungMitarbeiter.Visibility = Windows.Visibility.Collapsed
                        grdWochenplanungProjekt.Visibility = Windows.Visibility.Visible
                        ucWochenplanungProjekt.VisibilityChangedToWeekView = True
                        ucWochenplanungProjekt.Refresh = False

                    ElseIf pintActViewPlanung = ViewPlanung.WochenplanMitarbeiter Then
                        grdWochenplanungProjekt.Visibility = Windows.Visibility.Collapsed
                        grdWochenplanungMitarbeiter.Visibility = Windows.Visibility.Visible
                        ucWochenplanungMitarbeiter.VisibilityChangedToWeekView = True
                        ucWochenplanungMitarbeiter.Refresh = False

                    End If
                    radmnuitmHeute.Visibility = Windows.Visibility.Collapsed
                    radmnuitmTagMinus.Visibility = Windows.Visibility.Collapsed
                    radmnuitmTagPlus.Visibility = Windows.Visibility.Collapsed

                    ' Notes are never shown in the week views, whatever the user setting says.
                    rowNotizen.Height = New GridLength(0) ' keine Anzeige von Notizen in der Wochenplanung

            End Select
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, , MessageBoxButton.OK)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Opens a work order from a document in the planning. The document's AuftragKey holds a
    ''' one-letter type prefix followed by the project number. If the project is not yet in
    ''' AppSettings.ProjektList, a VelveLor project is created and the list is reloaded first. The
    ''' project is then added to the planning and scrolled into view. A null document throws. A key
    ''' of one character or less does nothing.
    ''' </summary>
    Public Sub EditArbAuf(pDok As Dokumentenmanagement.API.Dokument)

        If pDok Is Nothing Then
            Throw New ArgumentNullException("pDok")
        End If
        If IsNothing(pDok.AuftragKey) = False AndAlso pDok.AuftragKey.Length > 1 Then

            ' The first character is the type prefix and the rest is the project number. For
            ' example, the key "R 1234" gives the number "1234", and the R below sets the repair
            ' flag.
            Dim klDrop As New KlassenDrop With {.strArbAuftragNr = pDok.AuftragKey.Substring(1).Trim()}

            ' The prefix check ignores case because of ToUpper. A prefix other than R or P leaves
            ' bolReparatur at its default of False, so such keys are handled like a P key.
            If pDok.AuftragKey.ToUpper.StartsWith("R", StringComparison.Ordinal) = True Then
                klDrop.bolReparatur = True
            ElseIf pDok.AuftragKey.ToUpper.StartsWith("P", StringComparison.Ordinal) = True Then
                klDrop.bolReparatur = False
            End If

            ' A project counts as already known only when both the number and the repair flag
            ' match (see GleichesProjekt). So the same number with a different flag still leads to
            ' creating a new project.
            If IsNothing(AppSettings.ProjektList.Find(AddressOf klDrop.GleichesProjekt)) = True Then
                ' Projekt noch nicht in der Projektliste --> VelveLor Projekt anlegen

                Dim strErrMsg As String = ""
                ' Errors come back as text in strErrMsg rather than as an exception. The text is
                ' then wrapped as the inner exception of a German message that names the project
                ' number.
                Dim nvDataObjectProjektAuswahlVelveLorList = CommonPlanBZP.Classes.PlanBZPData.GetDataProjektAuswahlVelveLor(klDrop.bolReparatur, strErrMsg, pDok.AuftragKey, False)
                If Not String.IsNullOrEmpty(strErrMsg) Then
                    Throw New Exception(String.Format("Fehler beim Lesen des Velvelor-Projekts aus der Datenbank (Projekt-Nr.: {0})", klDrop.strArbAuftragNr), New Exception(strErrMsg))
                End If
                ' Only the first VelveLor record is used. When the query returns nothing or
                ' Nothing, a minimal record is built from just the number and the repair flag, so
                ' the insert below always has data.
                Dim nvDataObjectProjektAuswahlVelveLor As CommonPlanBZP.DataObjects.DataObjectProjektAuswahlVelveLor = nvDataObjectProjektAuswahlVelveLorList?.FirstOrDefault
                If IsNothing(nvDataObjectProjektAuswahlVelveLor) = True Then
                    nvDataObjectProjektAuswahlVelveLor = New CommonPlanBZP.DataObjects.DataObjectProjektAuswahlVelveLor With {
                        .PrjNr = klDrop.strArbAuftragNr,
                        .Reparatur = klDrop.bolReparatur
                        }
                End If
                ' The document's keywords replace the search term only when they contain text.
                ' Otherwise the value read from the database, or the empty default, is kept.
                If Not String.IsNullOrWhiteSpace(pDok.Schlagworte) Then
                    nvDataObjectProjektAuswahlVelveLor.PrjSuchbegriff = pDok.Schlagworte
                End If
                CommonPlanBZP.Classes.PlanBZPData.InsertProjektVelveLor(nvDataObjectProjektAuswahlVelveLor, 0, "", "", 0, Nothing, True)

                ' ProjektAuswahlListe neu einlesen
                AppSettings.ProjektList = PlanData.ProjektData.GetDataProjektAuswahl(strErrMsg, Not chkAlleProjekte.IsChecked = True, AppSettings.Einstellungen.Global.BilderAnzahlAnzeigen)
                If Not String.IsNullOrEmpty(strErrMsg) Then
                    Throw New Exception("Fehler beim Neu-Einlesen der Projekt-Auswahl-Liste", New Exception(strErrMsg))
                End If
            End If

            ' The raw key, prefix included, is stored before the add call.
            DroppedArbAuftrag = pDok.AuftragKey
            ' The target passed to DragDropActions depends on the active tab: the Komfort tab uses
            ' the ProjektAnsicht control, and every other tab uses this window.
            DragDropActions.ProjektAddNew(If(radtabPlanung.SelectedItem Is radtabitmPlanungKomfort, CObj(Me.ProjektAnsicht), Me), True, klDrop.strArbAuftragNr, klDrop.bolReparatur, False)

            BringProjektIntoVisibleView(klDrop.strArbAuftragNr)

        End If
    End Sub

    ''' <summary>
    ''' Walks down the visual tree along the first child at each level only, until it finds an
    ''' element whose type is exactly T. A subclass of T does not match, and siblings are never
    ''' searched.
    ''' </summary>
    Private Shared Function RecursiveVisualChildFinder(Of T)(ByVal rootObject As DependencyObject) As DependencyObject

        Dim foundChild As DependencyObject = Nothing

        Dim child As DependencyObject = VisualTreeHelper.GetChild(rootObject, 0)
        If IsNothing(child) = True Then
            Return Nothing
        ElseIf child.[GetType] IsNot GetType(T) Then
            foundChild = RecursiveVisualChildFinder(Of T)(child)
        Else
            foundChild = child
        End If

        Return foundChild
    End Function

    ''' <summary>
    ''' Returns the first element that FindVisualChildren yields, or Nothing when it yields none.
    ''' Because it returns inside the loop, the rest of the sequence is never read.
    ''' </summary>
    Public Shared Function FindVisualChild(Of childItem As DependencyObject)(obj As DependencyObject) As childItem
        For Each child As childItem In FindVisualChildren(Of childItem)(obj)
            Return child
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Holds the project number and repair flag taken from an order key. Its GleichesProjekt method
    ''' is passed to List.Find as the match predicate.
    ''' </summary>
    Public Class KlassenDrop
        Public strArbAuftragNr As String
        Public bolReparatur As Boolean
        ''' <summary>
        ''' Returns True only when PrjNr equals strArbAuftragNr exactly (case-sensitive, no
        ''' trimming) and the repair flags are equal.
        ''' </summary>
        Public Function GleichesProjekt(pobjProjekt As DataObjects.DataObjectProjekt) As Boolean
            If Not pobjProjekt.PrjNr.Equals(strArbAuftragNr) Then
                Return False
            Else
                If bolReparatur <> pobjProjekt.Reparatur Then
                    Return False
                Else
                    Return True
                End If
            End If
        End Function
    End Class

    ''' <summary>
    ''' Sets up the main window. A failure anywhere in this setup shows the error and shuts the
    ''' application down, so the window never runs half set up.
    ''' </summary>
    Public Sub New()
        Try
            ' The drag-and-drop execution mode is set before InitializeComponent so it is already
            ' in place when the XAML controls are created.
            RadDragAndDropManager.ExecutionMode = DragExecutionMode.Integrated
            Me.InitializeComponent()

            InitLogging()

            ' Die verwendete Sprache für Weekday, Month usw. auf die aktuelle Culture einstellen
            Me.Language = XmlLanguage.GetLanguage(CultureInfo.CurrentCulture.IetfLanguageTag)
            RadDragAndDropManager.EnableNativeDrag = True

            ' Ereignishandler für den Austausch von Daten zwischen den Usercontrols einrichten
            ' zu aktualisierende Daten
            AddHandler WinPlanerProjekt.PositionAddNew, AddressOf ProjektPositionAddNew
            ' Position add, move and delete from the project controls all go to wrappers that pass
            ' this window on to DragDropActions.
            AddHandler WinPlanerProjekt.PositionMove, AddressOf ProjektPositionMove
            AddHandler WinPlanerProjekt.PositionDelete, AddressOf ProjektPositionDelete

            AddHandler WinPlanerProjekt.ProjektAddNew, AddressOf ProjektAddNew
            ' The same ProjektDelete handler serves the project control and both week plans, so
            ' deletion behaves the same in every view.
            AddHandler WinPlanerProjekt.ProjektDeleteWithFeedback, AddressOf ProjektDelete
            AddHandler WinPlanerProjekt.RefreshTagesplanungFromProjekt, AddressOf RefreshTagesplanung
            AddHandler WinPlanerProjekt.UpdateLayoutPlanungFromProjekt, AddressOf UpdateLayoutPlanung

            AddHandler WochenplanungProjekt.ProjektDeleteWithFeedback, AddressOf ProjektDelete
            AddHandler WochenplanungMitarbeiter.ProjektDeleteWithFeedback, AddressOf ProjektDelete

            CheckUpgrade()

            ' Changes to the global settings are watched from here on, so changes made during
            ' CheckUpgrade above do not reach this handler.
            AddHandler AppSettings.Einstellungen.Global.PropertyChanged, AddressOf Event_EinstellungenGlobal_PropertyChanged

            ' When Outlook use is turned off in the settings, the shared helper is told Outlook is
            ' not installed.
            If AppSettings.BenutzeOutlook = False Then
                Common.VB.Classes.OutlookHelper.IsOutlookInstalled = False
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, , MessageBoxButton.OK)
            Application.Current.Shutdown()
        End Try
    End Sub

    ''' <summary>
    ''' Removes a project from the selected day. Projects that have positions may first need
    ''' confirmation and must have no wage entries for that day. After a successful delete, the
    ''' first employee position's BZP link is removed and, with module 200, the construction phase
    ''' can be extended by one working day. Cancelling is reported back through e.UserCanceled.
    ''' </summary>
    Private Sub ProjektDelete(pobjProjekt As Object, e As PrjDeleteWithFeedbackEventArgs)
        ' Löschen eines Projektes aus dem Zwischenspeicher und der Tagesplanung
        Try
            If TypeOf pobjProjekt Is DataObjects.DataObjectProjekt Then
                Dim pProjekt As DataObjects.DataObjectProjekt = CType(pobjProjekt, DataObjects.DataObjectProjekt)
                If Not IsNothing(pProjekt) Then

                    ' The confirmation dialog and the wage check only run when the project has
                    ' positions. A project without positions is deleted straight away.
                    If pProjekt.ItemsSource.Count > 0 Then

                        Dim strPrjName As String = ""
                        ' The code labels project number "99999999" as the standard projects. That
                        ' number is also excluded from the phase extension further down.
                        If pProjekt.PrjNr = "99999999" Then
                            strPrjName = "Standardprojekte "
                        Else
                            strPrjName = "Projekt: " + pProjekt.PrjNr + " (" + pProjekt.Suchbegriff + ") "
                        End If

                        If e.DeleteWithDialog = True Then
                            If MessageBox.Show(strPrjName + " löschen?", "Projekt löschen...", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.No Then
                                e.UserCanceled = True
                                Exit Sub
                            End If
                        End If

                        Dim strErrMsg As String = ""
                        ' Start and end of the period are both SelectedDate, so only wages booked
                        ' on the day being planned block the delete.
                        Dim ds As DataSet = CommonPlanBZP.Classes.PlanBZPData.GetDataLohnwerteZeitraum(AppSettings.SelectedDate, AppSettings.SelectedDate, strErrMsg, pProjekt.PrjNr, pProjekt.Reparatur)
                        If Not String.IsNullOrEmpty(strErrMsg) Then
                            Dim strBetreff = "Fehler beim Einlesen der Lohnwerte."
                            CdMsgBox.ShowMsg(strBetreff, "Fehlermeldung", strBetreff + vbNewLine + vbNewLine + strErrMsg, "Details", MessageBoxButton.OK, MessageBoxImage.Hand, MessageBoxResult.None)
                            ' A failed wage query stops the delete without setting UserCanceled,
                            ' so the caller is not told the action was cancelled.
                            Exit Sub
                        End If

                        Dim strMessage As String = String.Empty
                        ' Any wage row for that day blocks the delete, and the caller is told it
                        ' was cancelled.
                        If ds.Tables(0).Rows.Count > 0 Then

                            strMessage = "Projekt: " + strPrjName + " kann nicht aus der Planung gelöscht werden da in der Nachkalkulation Lohnwerte erfasst wurden."
                            MessageBox.Show(Me, strMessage, "Projekt löschen...", MessageBoxButton.OK, MessageBoxImage.Information)
                            e.UserCanceled = True
                            Exit Sub

                        End If

                    End If

                    If PlanData.ProjektData.DeleteProjekt(pProjekt.PrjNr, pProjekt.Reparatur, AppSettings.SelectedDate) = True Then

                        ' Find returns only the first employee position that has a BZP GUID. That
                        ' one GUID is passed to BZPInterface for deletion.
                        Dim projektPos As DataObjects.DataObjectProjektPosition = pProjekt.ItemsSource.Find(Function(j) j.BZPGUID <> String.Empty And j.Typ = Settings.PositionTyp.Mitarbeiter)
                        If IsNothing(projektPos) = False Then
                            Dim intRueckgabe As Integer = BZPInterface.BZPGUID_Delete(projektPos.BZPGUID)
                        End If

                        If AppSettings.Lizenzierung.IstModulAktiviert(200) = True Then
                            ' Verlängern der Bauphase

                            Dim strErrMsg As String = ""
                            ' Reads all phase dates of the project so the latest one can be found.
                            Dim dsProjektListDatum As DataSet = PlanData.ProjektData.GetDataProjektListDatum(strErrMsg, pProjekt.PrjNr, pProjekt.Reparatur)

                            If Not String.IsNullOrEmpty(strErrMsg) Then
                                Dim strBetreff = "Fehler beim Einlesen der Bauphasen."
                                CdMsgBox.ShowMsg(strBetreff, "Fehlermeldung", strBetreff + vbNewLine + vbNewLine + strErrMsg, "Details", MessageBoxButton.OK, MessageBoxImage.Hand, MessageBoxResult.None)
                            ElseIf dsProjektListDatum.Tables(0).Rows.Count > 0 Then

                                ' The search starts at SelectedDate, so only dates after the
                                ' selected day can raise the maximum. If all phase dates are on or
                                ' before that day, the maximum stays equal and no extension is
                                ' offered.
                                Dim datDatumMax As Date = AppSettings.SelectedDate

                                For Each projektListRow As DataRow In dsProjektListDatum.Tables(0).Rows
                                    If CDate(projektListRow("Datum")) > datDatumMax Then
                                        datDatumMax = CDate(projektListRow("Datum"))
                                    End If
                                Next

                                If datDatumMax > AppSettings.SelectedDate Then
                                    ' es gibt ab dem gewählen Tag Bauphasen

                                    If pProjekt.PrjNr <> "99999999" Then
                                        ' kein Standardprojekte

                                        ' Frage nach Verlängern der Bauphase am Ende
                                        If MessageBox.Show("Soll die Bauphase am Ende (" + datDatumMax.ToString("dd.MM.yyyy") + ") um einen Tag verlängert werden?", "Projekt aus der Tagesplanung löschen...", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then

                                            ' Bauphasendaten ab gewählten Tag (AppSettings.SelectedDate) verlängern
                                            Dim datDatumMaxNeu As Date = datDatumMax

                                            ' Steps forward from the last phase day to the next
                                            ' working day. Weekday with Sunday as the first day
                                            ' gives 7 for Saturday and 1 for Sunday, and both are
                                            ' skipped, as are holidays. For example, a last day on
                                            ' a Friday gives Monday, or Tuesday if that Monday is
                                            ' a holiday.
                                            Do
                                                datDatumMaxNeu = DateAdd(DateInterval.Day, 1, datDatumMaxNeu)
                                                If Weekday(datDatumMaxNeu, FirstDayOfWeek.Sunday) = 7 Then
                                                    Continue Do
                                                End If
                                                If Weekday(datDatumMaxNeu, FirstDayOfWeek.Sunday) = 1 Then
                                                    Continue Do
                                                End If
                                                If CommonPlanBZP.Classes.PlanBZPData.IsFeiertag(datDatumMaxNeu, "") = True Then
                                                    Continue Do
                                                End If

                                                Exit Do
                                            Loop

                                            ' The current number of positions is passed together
                                            ' with the new end date.
                                            PlanData.ProjektData.SetDataBauphaseVerlängern(pProjekt.PrjNr, pProjekt.Reparatur, pProjekt.ItemsSource.Count, datDatumMaxNeu)

                                        End If

                                    End If

                                End If

                            End If

                        End If

                        ' The day plan is reloaded before the layout is updated, so the layout
                        ' works on data that no longer contains the deleted project. This also
                        ' runs when no extension happened.
                        SetDataTagesplanung()
                        UpdateLayoutPlanung()

                    End If

                End If
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, , MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds the planning employee objects before the workload is calculated, so the workload
    ''' reflects the employee that was just dropped.
    ''' </summary>
    Private Sub UpdateAfterDropEvent(sender As Object, e As EventArgs)
        Try

            'Wird ausgelöst, wenn ein Mitarbeiter vom Dock Right in die grdMitarbeiter Liste gedroppt wird

            Call CreateDataObjectPlanungMitarbeiter()

            Call DragDropActions.BerechneAuslastung()
        Catch ex2 As Exception
            CdMsgBox.ShowErr(ex2, , MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the same reload-then-layout pair that the delete uses, for events raised by the project
    ''' controls.
    ''' </summary>
    Private Sub RefreshTagesplanung(sender As Object, e As EventArgs)
        Try

            'Wird bei mehreren Ereignissen ausgelöst. Beispiel. AddNewProjekt usw.
            'Hier wird die Tagesplanung und die Projektübersicht aktualisiert
            SetDataTagesplanung()
            UpdateLayoutPlanung()
        Catch ex2 As Exception
            CdMsgBox.ShowErr(ex2, , MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' The event sender is the project itself. The call throws if the sender is not a
    ''' DataObjectProjekt, and that error is caught and shown.
    ''' </summary>
    Private Sub ProjektAddNew(pSource As Object, e As EventArgs)
        Try
            Dim pProjekt As DataObjects.DataObjectProjekt = CType(pSource, DataObjects.DataObjectProjekt)
            ProjektAddNew(True, pProjekt.PrjNr, pProjekt.Reparatur)
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, , MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub ProjektAddNew(pbolAddNew As Boolean, pstrPrjNr As String, pbolReparatur As Boolean)
        ' This path passes True as the last argument, while EditArbAuf passes False for the same
        ' parameter.
        DragDropActions.ProjektAddNew(Me, pbolAddNew, pstrPrjNr, pbolReparatur, True)
    End Sub

    Private Sub ProjektPositionAddNew(pSource As Object, e As EventArgs)
        DragDropActions.ProjektPositionAddNew(Me, pSource, e)
    End Sub

    Private Sub ProjektPositionDelete(pGUID As Object, e As EventArgs)
        DragDropActions.ProjektPositionDelete(Me, pGUID, e)
    End Sub

    Private Sub ProjektPositionMove(pSource As Object, e As EventArgs)
        DragDropActions.ProjektPositionMove(Me, pSource, e)
    End Sub

    ''' <summary>
    ''' Fills the AppSettings start values from the command line. Each value is reset to its default
    ''' first, so an argument that is missing or invalid leaves the default (today, empty strings,
    ''' False). As written, the function never sets its result to True.
    ''' </summary>
    Private Function GetCommandLineArgs() As Boolean

        Try

            GetCommandLineArgs = False

            'CommandLine Arguments holen
            Dim args() As String = Environment.GetCommandLineArgs()

            '1. Arg = Exe-Name

            AppSettings.StartDate = DateTime.Today
            AppSettings.BauleiterNummer = String.Empty
            AppSettings.PrjNrVelveLor = String.Empty
            AppSettings.PrjRepVelveLor = False

            ' The executable name is among the arguments. Normally it matches no case and is
            ' skipped.
            For Each arg As String In args

                ' Each argument is matched, ignoring case, when it contains a parameter name
                ' followed by "=". The value is everything after the first "=". Select Case True
                ' takes only the first matching case, so an argument that contains two parameter
                ' names sets only the first one.
                Select Case True
                    Case arg.ToUpper.Contains(ParaDateStart.ToUpper + "=")
                        Dim datDateStart As DateTime
                        ' The date text is parsed with the current culture. If parsing fails,
                        ' StartDate keeps today's date.
                        If DateTime.TryParse(arg.Substring(arg.IndexOf("=") + 1), datDateStart) = True Then
                            ' Only the date part is kept, so any time part given in the argument
                            ' is dropped.
                            AppSettings.StartDate = datDateStart.Date
                        End If
                    ' Blank values are ignored, so "name=" with nothing after it keeps the empty
                    ' default.
                    Case arg.ToUpper.Contains(ParaBauleiterNr.ToUpper + "=")
                        Dim strBauleiterNr As String = arg.Substring(arg.IndexOf("=") + 1)
                        If Not String.IsNullOrWhiteSpace(strBauleiterNr) Then
                            AppSettings.BauleiterNummer = strBauleiterNr
                        End If
                    Case arg.ToUpper.Contains(ParaPrjNrVelveLor.ToUpper + "=")
                        Dim strPrjNrVelveLor As String = arg.Substring(arg.IndexOf("=") + 1)
                        If Not String.IsNullOrWhiteSpace(strPrjNrVelveLor) Then
                            AppSettings.PrjNrVelveLor = strPrjNrVelveLor
                        End If
                    Case arg.ToUpper.Contains(ParaPrjRepVelveLor.ToUpper + "=")
                        Dim bolPrjRepVelveLor As Boolean
                        ' Boolean.TryParse accepts only "True" or "False" in any letter case.
                        ' Values such as "1" are ignored.
                        If Boolean.TryParse(arg.Substring(arg.IndexOf("=") + 1), bolPrjRepVelveLor) = True Then
                            AppSettings.PrjRepVelveLor = bolPrjRepVelveLor
                        End If
                End Select
            Next

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, , MessageBoxButton.OK)
        End Try

    End Function

    Private Sub Event_radtivProjekte_SizeChanged(sender As Object, e As System.Windows.SizeChangedEventArgs) Handles radtivProjekte.SizeChanged

    End Sub

    ''' <summary>
    ''' Creates the custom filter for the project grid on first use and adds it to the grid's filter
    ''' list. Later calls return the same instance, so the filter is never added to the grid twice.
    ''' </summary>
    Public ReadOnly Property CustomFilterDescriptor As Common.VB.Classes.CustomFilterDescriptor
        Get
            If _CustomFilterDescriptorProjekte Is Nothing Then
                _CustomFilterDescriptorProjekte = New Common.VB.Classes.CustomFilterDescriptor(radgrdProjekte.Columns.OfType(Of GridViewDataColumn)())
                radgrdProjekte.FilterDescriptors.Add(_CustomFilterDescriptorProjekte)
            End If
            Return _CustomFilterDescriptorProjekte
        End Get
    End Property

    ''' <summary>
    ''' Filters the employee grid by the selected crew. Crew index 0 shows all active employees. Any
    ''' other index shows active employees whose KO_Indices contain it; for example, index 3 keeps
    ''' an active employee with indices {1, 3}. Inactive employees are never listed.
    ''' </summary>
    Private Sub Event_radcboKolonne_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles radcboKolonne.SelectionChanged

        Try
            If e.AddedItems.Count > 0 Then

                Dim intKO_Index As Integer = CType(e.AddedItems.Item(0), DataObjects.DataObjectKolonne).KO_Index

                Dim objDataObjectMitarbeiterList As New List(Of DataObjectMitarbeiter)

                For Each objDataObjectMitarbeiter As DataObjectMitarbeiter In AppSettings.Mitarbeiter
                    If intKO_Index = 0 Then
                        If objDataObjectMitarbeiter.Aktiv Then
                            objDataObjectMitarbeiterList.Add(objDataObjectMitarbeiter)
                        End If
                    ElseIf objDataObjectMitarbeiter.KO_Indices.IndexOf(intKO_Index) >= 0 AndAlso objDataObjectMitarbeiter.Aktiv Then
                        objDataObjectMitarbeiterList.Add(objDataObjectMitarbeiter)
                    Else
                        ' Mitarbeiter wird nicht angezeigt
                    End If
                Next

                ' With crew index 0 there is no single crew, so the crew mode is disabled and the
                ' mode switches to employee.
                If intKO_Index = 0 Then
                    radcboitmModusKolonne.IsEnabled = False
                    radcboModus.SelectedItem = radcboitmModusMitarbeiter
                Else
                    radcboitmModusKolonne.IsEnabled = True
                End If
                ' A new list is assigned on each selection, so the grid does not share a list
                ' instance with AppSettings.Mitarbeiter.
                radgrdMitarbeiter.ItemsSource = objDataObjectMitarbeiterList
            End If
        Catch ex2 As Exception
            CdMsgBox.ShowErr(ex2, , MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Selecting an employee, vehicle or machine selects the project positions with the same name.
    ''' Employees are matched by Name1, vehicles and machines by Bezeichnung. Only the first added
    ''' item is used.
    ''' </summary>
    Private Sub Event_radgrdMitarbeiter_SelectionChanged(sender As Object, e As SelectionChangeEventArgs) Handles _
        radgrdMitarbeiter.SelectionChanged, radgrdFahrzeuge.SelectionChanged, radgrdMaschinen.SelectionChanged

        Dim strItemName As String = ""

        Try
            If e.AddedItems.Count > 0 Then
                Select Case True
                    Case sender Is radgrdMitarbeiter
                        Dim pDataObjectMitarbeiter As DataObjectMitarbeiter = CType(e.AddedItems(0), DataObjectMitarbeiter)
                        strItemName = pDataObjectMitarbeiter.Name1
                    Case sender Is radgrdFahrzeuge
                        Dim pDataObjectFahrzeug As DataObjectFahrzeugMaschine = CType(e.AddedItems(0), DataObjectFahrzeugMaschine)
                        strItemName = pDataObjectFahrzeug.Bezeichnung
                    Case sender Is radgrdMaschinen
                        Dim pDataObjectMaschine As DataObjectFahrzeugMaschine = CType(e.AddedItems(0), DataObjectFahrzeugMaschine)
                        strItemName = pDataObjectMaschine.Bezeichnung
                End Select
                ' On the Detail tab, each project tile is cleared and then searched. Every tile
                ' with a match keeps its selection and is scrolled to, so the tile view ends on
                ' the last matching project.
                If radtabPlanung.SelectedItem Is radtabitmPlanungDetail Then
                    For Each radtvi As RadTileViewItem In radtivProjekte.Items
                        If TypeOf radtvi.Content Is WinPlanerProjekt Then
                            Dim objWinPlanerProjekt As WinPlanerProjekt = CType(radtvi.Content, WinPlanerProjekt)
                            With objWinPlanerProjekt.radlstProjekt
                                .SelectedItem = Nothing
                                ' Find takes the first position with the name in each project, so
                                ' a duplicate name within one project selects only its first
                                ' occurrence.
                                Dim projektPos As DataObjects.DataObjectProjektPosition = CType(.ItemsSource, List(Of DataObjects.DataObjectProjektPosition)).Find(Function(i) i.Name = strItemName)
                                If IsNothing(projektPos) = False Then
                                    .SelectedItem = projektPos
                                    .BringIntoView()
                                    BorderlineProjekt(objWinPlanerProjekt.Tag, False)
                                    Me.radtivProjekte.BringIntoView(radtvi)
                                End If
                            End With
                        End If
                    Next
                ElseIf radtabPlanung.SelectedItem Is radtabitmPlanungKomfort Then
                    ' On the Komfort tab, positions sit inside the small content of each fluid
                    ' tile. The row index is counted separately for each tile so
                    ' BringIndexIntoView gets that tile's own row.
                    For Each radtvi As RadTileViewItem In Me.ProjektAnsicht.radtivProjekte.Items
                        Dim intRowIndex As Integer = 0
                        If TypeOf radtvi.Content Is RadFluidContentControl Then
                            If TypeOf CType(radtvi.Content, RadFluidContentControl).SmallContent Is ProjektTileViewItem Then
                                Dim pProjektTileView As ProjektTileViewItem = CType(CType(radtvi.Content, RadFluidContentControl).SmallContent, ProjektTileViewItem)
                                pProjektTileView.radgrdProjekt.SelectedItem = Nothing
                                For Each pProjektPosition As DataObjects.DataObjectProjektPosition In pProjektTileView.radgrdProjekt.ItemsSource
                                    If pProjektPosition.Name = strItemName Then
                                        pProjektTileView.radgrdProjekt.BringIndexIntoView(intRowIndex)
                                        pProjektTileView.radgrdProjekt.SelectedItem = pProjektPosition
                                        Me.ProjektAnsicht.radtivProjekte.BringIntoView(radtvi)
                                        pProjektTileView.radgrdProjekt.Focus()
                                        ' This leaves only the inner loop, so later tiles are
                                        ' still searched, and each one with a match gets its own
                                        ' selection and focus.
                                        Exit For
                                    End If
                                    intRowIndex = intRowIndex + 1
                                Next
                            End If
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, , MessageBoxButton.OK)
        End Try
    End Sub

End Class
