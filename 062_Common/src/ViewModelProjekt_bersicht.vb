' Builds the data a Telerik RadScheduleView needs for a project overview: one "Projekt" resource
' type whose rows are the Reparatur row plus one row per ordinary project, recurring non-working
' slots plus holiday slots, and all-day appointments for work orders, construction phases and
' booked vehicles or machines. The constructor runs every step in a fixed order and fills private
' collections that the public properties hand to the view. Project rows and appointments are both
' derived from AppSettings.ProjektAuswahl, and both send repairs and non-repair Sonderfall-1 items
' to the shared Reparatur row. The resource types and their backup are Shared, so each new
' instance replaces them for all instances.
Imports System.Collections.ObjectModel
Imports System.Windows.Media
Imports Telerik.Windows
Imports Telerik.Windows.Controls
Imports CommonPlanBZP.Classes
Imports Common.VB.Classes
Imports Common.VB.Dialogs

Public Class ViewModelProjektÜbersicht
    Dim m_groupFilter As Func(Of Object, Boolean)

    ''' <summary>
    ''' Recurring non-working slots rebuilt by UpdateWorkingHours; the constructor copies them into
    ''' _SpecialSlots, so the view receives them only through SpecialSlots.
    ''' </summary>
    Private _WorkingHours As ObservableCollection(Of Controls.ScheduleView.Slot)
    ''' <summary>
    ''' Used as both ResourceName and DisplayName of the shared row and as the resource name that
    ''' every repair-type or work-order appointment is attached to, so the row and its appointments
    ''' match by this one string.
    ''' </summary>
    Public Const _ResNameReparatur As String = "Reparatur"

    ''' <summary>
    ''' Filled only by SetAppointments, which adds to it and never clears it.
    ''' </summary>
    Private _Appointments As ObservableCollection(Of Controls.ScheduleView.Appointment)
    Private _SpecialSlots As ObservableCollection(Of Controls.ScheduleView.Slot)
    ''' <summary>
    ''' Shared, so the rows built by the most recent constructor call are what every instance
    ''' returns.
    ''' </summary>
    Private Shared _ResourcesTypes As ObservableCollection(Of ResourceType)
    ''' <summary>
    ''' Replaced by GenerateResourceTypes with a second type holding the same values as
    ''' _ResourcesTypes but in separate resource objects, so changing a row in one set does not
    ''' change the other.
    ''' </summary>
    Private Shared _ResourcesTypesBackUp As ObservableCollection(Of ResourceType)

    Public Property Appointments() As ObservableCollection(Of Controls.ScheduleView.Appointment)
        Get
            Return Me._Appointments
        End Get
        Set(ByVal value As ObservableCollection(Of Controls.ScheduleView.Appointment))
            Me._Appointments = value
        End Set
    End Property

    Public Property SpecialSlots() As ObservableCollection(Of Controls.ScheduleView.Slot)
        Get
            ' Each read attaches the Reparatur resource and every project number from
            ' ProjektAuswahl to every slot, so each slot applies to all rows, including projects
            ' added after construction. The Any checks stop repeated reads from adding duplicates.
            For Each _Slot In _SpecialSlots
                If Not _Slot.Resources.Any(Function(r) r.ResourceName = _ResNameReparatur AndAlso r.ResourceType = "Projekt") Then _Slot.Resources.Add(New Resource(_ResNameReparatur, "Projekt"))
                For Each itm In AppSettings.ProjektAuswahl
                    If Not _Slot.Resources.Any(Function(r) r.ResourceName = itm.PrjNr AndAlso r.ResourceType = "Projekt") Then _Slot.Resources.Add(New Resource(itm.PrjNr, "Projekt"))
                Next
            Next
            Return Me._SpecialSlots
        End Get
        Set(ByVal value As ObservableCollection(Of Controls.ScheduleView.Slot))
            Me._SpecialSlots = value
        End Set
    End Property

    Public Shared Property ResourcesTypes() As ObservableCollection(Of ResourceType)
        Get
            Return _ResourcesTypes
        End Get
        Set(ByVal value As ObservableCollection(Of ResourceType))
            _ResourcesTypes = value
        End Set
    End Property

    Public Shared Property ResourcesTypesBackUp() As ObservableCollection(Of ResourceType)
        Get
            Return _ResourcesTypesBackUp
        End Get
        Set(ByVal value As ObservableCollection(Of ResourceType))
            _ResourcesTypesBackUp = value
        End Set
    End Property

    ''' <summary>
    ''' Fills in ProjektArt for every selected project that has none, then sorts ProjektAuswahl so
    ''' GenerateResourceTypes adds rows in that order. The type comes from the first phase in
    ''' ProjektÜbersichtBauphasen with the same project number, the same Reparatur flag and a
    ''' PA_Index above 0, looked up in ProjektArten. Without a match the text is "keine Projektart",
    ''' and because that text is not empty, later calls do not look the project up again.
    ''' </summary>
    Private Sub SortProjekteByProjektArt()
        Try
            Dim foundList = AppSettings.ProjektAuswahl.FindAll(Function(fc) fc.ProjektArt = String.Empty)
            If foundList.Count > 0 Then
                For Each item In foundList
                    Dim strProjektArt As String = "keine Projektart"
                    Dim foundBauphase = AppSettings.ProjektÜbersichtBauphasen.Find(Function(fc) fc.PrjNr = item.PrjNr And fc.Reparatur = item.Reparatur And fc.PA_Index > 0)
                    If Not IsNothing(foundBauphase) Then
                        Dim found = AppSettings.ProjektArten.Find(Function(fc) fc.PA_Index = foundBauphase.PA_Index)
                        If Not IsNothing(found) Then
                            strProjektArt = found.Bezeichnung
                        End If
                    End If
                    item.ProjektArt = strProjektArt
                Next
            End If
            ' Runs even when nothing was filled in, so the list is re-sorted on every call. An
            ' exception here or above is shown, and the list stays as far as it got.
            AppSettings.ProjektAuswahl.Sort(AddressOf ProjektÜbersichtOpt.SortProjektAuswahlByProjektArt)
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the single "Projekt" resource type whose rows the view shows, and replaces the Shared
    ''' backup with a second type holding matching rows. The Reparatur row is always added first.
    ''' The rest follow ProjektAuswahl order, which is sorted by project type beforehand when the
    ''' view setting is Projektart. On any exception the error is shown and Nothing is returned, so
    ''' the constructor then stores Nothing in ResourcesTypes.
    ''' </summary>
    Private Function GenerateResourceTypes(Optional ByVal pstrDefaultProjekt As String = "") As ObservableCollection(Of ResourceType)
        Dim res As New ObservableCollection(Of ResourceType)
        Dim type As New ResourceType("Projekt")
        Dim typebackup As New ResourceType("Projekt")
        Try
            ' Must come before the loop below, because the loop takes rows in list order and only
            ' then are they grouped by project type.
            If My.Settings.Ansicht = AnsichtTyp.Projektart Then
                SortProjekteByProjektArt()
            End If
            ' The Reparatur row has no customer, description or project number; it only collects
            ' appointments that have no project row of their own.
            type.Resources.Add(New ProjektÜbersichtResource With {.Aktiviert = True, .ResourceName = _ResNameReparatur, .DisplayName = _ResNameReparatur, .Kunde = "", .PrjBez = "", .PrjNr = "", .ProzentStatus = String.Empty})
            typebackup.Resources.Add(New ProjektÜbersichtResource With {.Aktiviert = True, .ResourceName = _ResNameReparatur, .DisplayName = _ResNameReparatur, .Kunde = "", .PrjBez = "", .PrjNr = "", .ProzentStatus = String.Empty})
            ' DirectCast needs the main window to be of type Main; any other window throws, and
            ' the method returns Nothing. The label reads "Arbeitsaufträge" only when the licence
            ' value is True, which matches SetAppointments placing work orders on this row only in
            ' that case.
            DirectCast(My.Application.MainWindow, Main).lblRepOrArbAuf.Content = If(AppSettings.WinGALLENEXLizenziert = True, "Arbeitsaufträge", _ResNameReparatur)
            pstrDefaultProjekt = ""
            If Not String.IsNullOrEmpty(pstrDefaultProjekt) Then
                For Each item In AppSettings.ProjektAuswahl
                    If item.PrjNr = pstrDefaultProjekt Then
                        type.Resources.Add(New ProjektÜbersichtResource With {.Aktiviert = item.Aktiviert, .ResourceName = item.PrjNr, .DisplayName = item.PrjNr, .Kunde = item.Kunde, .PrjBez = item.Suchbegriff, .PrjNr = item.PrjNr})
                        typebackup.Resources.Add(New ProjektÜbersichtResource With {.Aktiviert = item.Aktiviert, .ResourceName = item.PrjNr, .DisplayName = item.PrjNr, .Kunde = item.Kunde, .PrjBez = item.Suchbegriff, .PrjNr = item.PrjNr})
                        Exit For
                    End If
                Next
            End If
            For Each item In AppSettings.ProjektAuswahl
                If item.PrjNr <> pstrDefaultProjekt Then
                    ' Non-repair Sonderfall-1 projects get no row of their own, and
                    ' SetAppointments puts their phases on the Reparatur row. Of the remaining
                    ' entries, only those that are neither repairs nor work orders get a row,
                    ' keyed and shown by their project number.
                    If item.Reparatur = False And item.Sonderfall = 1 Then

                    Else
                        If item.Reparatur = False Then
                            If item.Arbeitsauftrag = False Then
                                type.Resources.Add(New ProjektÜbersichtResource With {.Aktiviert = item.Aktiviert, .ResourceName = item.PrjNr, .DisplayName = item.PrjNr, .Kunde = item.Kunde, .PrjBez = item.Suchbegriff, .PrjNr = item.PrjNr, .PrjEndeFix = item.PrjEndeFix})
                                typebackup.Resources.Add(New ProjektÜbersichtResource With {.Aktiviert = item.Aktiviert, .ResourceName = item.PrjNr, .DisplayName = item.PrjNr, .Kunde = item.Kunde, .PrjBez = item.Suchbegriff, .PrjNr = item.PrjNr, .PrjEndeFix = item.PrjEndeFix})
                            End If
                        End If
                    End If
                End If
            Next
            ' A new collection on each call, so anyone still holding the previous backup keeps the
            ' old rows.
            _ResourcesTypesBackUp = New ObservableCollection(Of ResourceType)
            _ResourcesTypesBackUp.Add(typebackup)
            res.Add(type)
            Return res
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' The steps run in this order because each one fills what a later one reads.
    ''' GenerateResourceTypes and SetAppointments read the licence flag. Working hours must exist
    ''' before they are copied into the special slots, holidays are added to that copy, and the
    ''' appointment list must exist before SetAppointments adds to it. The methods called after the
    ''' licence check catch their own exceptions, so a failing step shows a message and the
    ''' remaining steps still run.
    ''' </summary>
    Public Sub New(pBauphasen As List(Of CommonPlanBZP.DataObjects.Bauphase), Optional ByVal pstrDefaultProjekt As String = "")
        Try
            ' The licence result is kept in AppSettings, so the check runs only while the value is
            ' Nothing. It must come before the steps below, which read WinGALLENEXLizenziert.
            If IsNothing(AppSettings.WinGALLENEXLizenziert) Then
                Dim strLicFilenameRootPath = PathHelper.GetProgramDataDirectory() + "\Codex\Client\WinLizenzierung"
                Dim strLicFilenameSubPath = AppSettings.VelvelorPathServer + "Daten"

                ' Server, user and password for the licence check are read from the SQL client
                ' connection string.
                Dim connectionString = New SqlClient.SqlConnectionStringBuilder(AppSettings.ConnectionString_SQLClient)
                Dim strServer = connectionString.DataSource
                Dim strPWD = connectionString.Password
                Dim strUser = connectionString.UserID
                Dim lIC_Leasing As LIC_Check_Interfaces.ILizenzierung = Nothing
                If Not Lizenzierung.LizenzPruefung(DirectCast(My.Application.MainWindow, Main), strLicFilenameRootPath, strLicFilenameSubPath, strServer, strPWD, strUser, 1600, lIC_Leasing) Then
                    AppSettings.WinGALLENEXLizenziert = False
                Else
                    AppSettings.WinGALLENEXLizenziert = True
                End If
            End If
            Me._WorkingHours = New ObservableCollection(Of Controls.ScheduleView.Slot)
            UpdateWorkingHours()
            _ResourcesTypes = Me.GenerateResourceTypes(pstrDefaultProjekt)
            ' A new collection that holds the same slot objects, so adding holidays leaves
            ' _WorkingHours unchanged. Resources that the SpecialSlots getter adds to a slot do
            ' show up on these shared working-hours objects.
            Me._SpecialSlots = New ObservableCollection(Of Controls.ScheduleView.Slot)(Me._WorkingHours)
            Me.SetSpecialSlotsFeiertage()
            Me._Appointments = New ObservableCollection(Of Controls.ScheduleView.Appointment)
            Me.SetAppointments(pBauphasen, pstrDefaultProjekt)
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Each holiday becomes a slot from its Datum to exactly one day later. With Datum at midnight,
    ''' the slot covers that whole day and ends at the next midnight.
    ''' </summary>
    Private Sub SetSpecialSlotsFeiertage()
        Try
            For Each itm In AppSettings.Feiertage
                Me._SpecialSlots.Add(CreateSpecialSlotFeiertag(itm.Datum, DateAdd(DateInterval.Day, 1, itm.Datum)))
            Next
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' The slot starts with only the resource built by the one-argument Resource constructor. The
    ''' SpecialSlots getter adds the project resources when the slots are read.
    ''' </summary>
    Private Function CreateSpecialSlotFeiertag(ByVal pdatStart As DateTime, ByVal pdatEnde As DateTime) As Controls.ScheduleView.Slot
        Dim _slot = New Controls.ScheduleView.Slot With {
            .Start = pdatStart,
            .End = pdatEnde,
            .IsReadOnly = False
        }
        _slot.Resources.Add(New Resource("Projekt"))
        Return _slot
    End Function

    ''' <summary>
    ''' Fills _Appointments in three stages: work orders when licensed, then one appointment per
    ''' accepted construction phase, then per-day vehicle and machine bookings when either display
    ''' setting is on. Every appointment is all-day and attached to a "Projekt" resource, either the
    ''' phase's project number or the shared Reparatur row. Any exception shows a message and ends
    ''' the method, and the appointments added so far remain.
    ''' </summary>
    Private Sub SetAppointments(pBauphasen As List(Of CommonPlanBZP.DataObjects.Bauphase), Optional ByVal pstrDefaultProjekt As String = "")
        ' Parallel lists: the brush at index i belongs to the interruption GUID at index i. They
        ' are declared outside the pass loop, so phases of one interruption share the brush of the
        ' first one met in any pass.
        Dim unterbrechungGUIDs As New List(Of String)
        Dim backgr As New List(Of Brush)
        Try
            Dim _clrTemp As Brush
            Dim intRunden As Integer
            pstrDefaultProjekt = ""
            If String.IsNullOrEmpty(pstrDefaultProjekt) Then
                intRunden = 1
            Else
                intRunden = 2
            End If

            ' Work orders appear only when the licence value is True. In that case repair phases
            ' are dropped below, so the Reparatur row shows work orders instead of repair phases.
            If AppSettings.WinGALLENEXLizenziert = True Then
                For Each _ArbAufTermin In AppSettings.ArbeitsauftraegeTermine
                    Dim SubjectText = String.Empty
                    Dim toolTipText = String.Empty
                    ' A missing work order or document leaves subject and tooltip empty, but the
                    ' appointment is still created.
                    If Not IsNothing(AppSettings.Arbeitsauftraege) Then
                        Dim _Arbeitsauftrag = AppSettings.Arbeitsauftraege.Find(Function(f) f.ArbeitsauftragGUID = _ArbAufTermin.ArbeitsauftragGUID)
                        If Not IsNothing(_Arbeitsauftrag) Then
                            If Not IsNothing(_Arbeitsauftrag.Dokument) Then
                                SubjectText = _Arbeitsauftrag.Dokument.Schlagworte
                                toolTipText = $"erstellt durch: {_Arbeitsauftrag.Dokument.ErstelltDurch}" & vbCrLf
                                If Not IsNothing(_Arbeitsauftrag.Dokument.ErstelltAm) Then
                                    toolTipText &= $"erstellt am: {_Arbeitsauftrag.Dokument.ErstelltAm.ToString}" & vbCrLf
                                End If
                                toolTipText &= $"Auftrag-Key: {_Arbeitsauftrag.Dokument.AuftragKey}"
                            End If
                        End If

                    End If
                    ' Start and end are rebuilt from the date parts, so a termin at any time of
                    ' day spans 00:00:00 to 23:59:59 of its day. The Url carries the termin GUID,
                    ' so the appointment keeps the identity of its record.
                    Dim appointment As New Controls.ScheduleView.Appointment With {
                                .Location = "ArbAuf",
                                .Subject = SubjectText,
                                .Body = toolTipText,
                                .Importance = Controls.ScheduleView.Importance.High,
                                .Category = New Category With {.CategoryBrush = New SolidColorBrush(Colors.Violet)},
                                .IsAllDayEvent = True,
                                .Start = New Date(DateAndTime.DatePart(DateInterval.Year, _ArbAufTermin.DatumZeit), DateAndTime.DatePart(DateInterval.Month, _ArbAufTermin.DatumZeit), DateAndTime.DatePart(DateInterval.Day, _ArbAufTermin.DatumZeit), 0, 0, 0),
                                .End = New Date(DateAndTime.DatePart(DateInterval.Year, _ArbAufTermin.DatumZeit), DateAndTime.DatePart(DateInterval.Month, _ArbAufTermin.DatumZeit), DateAndTime.DatePart(DateInterval.Day, _ArbAufTermin.DatumZeit), 23, 59, 59),
                                .Url = _ArbAufTermin.ArbAufTerminGUID
                    }
                    appointment.Resources.Add(New Resource(_ResNameReparatur, "Projekt"))
                    Me._Appointments.Add(appointment)
                Next
            End If


            ' With one pass, every phase is accepted. With two passes, the first accepts only
            ' phases of the default project and the second accepts all others, so the default
            ' project's appointments are added first. Project numbers are compared
            ' case-insensitively here.
            For j As Integer = 1 To intRunden
                For Each Bauphase In pBauphasen
                    Dim blnCreateTermin As Boolean = False

                    If intRunden = 1 Then
                        blnCreateTermin = True
                    Else
                        If intRunden = 2 Then
                            If j = 1 Then
                                If Bauphase.PrjNr.ToUpper = pstrDefaultProjekt.ToUpper Then
                                    blnCreateTermin = True
                                End If
                            Else
                                If j = 2 Then
                                    If Not Bauphase.PrjNr.ToUpper = pstrDefaultProjekt.ToUpper Then
                                        blnCreateTermin = True
                                    End If
                                End If
                            End If
                        End If
                    End If

                    ' Overrides the pass decision: with the licence value True, no repair phase
                    ' gets an appointment.
                    If Bauphase.Reparatur = True Then
                        If AppSettings.WinGALLENEXLizenziert = True Then
                            blnCreateTermin = False
                        End If
                    End If

                    ' The phase needs a ProjektAuswahl entry with exactly the same project number
                    ' (case-sensitive String.Equals) and the same Reparatur flag. Without one it
                    ' is skipped in every pass.
                    Dim _ProjektAuswahl = AppSettings.ProjektAuswahl.Find(
                        Function(p)
                            Return String.Equals(p.PrjNr, Bauphase.PrjNr) And p.Reparatur = Bauphase.Reparatur
                        End Function)

                    If IsNothing(_ProjektAuswahl) Then
                        blnCreateTermin = False
                    End If

                    If blnCreateTermin Then
                        Dim appointment As New Controls.ScheduleView.Appointment With {
                            .Location = "Bauphase",
                            .Subject = Bauphase.Bezeichnung
                        }

                        ' The Kolonne is added as a second subject line only when the company
                        ' setting is on, KO_Index is above 0 and a Kolonne with that index exists.
                        If AppSettings.EinstellungenFirma.AnsichtStandardKolonne Then
                            If Bauphase.KO_Index > 0 Then
                                Dim _gefChosenKolonne = AppSettings.Kolonnen.Find(Function(fc) fc.KO_Index = Bauphase.KO_Index)
                                If Not IsNothing(_gefChosenKolonne) Then
                                    With appointment
                                        .Subject = $"{.Subject}{vbNewLine}Kolonne: {_gefChosenKolonne.Bezeichnung}"
                                    End With
                                End If

                            End If
                        End If

                        ' The body is built in order: tooltip, then a predecessor line that is
                        ' always added (VorgängerBauphase 0 is shown as "keiner"), then Bemerkung
                        ' if it has text. With an empty tooltip, the body starts with a line
                        ' break.
                        If Not String.IsNullOrEmpty(Bauphase.ToolTip) Then
                            appointment.Body = Bauphase.ToolTip
                        End If

                        If Bauphase.VorgängerBauphase = 0 Then
                            appointment.Body &= $"{vbNewLine}Vorgänger: keiner"
                        Else
                            appointment.Body &= $"{vbNewLine}Vorgänger: {Bauphase.VorgängerBauphaseBezeichnung}"
                        End If

                        If Not String.IsNullOrEmpty(Bauphase.Bemerkung) Then
                            appointment.Body &= $"{vbNewLine}Bemerkung: {Bauphase.Bemerkung}"
                        End If

                        appointment.Importance = Controls.ScheduleView.Importance.Low

                        ' Repairs and non-repair Sonderfall-1 phases share this branch and land on
                        ' the Reparatur row. A phase with Sonderfall 1 is labelled "Projektnummer"
                        ' even when it is a repair; all others are labelled "Auftragsnummer".
                        If Bauphase.Reparatur = True Or (Bauphase.Reparatur = False And Bauphase.Sonderfall = 1) Then
                            appointment.Body &= vbNewLine & vbNewLine & If(Bauphase.Sonderfall = 1, "Projektnummer: ", "Auftragsnummer: ") & Bauphase.PrjNr
                            Dim strSuchbegriff = AppSettings.GetSuchbegriffFromProjektAuswahl(Bauphase.PrjNr, Bauphase.Reparatur)
                            If Not String.IsNullOrEmpty(strSuchbegriff) Then
                                appointment.Body &= vbNewLine & strSuchbegriff
                            Else
                                appointment.Body &= vbNewLine & "kein Suchbegriff"
                            End If
                            ' Colours are found by their SaveConfig key; a missing entry falls
                            ' back to Transparent.
                            Dim foundColor = AppSettings.Farben.Find(Function(fc) fc.SaveConfig = "ReparaturColor")
                            If Not IsNothing(foundColor) Then
                                _clrTemp = New SolidColorBrush(foundColor.Farbe)
                            Else
                                _clrTemp = New SolidColorBrush(System.Windows.Media.Colors.Transparent)
                            End If
                        Else
                            If Bauphase.Gerüst = True Then
                                ' GerüstStichtag may be empty; when present it is shown as day,
                                ' month and two-digit year.
                                If Not IsNothing(Bauphase.GerüstStichtag) Then
                                    appointment.Body &= vbNewLine & "Gerüstplanung bis: " & Bauphase.GerüstStichtag.Value.ToString("dd.MM.yy")
                                End If
                            End If

                            ' ColorIndex 1 to 10 maps to the key BauphaseColor plus the number, so
                            ' 3 gives "BauphaseColor3". Any other index, including 0, gives
                            ' Transparent.
                            Select Case Bauphase.ColorIndex
                                Case 1 To 10
                                    Dim cSaveConfig = $"BauphaseColor{Bauphase.ColorIndex.ToString}"
                                    Dim foundColor = AppSettings.Farben.Find(Function(fc) fc.SaveConfig = cSaveConfig)
                                    If Not IsNothing(foundColor) Then
                                        _clrTemp = New SolidColorBrush(foundColor.Farbe)
                                    Else
                                        _clrTemp = New SolidColorBrush(System.Windows.Media.Colors.Transparent)
                                    End If
                                Case Else
                                    _clrTemp = New SolidColorBrush(System.Windows.Media.Colors.Transparent)
                            End Select
                        End If

                        ' Phases that share an UnterbrechungGUID are drawn in one colour. The
                        ' first one met records its current brush, and each later one takes that
                        ' brush and is marked Tentative. The recorded brush is taken before the
                        ' finished and project-type overrides below, which can still replace it
                        ' for each phase.
                        If Not String.IsNullOrEmpty(Bauphase.UnterbrechungGUID) Then
                            Dim indexGUID = unterbrechungGUIDs.IndexOf(Bauphase.UnterbrechungGUID)
                            If indexGUID >= 0 Then
                                _clrTemp = backgr(indexGUID)
                                appointment.TimeMarker = Controls.TimeMarker.Tentative
                            Else
                                unterbrechungGUIDs.Add(Bauphase.UnterbrechungGUID)
                                backgr.Add(_clrTemp)
                            End If
                        End If
                        ' The appointment starts at midnight of Beginn. The end day comes from
                        ' DateBauphaseEndCheckWeekEnd with the phase's Beginn, Dauer and
                        ' SamstagArbeit, and is then set to that day's last second.
                        appointment.Start = New Date(DateAndTime.DatePart(DateInterval.Year, Bauphase.Beginn), DateAndTime.DatePart(DateInterval.Month, Bauphase.Beginn), DateAndTime.DatePart(DateInterval.Day, Bauphase.Beginn), 0, 0, 0)
                        Dim datEnde = DateTimeFunctions.DateBauphaseEndCheckWeekEnd(Bauphase.Beginn, Bauphase.Dauer, Bauphase.SamstagArbeit)
                        appointment.End = New Date(DateAndTime.DatePart(DateInterval.Year, datEnde), DateAndTime.DatePart(DateInterval.Month, datEnde), DateAndTime.DatePart(DateInterval.Day, datEnde), 23, 59, 59)
                        ' A phase whose computed end lies before today gets the finished colour.
                        ' This replaces the category, interruption or repair colour chosen above.
                        If datEnde < Date.Today Then
                            Dim foundColor = AppSettings.Farben.Find(Function(fc) fc.SaveConfig = "BauphaseAbgeschlossenColor")
                            If Not IsNothing(foundColor) Then
                                _clrTemp = New SolidColorBrush(foundColor.Farbe)
                            Else
                                _clrTemp = New SolidColorBrush(System.Windows.Media.Colors.Transparent)
                            End If
                        End If

                        ' In the project-type view, non-repair phases drop every earlier colour:
                        ' Transparent when PA_Index is 0, otherwise the project type's brush. An
                        ' index with no matching project type is set to 0 on the phase object
                        ' itself, which changes the caller's list.
                        If My.Settings.Ansicht = AnsichtTyp.Projektart Then
                            If Not Bauphase.Reparatur Then
                                _clrTemp = New SolidColorBrush(System.Windows.Media.Colors.Transparent)
                                If Not Bauphase.PA_Index = 0 Then
                                    Dim _ProjektArt = AppSettings.ProjektArten.Find(Function(fc) fc.PA_Index = Bauphase.PA_Index)
                                    If Not IsNothing(_ProjektArt) Then
                                        _clrTemp = _ProjektArt.MediaBrush
                                    Else
                                        Bauphase.PA_Index = 0
                                    End If
                                End If
                            End If
                        End If

                        appointment.Category = New Category With {.CategoryBrush = _clrTemp}
                        appointment.IsAllDayEvent = True
                        appointment.Url = Bauphase.URL
                        ' Uses the same rule as GenerateResourceTypes: these phases have no
                        ' project row, so they go to the Reparatur row.
                        If Bauphase.Reparatur = True Or (Bauphase.Reparatur = False And Bauphase.Sonderfall = 1) Then
                            appointment.Resources.Add(New Resource(_ResNameReparatur, "Projekt"))
                        Else
                            appointment.Resources.Add(New Resource(Bauphase.PrjNr, "Projekt"))
                        End If
                        Me._Appointments.Add(appointment)
                    End If
                Next
            Next

            ' Without either display setting, the data query below is never run.
            If Not My.Settings.GeräteAnzeigen And Not My.Settings.FahrzeugeAnzeigen Then
                Exit Sub
            End If

            ' Typ codes used in the row filter below, as the inline notes name them.
            Dim Maschine As Integer = 2 'Gerät
            Dim Fahrzeug As Integer = 1 'Fahrzeug

            Dim radSched As Telerik.Windows.Controls.RadScheduleView = DirectCast(My.Application.MainWindow, Main).radSchedProjektÜbersicht
            Dim KO_MoAnkerCall = ""
            ' One query loads the data from AppSettings.StichtagRückwirkend to a fixed far-future
            ' date. The loop below only filters this table in memory, once per phase.
            Dim dsGräteTransportList = CommonPlanBZP.Classes.PlanBZPData.GetDataProjektDatenZeitraum(KO_MoAnkerCall, "", False, AppSettings.StichtagRückwirkend, New Date(2099, 12, 31), True, True)

            Dim iDsCount As Integer = dsGräteTransportList.Tables(0).Rows.Count
            ' Unlike the phase loop above, this loop applies neither the pass, licence nor
            ' ProjektAuswahl checks; every phase with a URL is looked up.
            For Each Bauphase In pBauphasen
                If IsNothing(Bauphase.URL) = False Then
                    Dim strFilterParam = ""
                    If My.Settings.GeräteAnzeigen = True And My.Settings.FahrzeugeAnzeigen = True Then
                        ' DataTable.Select filter text. Quotes in the URL are doubled so they stay
                        ' inside the string literal. With both settings on it reads BZPGUID =
                        ' '<url>' AND (Typ = 2 OR  Typ = 1). The early exit above ensures that one
                        ' of the three branches always sets it.
                        strFilterParam = "BZPGUID = '" & Bauphase.URL.Replace("'", "''") & "'" & " AND " & "(" & "Typ = " & Maschine.ToString & " OR " & " Typ = " & Fahrzeug.ToString & ")"
                    Else
                        If My.Settings.GeräteAnzeigen = True And My.Settings.FahrzeugeAnzeigen = False Then
                            strFilterParam = "BZPGUID = '" & Bauphase.URL.Replace("'", "''") & "'" & " AND " & "(" & "Typ = " & Maschine.ToString & ")"
                        Else
                            If My.Settings.GeräteAnzeigen = False And My.Settings.FahrzeugeAnzeigen = True Then
                                strFilterParam = "BZPGUID = '" & Bauphase.URL.Replace("'", "''") & "'" & " AND " & "(" & "Typ = " & Fahrzeug.ToString & ")"
                            End If
                        End If
                    End If

                    Dim RowsDs As DataRow() = dsGräteTransportList.Tables(0).Select(strFilterParam)
                    For Each dr As DataRow In RowsDs
                        Dim FM_Index = CInt(dr("FM_Index"))

                        ' Only FM_Index values inside the vehicle or machine range are used. The
                        ' vehicle range is tested first, so a value in both ranges is looked up
                        ' only among vehicles.
                        If (FM_Index >= PlanBZPData.GetMinFMIndex(ResourceTyp.Fahrzeug) And FM_Index <= PlanBZPData.GetMaxFMIndex(ResourceTyp.Fahrzeug)) _
                        Or (FM_Index >= PlanBZPData.GetMinFMIndex(ResourceTyp.Maschine) And FM_Index <= PlanBZPData.GetMaxFMIndex(ResourceTyp.Maschine)) Then

                            Dim groupName As String = Nothing
                            Dim resname As String = ""

                            If FM_Index >= PlanBZPData.GetMinFMIndex(ResourceTyp.Fahrzeug) And FM_Index <= PlanBZPData.GetMaxFMIndex(ResourceTyp.Fahrzeug) Then
                                Dim _gefFahrzeuge = AppSettings.Fahrzeuge.Find(Function(fc) fc.FM_Index = FM_Index)
                                If Not IsNothing(_gefFahrzeuge) Then
                                    ' Key made of the phase URL, "[G]" and FM_Index; FM_Index 5
                                    ' gives "<url>[G]5". It is stored as the appointment Url, so
                                    ' every booking of one item within one phase carries the same
                                    ' key.
                                    groupName = Bauphase.URL & "[G]" & _gefFahrzeuge.FM_Index.ToString
                                    resname = _gefFahrzeuge.Bezeichnung
                                Else
                                End If
                            Else
                                If FM_Index >= PlanBZPData.GetMinFMIndex(ResourceTyp.Maschine) And FM_Index <= PlanBZPData.GetMaxFMIndex(ResourceTyp.Maschine) Then
                                    Dim _gefGeräte = AppSettings.Maschinen.Find(Function(fc) fc.FM_Index = FM_Index)
                                    If Not IsNothing(_gefGeräte) Then
                                        groupName = Bauphase.URL & "[G]" & _gefGeräte.FM_Index.ToString
                                        resname = _gefGeräte.Bezeichnung
                                    Else
                                    End If
                                End If
                            End If

                            ' A row whose FM_Index has no vehicle or machine entry leaves
                            ' groupName Nothing and adds nothing.
                            If IsNothing(groupName) = False Then
                                Dim subjectText As String = AppSettings.GetSuchbegriffFromProjektAuswahl(Bauphase.PrjNr, Bauphase.Reparatur)
                                Dim strBauleiter As String = AppSettings.GetBauleiterFromProjektAuswahl(Bauphase.PrjNr, Bauphase.Reparatur, Nothing)
                                Dim appointment As New Controls.ScheduleView.Appointment()
                                With appointment
                                    If Bauphase.Reparatur = True Or (Bauphase.Reparatur = False And Bauphase.Sonderfall = 1) Then
                                        appointment.Resources.Add(New Resource(_ResNameReparatur, "Projekt"))
                                    Else
                                        appointment.Resources.Add(New Resource(Bauphase.PrjNr, "Projekt"))
                                    End If

                                    ' One appointment per booking row, from the row's Datum to
                                    ' exactly one day later. Unlike the phase appointments, the
                                    ' times are not reset to the day's bounds.
                                    .Start = CDate(dr("Datum"))
                                    .End = DateAdd(DateInterval.Day, 1, .Start)
                                    Dim foundColor = AppSettings.Farben.Find(Function(fc) fc.SaveConfig = "GeräteColor")
                                    If Not IsNothing(foundColor) Then
                                        _clrTemp = New SolidColorBrush(foundColor.Farbe)
                                    Else
                                        _clrTemp = New SolidColorBrush(System.Windows.Media.Colors.Transparent)
                                    End If
                                    .Category = New Category With {.CategoryBrush = _clrTemp}
                                    .Importance = Controls.ScheduleView.Importance.Low
                                    .IsAllDayEvent = True
                                    ' Both text lines are always present; an empty Bauleiter is
                                    ' shown as "kein Bauleiter".
                                    .Body = "Bauphase: " & Bauphase.Bezeichnung & vbCrLf & "Bauleiter: " & If(String.IsNullOrEmpty(strBauleiter), "kein Bauleiter", strBauleiter)
                                    .Subject = resname
                                    .Url = groupName
                                End With
                                Me._Appointments.Add(appointment)
                            End If
                        End If
                    Next
                End If
            Next


        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Clears first, so running the method again does not add more slots.
    ''' </summary>
    Private Sub UpdateWorkingHours()
        Try
            Me._WorkingHours.Clear()

            ' Both values lie on one fixed anchor day, and only the time of day and the length of
            ' the slot matter. Each slot starts at the anchor day's last second and repeats weekly
            ' through its pattern.
            Dim startOfTheCurrentWeek As New Date(2011, 1, 1, 0, 0, 0)
            Dim endOfTheCurrentWeek As New Date(2011, 1, 1, 23, 59, 59)
            If AppSettings.EinstellungenFirma.SamstagArbeit = True Then
                ' With Saturday work, the slot repeats each Saturday and lasts one day and one
                ' second, so it ends at Monday midnight and blocks Sunday. Otherwise it repeats
                ' each Friday for two days and one second, blocking Saturday and Sunday.
                Me._WorkingHours.Add(New NoWorkSlotProjektÜbersicht(endOfTheCurrentWeek, startOfTheCurrentWeek.AddDays(2)) With {
                    .RecurrencePattern = New Controls.ScheduleView.RecurrencePattern(Nothing, Controls.ScheduleView.RecurrenceDays.Saturday, Controls.ScheduleView.RecurrenceFrequency.Weekly, 1, Nothing, Nothing)
                })
            Else
                Me._WorkingHours.Add(New NoWorkSlotProjektÜbersicht(endOfTheCurrentWeek, startOfTheCurrentWeek.AddDays(3)) With {
                    .RecurrencePattern = New Controls.ScheduleView.RecurrencePattern(Nothing, Controls.ScheduleView.RecurrenceDays.Friday, Controls.ScheduleView.RecurrenceFrequency.Weekly, 1, Nothing, Nothing)
                })
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try
    End Sub

End Class
