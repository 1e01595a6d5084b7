' The partial Main window loads all construction phases (Bauphase) from the database once and
' feeds that list to several Telerik schedule views: the project overview, the column overview
' and, when enabled, the site-manager, equipment and staff calendars. It then aligns each view's
' current date and the utilization date range with the visible range. SetDataProjektÜbersicht
' stores the list in AppSettings.ProjektÜbersichtBauphasen, which the filter routines and
' BauphaseInnerhalbZeitraum read later, so it must be assigned before they run. Each filter
' routine rebuilds the first resource type of a view model's shared ResourcesTypes from its
' ResourcesTypesBackUp, keeping only projects that fit the visible period and the current site
' manager. Most routines catch exceptions and report them in a message box instead of passing them
' on.
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Threading
Imports System.Collections.ObjectModel
Imports AutoCompleteTextBox.Editors
Imports CommonPlanBZP.CommonPlan.Objects
Imports CommonPlanBZP.DataObjects
Imports System.Management
Imports Telerik.Windows.Data
Imports CommonPlanBZP
Imports SQL_DB_Interface.PrjData
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.Window
Imports Codex.OpenWeatherMap
Imports Common.VB.Classes

Partial Public Class Main
    Inherits System.Windows.Window

    'Inhalt Infoboard
    Private _dispTimer As DispatcherTimer

    ''' <summary>
    ''' Menu that SetOpacity dims or restores and that SetViewModeInfoboard hides.
    ''' </summary>
    Friend WithEvents radmnuMain As Telerik.Windows.Controls.RadMenu
    ''' <summary>
    ''' Panel that is made visible only in infoboard mode.
    ''' </summary>
    Friend WithEvents stpInfoboard As System.Windows.Controls.StackPanel


#Region "Sub-/Functions - public"

    ''' <summary>
    ''' Reloads all phases and rebuilds every overview view model from them. pstrDefaultProjekt is
    ''' passed to the view models and picks the start date. pbolSetScheduleViewCurrentDate with
    ''' pdatScheduleViewCurrentDate overrides that date instead.
    ''' </summary>
    Public Sub SetDataProjektÜbersicht(Optional pstrDefaultProjekt As String = "",
                                       Optional pbolSetScheduleViewCurrentDate As Boolean = False,
                                       Optional pdatScheduleViewCurrentDate As DateTime = Nothing,
                                       Optional pbolInfobox As Boolean = False)

        Try
            Me.Cursor = Cursors.Wait

            ' The info panel is shown only while the phases are read and is hidden again right
            ' after, before the views are rebuilt.
            If pbolInfobox Then InfoPanel("Bitte etwas Geduld, Daten aus der Velvelor-Nachkalkulation werden geprüft...", True)
            StartBGWVelvelorLohnwerte()

            Dim strDBerror As String = ""
            ' Any database error text comes back in strDBerror, which is checked afterwards.
            Dim colBauphase As List(Of Bauphase) = BZPData.ProjektData.GetDataProjektÜbersicht(strDBerror)
            If pbolInfobox Then InfoPanel("", False)

            ' A read error is only logged, and the rest of the method carries on with whatever
            ' list was returned.
            If strDBerror.Length > 0 Then
                Logging.Logger.WriteEntry("Beim Einlesen der Projektübersicht ist ein Fehler aufgetreten." & vbCrLf & strDBerror, TraceEventType.Error, "")
            End If

            ' Shared store read later by the filter routines and BauphaseInnerhalbZeitraum, so it
            ' is replaced before any of them are called below.
            AppSettings.ProjektÜbersichtBauphasen = colBauphase

            '------------------------------------------------------------------------------ 
            'Projektübersicht erstellen
            radSchedProjektÜbersicht.DataContext = New ViewModelProjektÜbersicht(colBauphase, pstrDefaultProjekt)

            '------------------------------------------------------------------------------ 
            'Kolonnenübersicht
            Kolonnenplanung.radschedKolonnenÜbersicht.DataContext = New ViewModelKolonnenÜbersicht(colBauphase, pstrDefaultProjekt)

            '------------------------------------------------------------------------------ 
            'Projektliste
            Kolonnenplanung.radgrdProjekte.ItemsSource = AppSettings.ProjektAuswahl.FindAll(Function(f) f.Arbeitsauftrag = False)

            'Projektübersicht Bauleiter
            Dim strBauleiter As String = ""
            ' The Tag of the selected combo item is the site-manager key. With nothing selected
            ' the key stays empty and the view model gets "".
            If Not IsNothing(radcboBauleiter.SelectedItem) Then
                strBauleiter = DirectCast(radcboBauleiter.SelectedItem, Telerik.Windows.Controls.RadComboBoxItem).Tag
            End If

            ' The three calendars are rebuilt only while the checkbox is ticked. IsChecked is a
            ' nullable Boolean, and Nothing counts as not ticked here.
            If chkProjektKalender.IsChecked Then
                ProjektÜbersichtBauleiter.radschedProjektKalender.DataContext = New ViewModelProjektÜbersichtBauleiter(colBauphase, strBauleiter)
                ProjektÜbsersichtGeräte.radschedProjektKalender.DataContext = New ViewModelProjektÜbersichtGeräte(colBauphase)
                ProjektÜbersichtMitarbeiter.radschedProjektKalender.DataContext = New ViewModelProjektÜbersichtMitarbeiter(colBauphase)

                ' This runs after the new Bauleiter view model exists, because the filter reads
                ' its shared ResourcesTypes.
                SetFilterBeobachtungszeitraumÜbersichtBauleiter()
            End If


            ' 31.12.2099 serves as a "no date found" marker. Without an explicit date, the
            ' earliest start of the default project's non-repair phases wins. For example, phases
            ' starting 3.5. and 12.4. give 12.4. If no phase matches, the marker stays and the
            ' view date is left alone.
            Dim dateScheduleViewCurrentDate As DateTime = New Date(2099, 12, 31)
            ' If True is passed without a date, pdatScheduleViewCurrentDate is DateTime.MinValue.
            ' That is below the marker, so the view is moved to it when it lies outside the range.
            If pbolSetScheduleViewCurrentDate Then
                dateScheduleViewCurrentDate = pdatScheduleViewCurrentDate
            Else
                For Each itmBauphase As Bauphase In AppSettings.ProjektÜbersichtBauphasen
                    If itmBauphase.PrjNr = pstrDefaultProjekt And Not itmBauphase.Reparatur Then
                        If itmBauphase.Beginn < dateScheduleViewCurrentDate Then dateScheduleViewCurrentDate = itmBauphase.Beginn
                    End If
                Next
            End If

            ' Specifies the current date in the schedule view
            If dateScheduleViewCurrentDate < New Date(2099, 12, 31) Then
                ' The view only jumps when the date lies outside the visible range, so a date
                ' already on screen does not scroll the view. End is treated as exclusive here.
                If dateScheduleViewCurrentDate < radSchedProjektÜbersicht.VisibleRange.Start Or
                    dateScheduleViewCurrentDate >= radSchedProjektÜbersicht.VisibleRange.End Then

                    radSchedProjektÜbersicht.CurrentDate = dateScheduleViewCurrentDate
                End If
            End If

            'Calculate both dates
            Dim dateVon As DateTime = radSchedProjektÜbersicht.VisibleRange.Start
            ' VisibleRange.End is the first day after the range, so one day is subtracted to get
            ' the last visible day. For example, Start 1.4. and End 1.5. give dateBis 30.4.
            Dim dateBis As DateTime = DateAdd(DateInterval.Day, -1, (radSchedProjektÜbersicht.VisibleRange.End))

            ' The date pickers show the same period that the utilization is calculated for.
            raddtpAuslastungVon.SelectedDate = dateVon
            raddtpAuslastungBis.SelectedDate = dateBis


            'Update Auslastung für den ausgewählten Beobachtungszeitraum
            AuslastungUpdatePro(colBauphase, dateVon, dateBis)

            ' The day headers are refreshed after AuslastungUpdatePro has recalculated the values
            ' for the period.
            RefreshAuslastungTagHeader()

        Catch ex As Exception
            ' On any failure the user gets a message box. Finally always restores the cursor to
            ' _curDefault.
            MessageBox.Show(Me, "Fehler: " & ex.Message & " in Modul:Main.SetDataProjektÜbersicht()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        Finally
            Me.Cursor = _curDefault
        End Try

    End Sub

    ''' <summary>
    ''' Lighter reload that rebuilds only the column overview and the utilization, from a fresh read
    ''' of the same phases.
    ''' </summary>
    Public Sub SetDataKolonnenÜbersicht(Optional pstrDefaultProjekt As String = "",
                                        Optional pbolSetScheduleViewCurrentDate As Boolean = False,
                    Optional pdatScheduleViewCurrentDate As DateTime = Nothing)

        Try
            Me.Cursor = Cursors.Wait

            Dim strDBerror As String = ""
            Dim colBauphase As List(Of Bauphase) = BZPData.ProjektData.GetDataProjektÜbersicht(strDBerror)

            If strDBerror.Length > 0 Then
                Logging.Logger.WriteEntry("Beim Einlesen der Projektübersicht ist ein Fehler aufgetreten." & vbCrLf & strDBerror, TraceEventType.Error, "")
            End If
            ' Replaces the shared phase list as well, so later filters see the newly read data.
            AppSettings.ProjektÜbersichtBauphasen = colBauphase

            '------------------------------------------------------------------------------ 
            'Kolonnenübersicht
            Kolonnenplanung.radschedKolonnenÜbersicht.DataContext = New ViewModelKolonnenÜbersicht(colBauphase, pstrDefaultProjekt)

            'Calculate both dates
            Dim dateVon As DateTime = Kolonnenplanung.radschedKolonnenÜbersicht.VisibleRange.Start
            ' The period here comes from the column overview's own visible range, with the same
            ' exclusive-end correction.
            Dim dateBis As DateTime = DateAdd(DateInterval.Day, -1, (Kolonnenplanung.radschedKolonnenÜbersicht.VisibleRange.End))

            'Update Auslastung für den ausgewählten Beobachtungszeitraum
            AuslastungUpdatePro(colBauphase, dateVon, dateBis)

        Catch ex As Exception
            MessageBox.Show(Me, "Fehler: " & ex.Message & " in Modul:Main.SetDataKolonnenÜbersicht()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        Finally
            Me.Cursor = _curDefault
        End Try

    End Sub

#End Region


#Region "Sub-/Functions - private"

    ''' <summary>
    ''' Rebuilds the project resources of the site-manager calendar from its backup list. A
    ''' non-repair project is kept if either it has no dated phases and no site manager is set or it
    ''' belongs to the current one, or it has dated phases, its overall span overlaps the visible
    ''' range, and it matches the site-manager filter.
    ''' </summary>
    Private Sub SetFilterBeobachtungszeitraumÜbersichtBauleiter()

        Try
            'Filter setzen
            If IsNothing(ViewModelProjektÜbersichtBauleiter.ResourcesTypes) Then
                ProjektÜbersichtBauleiter.radschedProjektKalender.DataContext =
                    New ViewModelProjektÜbersichtBauleiter(AppSettings.ProjektÜbersichtBauphasen, String.Empty)
            End If

            Dim colResourcesTypes As ObservableCollection(Of Telerik.Windows.Controls.ResourceType) = ViewModelProjektÜbersichtBauleiter.ResourcesTypes
            Dim colResourcesTypesBackUp As ObservableCollection(Of Telerik.Windows.Controls.ResourceType) = ViewModelProjektÜbersichtBauleiter.ResourcesTypesBackUp

            ' The first resource type is assumed to hold the projects. It is removed, emptied,
            ' refilled and added back at the end, so the bound schedule receives collection change
            ' notifications.
            Dim resourceTypeProjekt As Telerik.Windows.Controls.ResourceType = colResourcesTypes(0)
            Dim dateVon As DateTime = ProjektÜbersichtBauleiter.radschedProjektKalender.VisibleRange.Start
            Dim dateBis As DateTime = DateAdd(DateInterval.Day, -1, (ProjektÜbersichtBauleiter.radschedProjektKalender.VisibleRange.End))

            colResourcesTypes.Remove(resourceTypeProjekt)
            resourceTypeProjekt.Resources.Clear()

            Dim strCurBauleiter As String = ""
            ' A site-manager number in AppSettings restricts the list to that person's projects.
            ' An empty number keeps all of them.
            If Not String.IsNullOrEmpty(AppSettings.BauleiterPersNr) Then
                strCurBauleiter = AppSettings.BauleiterPersNr
            End If

            ' Starts as Nothing and remembers the last site-manager name added. The name is shown
            ' only on the first of consecutive projects with the same name, so names A, A, B
            ' produce "A", "", "B". The grouping therefore depends on the backup order.
            Dim strCurBauleiter4Group As String

            'Projektübersicht
            For Each itmResource As ProjektÜbersichtResource In ViewModelProjektÜbersichtBauleiter.ResourcesTypesBackUp(0).Resources
                Dim strPrjNr As String = itmResource.ResourceName

                'Test auf PrjNr
                For Each itmProject As DataObjects.ProjektAuswahl In AppSettings.ProjektAuswahl
                    ' The first matching non-repair project ends the inner loop, either through
                    ' the ignore exit or after adding it. This gives at most one resource per
                    ' backup entry.
                    If itmProject.PrjNr = strPrjNr AndAlso Not itmProject.Reparatur Then
                        Dim boolIgnoreProject As Boolean = False

                        ' 1.1.2000 in both BauphaseFirst and BauphaseLast marks a project without
                        ' dated phases. Such projects are not date-filtered, only filtered by site
                        ' manager.
                        If itmProject.BauphaseFirst = #1/1/2000# And itmProject.BauphaseLast = #1/1/2000# Then
                            If String.IsNullOrEmpty(strCurBauleiter) Or
                                        strCurBauleiter = itmProject.BauleiterPersNr Then
                            Else
                                boolIgnoreProject = True
                            End If
                        Else
                            ' A project is dropped only if it ends before the period or starts
                            ' after it. With a period of 1.4. to 30.4., a project running 25.3. to
                            ' 2.4. is kept.
                            If itmProject.BauphaseLast < dateVon Or itmProject.BauphaseFirst > dateBis Then
                                boolIgnoreProject = True
                            Else
                                If Not String.IsNullOrEmpty(strCurBauleiter) Then
                                    If itmProject.BauleiterPersNr <> strCurBauleiter Then
                                        boolIgnoreProject = True
                                    End If
                                End If
                            End If
                        End If

                        If boolIgnoreProject Then
                            Exit For
                        End If

                        Dim strBauleiterName As String = ""
                        If IsNothing(strCurBauleiter4Group) Then
                            strCurBauleiter4Group = itmProject.BauleiterName
                            strBauleiterName = itmProject.BauleiterName
                        Else
                            If strCurBauleiter4Group = itmProject.BauleiterName Then
                                strBauleiterName = ""
                            Else
                                strCurBauleiter4Group = itmProject.BauleiterName
                                strBauleiterName = itmProject.BauleiterName
                            End If
                        End If

                        'ResourceType Projekt füllen
                        resourceTypeProjekt.Resources.Add(
                            New ProjektÜbersichtResource With {
                            .Aktiviert = itmProject.Aktiviert,
                            .ResourceName = itmProject.PrjNr,
                            .DisplayName = itmProject.PrjNr,
                            .Kunde = itmProject.Kunde,
                            .PrjBez = itmProject.Suchbegriff,
                            .PrjNr = itmProject.PrjNr,
                            .BauleiterName = strBauleiterName,
                            .PrjEndeFix = itmProject.PrjEndeFix
                            })

                        Exit For
                    End If
                Next
            Next

            ' When nothing qualifies, one placeholder row shows the period, for example " keine
            ' Projekte (01.04.-30.04.)", so the calendar is not empty.
            If resourceTypeProjekt.Resources.Count = 0 Then
                resourceTypeProjekt.Resources.Add(
                            New ProjektÜbersichtResource With {
                            .Aktiviert = True,
                            .PrjNr = " keine Projekte (" & dateVon.ToString("dd.MM.") & "-" & dateBis.ToString("dd.MM.") & ")"
                            })
            End If

            colResourcesTypes.Add(resourceTypeProjekt)

        Catch ex As Exception
            MessageBox.Show(Me, "Fehler: " & ex.Message & " in Modul:Main.SetFilterBeobachtungszeitraumÜbersichtBauleiter()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Shows only a message box and applies no filter to the equipment calendar.
    ''' </summary>
    Private Sub SetFilterBeobachtungszeitraumÜbersichtGeräte()

        MessageBox.Show(Me, "ToDo")

    End Sub

    ''' <summary>
    ''' Rebuilds the project overview resources from its backup list. The "Reparatur" row is always
    ''' kept, undated projects are kept only if listed in _ProjektListeSpecial, and dated projects
    ''' must have a phase in the visible period. Kept dated projects also get hours and a percentage
    ''' status.
    ''' </summary>
    Private Sub SetFilterBeobachtungszeitraumPrjÜbersicht()

        ' The company setting decides whether the invoice column of each project row is visible.
        ' The Reparatur row always hides it.
        Dim visRechnung As Visibility = If(AppSettings.EinstellungenFirma.AnsichtStandardRechnung, Visibility.Visible, Visibility.Collapsed)

        Try
            Dim colResourcesTypes As ObservableCollection(Of Telerik.Windows.Controls.ResourceType) = ViewModelProjektÜbersicht.ResourcesTypes
            Dim colResourcesTypesBackUp As ObservableCollection(Of Telerik.Windows.Controls.ResourceType) = ViewModelProjektÜbersicht.ResourcesTypesBackUp

            Dim resourceTypeProjekt As Telerik.Windows.Controls.ResourceType = colResourcesTypes(0)
            Dim dateVon As DateTime = radSchedProjektÜbersicht.VisibleRange.Start
            Dim dateBis As DateTime = DateAdd(DateInterval.Day, -1, (radSchedProjektÜbersicht.VisibleRange.End))

            colResourcesTypes.Remove(resourceTypeProjekt)
            resourceTypeProjekt.Resources.Clear()

            Dim strCurBauleiter As String = ""
            If Not String.IsNullOrEmpty(AppSettings.BauleiterPersNr) Then
                strCurBauleiter = AppSettings.BauleiterPersNr
            End If

            'Projektübersicht
            For Each itmResource As ProjektÜbersichtResource In ViewModelProjektÜbersicht.ResourcesTypesBackUp(0).Resources

                Dim strPrjNr As String = itmResource.ResourceName

                ' The repair entry is copied through as a fixed row with blank project fields,
                ' whatever the date or site-manager filter.
                If strPrjNr = "Reparatur" Then

                    resourceTypeProjekt.Resources.Add(
                        New ProjektÜbersichtResource With {
                            .Aktiviert = True,
                            .ResourceName = "Reparatur",
                            .DisplayName = "Reparatur",
                            .AnsichtRechnungen = Visibility.Collapsed,
                            .Kunde = "",
                            .PrjBez = "",
                            .PrjNr = "",
                            .PrjEndeFix = Nothing,
                            .ProzentStatus = String.Empty
                            })

                Else
                    'Test auf PrjNr
                    For Each itmProject As DataObjects.ProjektAuswahl In AppSettings.ProjektAuswahl
                        If itmProject.PrjNr = strPrjNr And Not itmProject.Reparatur Then
                            Dim strBauleiterName As String = ""

                            If itmProject.BauphaseFirst = #1/1/2000# And itmProject.BauphaseLast = #1/1/2000# Then
                                If String.IsNullOrEmpty(strCurBauleiter) Or
                                    strCurBauleiter = itmProject.BauleiterPersNr Then

                                    ' Undated projects need an entry in _ProjektListeSpecial on
                                    ' top of the site-manager check. They get no hours or status.
                                    If Not IsNothing(_ProjektListeSpecial.Find(Function(f) f.PrjNr = itmProject.PrjNr)) Then
                                        'ResourceType Projekt füllen
                                        resourceTypeProjekt.Resources.Add(
                                            New ProjektÜbersichtResource With {
                                                .Aktiviert = itmProject.Aktiviert,
                                                .ResourceName = itmProject.PrjNr,
                                                .DisplayName = itmProject.PrjNr,
                                                .AnsichtRechnungen = visRechnung,
                                                .Kunde = itmProject.Kunde,
                                                .PrjBez = itmProject.Suchbegriff,
                                                .PrjNr = itmProject.PrjNr,
                                                .PrjEndeFix = itmProject.PrjEndeFix
                                                })
                                    End If
                                End If
                            Else
                                Dim boolIgnoreProject As Boolean = False

                                ' Unlike the site-manager filter, this checks each phase
                                ' separately, so a project whose phases all fall before and after
                                ' the period is dropped even if its overall span covers it.
                                If Not BauphaseInnerhalbZeitraum(dateVon, dateBis, itmProject.PrjNr, itmProject.Reparatur) Then
                                    boolIgnoreProject = True
                                End If

                                If Not boolIgnoreProject Then
                                    If Not String.IsNullOrEmpty(strCurBauleiter) Then
                                        If itmProject.BauleiterPersNr <> strCurBauleiter Then
                                            boolIgnoreProject = True
                                        End If
                                    End If
                                End If

                                If Not boolIgnoreProject Then
                                    'BeobachtungsZeitraum

                                    'Ist- und Sollstunden ermitteln
                                    If itmProject.SollStunden = 0 Then
                                        itmProject.SollStunden = BZPData.ProjektData.GetDataSollStundenProjektergebnis(itmProject.PrjNr)
                                    End If

                                    If itmProject.IstStunden = 0 Then
                                        itmProject.IstStunden = BZPData.ProjektData.GetDataNachkalkulation(itmProject.PrjNr, itmProject.Reparatur, True, Nothing)
                                    End If

                                    If itmProject.SollStunden > 0 Then
                                        ' The status is booked hours as a percentage of planned
                                        ' hours, rounded to a whole number. For example, 45 of 120
                                        ' hours gives 37.5, which Math.Round's default rounding
                                        ' turns into "38 %". Without planned hours the status is
                                        ' "Info".
                                        itmProject.ProjektStatus = Math.Round(itmProject.IstStunden * 100 / itmProject.SollStunden, 0).ToString & " %"
                                    Else
                                        itmProject.ProjektStatus = "Info"
                                    End If

                                    '(ToolTip) StatusInfo Bauphase ergänzen
                                    Dim strToolTip As String

                                    ' The tooltip has two lines, planned and booked, each with a
                                    ' fallback text when the value is 0.
                                    strToolTip = "geplant: "
                                    If itmProject.SollStunden = 0 Then
                                        strToolTip &= "es liegt kein Projektergebnis (aus VelveLor) vor."
                                    Else
                                        strToolTip &= itmProject.SollStunden.ToString & " Std."
                                    End If

                                    strToolTip &= vbCrLf & "verbucht: "
                                    If itmProject.IstStunden = 0 Then
                                        strToolTip &= "es liegen (noch) keine Buchungen vor."
                                    Else
                                        strToolTip &= itmProject.IstStunden.ToString & " Std."
                                    End If

                                    'ResourceType Projekt füllen
                                    resourceTypeProjekt.Resources.Add(
                                        New ProjektÜbersichtResource With {
                                            .Aktiviert = itmProject.Aktiviert,
                                            .ResourceName = itmProject.PrjNr,
                                            .DisplayName = itmProject.PrjNr,
                                            .AnsichtRechnungen = visRechnung,
                                            .Kunde = itmProject.Kunde,
                                            .PrjBez = itmProject.Suchbegriff,
                                            .PrjNr = itmProject.PrjNr,
                                            .PrjEndeFix = itmProject.PrjEndeFix,
                                            .ProzentStatus = itmProject.ProjektStatus,
                                            .StatusInfo = strToolTip
                                            })
                                End If
                            End If

                            ' The first project with this number ends the search whether or not it
                            ' was added.
                            Exit For
                        End If
                    Next
                End If
            Next

            ' Adding the rebuilt type back raises the collection change that redraws the schedule.
            colResourcesTypes.Add(resourceTypeProjekt)

        Catch ex As Exception
            MessageBox.Show(Me, "Fehler: " & ex.Message & " in Modul:Main.SetFilterBeobachtungszeitraumPrjÜbersicht()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Returns True as soon as one phase of the project with the given repair flag overlaps the
    ''' period. No phases gives False. After an exception a message is shown and the function
    ''' returns its default, False.
    ''' </summary>
    Private Function BauphaseInnerhalbZeitraum(pdatVon As DateTime, pdatBis As DateTime, pstrPrjNr As String, pbolReparatur As Boolean) As Boolean

        Try
            Dim booValid As Boolean = False

            Dim listPhases As List(Of Bauphase) = AppSettings.ProjektÜbersichtBauphasen.FindAll(Function(f) f.PrjNr = pstrPrjNr AndAlso f.Reparatur = pbolReparatur)
            listPhases.Sort(New Comparison(Of Bauphase)(AddressOf Bauphase.SortBauphasenByBeginn))

            For Each itmPhase As Bauphase In listPhases

                Dim datBauphaseBeginn As DateTime = itmPhase.Beginn
                ' The phase end is derived from its start, its duration and whether Saturdays
                ' count as working days, using DateTimeFunctions.DateBauphaseEnde.
                Dim datBauphaseEnde As DateTime = DateTimeFunctions.DateBauphaseEnde(itmPhase.Beginn, itmPhase.Dauer, itmPhase.SamstagArbeit)

                ' Same inclusive overlap rule as in the site-manager filter: only phases that end
                ' before pdatVon or start after pdatBis are skipped.
                If datBauphaseEnde < pdatVon Or datBauphaseBeginn > pdatBis Then
                    Continue For
                Else
                    booValid = True
                    Exit For
                End If
            Next

            BauphaseInnerhalbZeitraum = booValid

        Catch ex As Exception
            MessageBox.Show(Me, "Fehler: " & ex.Message & " in Modul:Main.BauphaseInnerhalbZeitraum()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Function

    ''' <summary>
    ''' Fills the header fields from the first project matching both number and repair flag. With no
    ''' match, the fields keep their previous text.
    ''' </summary>
    Private Sub SetHeaderData(pstrPrjNr As String, pbolReparatur As Boolean)

        Try
            Dim objPrjAuswahl As DataObjects.ProjektAuswahl = AppSettings.ProjektAuswahl.Find(Function(f) f.PrjNr = pstrPrjNr AndAlso f.Reparatur = pbolReparatur)

            If Not IsNothing(objPrjAuswahl) Then
                actbProjektNr.Text = objPrjAuswahl.PrjNr
                txbProjektBezeichnung.Text = objPrjAuswahl.PrjBezeichnung
                txbProjektKunde.Text = objPrjAuswahl.Kunde
                txbProjektSuchbegriff.Text = objPrjAuswahl.Suchbegriff
                txbProjektTelefon.Text = objPrjAuswahl.Telefon
            End If

        Catch ex As Exception
            MessageBox.Show(Me, "Fehler: " & ex.Message & " in Modul:Main.SetHeaderData()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Sets the logical focus inside the stpFocus focus scope, which is not necessarily keyboard
    ''' focus.
    ''' </summary>
    Private Sub SetMyFocus(controlFocus As Object)
        FocusManager.SetFocusedElement(stpFocus, controlFocus)
        Dim ii As IInputElement = FocusManager.GetFocusedElement(stpFocus)

    End Sub

    ''' <summary>
    ''' Dims the menu and the project schedule to 30 % or restores full opacity. Controls that do
    ''' not exist yet are skipped.
    ''' </summary>
    Private Sub SetOpacity(pbolFullOpacity As Boolean)
        Try
            If pbolFullOpacity Then
                If Not IsNothing(radmnuMain) Then radmnuMain.Opacity = 1
                If Not IsNothing(radSchedProjektÜbersicht) Then radSchedProjektÜbersicht.Opacity = 1
            Else
                If Not IsNothing(radmnuMain) Then radmnuMain.Opacity = 0.3
                If Not IsNothing(radSchedProjektÜbersicht) Then radSchedProjektÜbersicht.Opacity = 0.3
            End If

        Catch ex As Exception
            MessageBox.Show(Me, "Fehler: " & ex.Message & " in Modul:Main.SetOpacity()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Sub

    ''' <summary>
    ''' The project-number box suggests entries from AppSettings.ProjektAuswahl with NurAktive False
    ''' and NurProjekte True.
    ''' </summary>
    Private Sub SetValuesAutoCompleteBox()

        Try
            actbProjektNr.Provider = New AutoCompleteBoxProjektNrProvider(AppSettings.ProjektAuswahl) With {
                .NurAktive = False,
                .NurProjekte = True
            }

        Catch ex As Exception
            MessageBox.Show(Me, "Fehler: " & ex.Message & " in Modul:Main.SetValuesAutoCompleteBox()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Sub


    ''' <summary>
    ''' Aktiviert/deaktiviert div. Funktionalitäten/Layouts für die Infobox-Ansicht
    ''' </summary>
    Private Sub SetViewModeInfoboard()
        Try

            ' The function bar is unpinned and disabled so it cannot be opened in infoboard mode.
            With Me.radpanFunktionsleiste
                .IsPinned = False
                .IsEnabled = False
            End With

            radmnuMain.Visibility = Windows.Visibility.Collapsed
            stpInfoboard.Visibility = Windows.Visibility.Visible
            chkFunktionsleiste.Visibility = Windows.Visibility.Collapsed

            ' The timer ticks every minute into Event_dispTimer_Tick, while the text shows
            ' _intRefreshIntervall as the refresh interval in minutes.
            _dispTimer = New DispatcherTimer
            AddHandler _dispTimer.Tick, AddressOf Event_dispTimer_Tick
            _dispTimer.Interval = New TimeSpan(0, 1, 0)
            _dispTimer.Start()

            Me.txbRefreshTimer.Text = _DefTextAktualisierung & _intRefreshIntervall.ToString & " Minuten."

        Catch ex As Exception
            MessageBox.Show(Me, "Fehler: " & ex.Message & " in Modul:Main.SetViewModeInfoboard()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Sub

#End Region

End Class
