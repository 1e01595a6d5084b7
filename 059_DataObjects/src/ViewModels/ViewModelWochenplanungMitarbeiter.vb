' Builds the data a Telerik RadScheduleView needs for a weekly plan per employee: a recurring
' weekend no-work slot, one slot per holiday, one resource per employee, and one appointment per
' employee position of each project, with optional work-order appointments. Everything is computed
' once in the constructor, which fills the working hours before copying them into the special
' slots, then adds holidays, then resource types, and finally appointments. The view's CurrentDate
' decides which holidays are loaded and which employees become resources. Resource types sit in a
' Shared field, so the most recently built instance sets them for every instance. Errors while
' building are shown in a message box rather than thrown to the caller.
Imports System
Imports Telerik.Windows.Controls
Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows.Media
Imports DataObjects
Imports ViewModels
Imports CommonPlanBZP
Imports System.Windows
Imports Telerik.Windows.Controls.ScheduleView
Imports Telerik.Windows.Data

Namespace ViewModels
Public Class ViewModelWochenplanungMitarbeiter


    ''' <summary>
    ''' Read only while building; its CurrentDate sets the holiday years and the entry/exit window
    ''' that decides which employees become resources.
    ''' </summary>
    Private _ScheduleControlWochenplan As Telerik.Windows.Controls.RadScheduleView
    ''' <summary>
    ''' Refilled by UpdateWorkingHours and copied into a new collection for _SpecialSlots by the
    ''' constructor, so changes made here later don't reach SpecialSlots.
    ''' </summary>
    Private _WorkingHours As ObservableCollection(Of Slot)
    Private _Wochenplanung As List(Of DataObjects.DataObjectProjekt)
    ''' <summary>
    ''' Turned into appointments only when the constructor gets pbolDisplayArbAuftraege = True.
    ''' </summary>
    Private _ArbAufTermine As List(Of ArbeitsauftragViewModel)

    Private _SpecialSlots As ObservableCollection(Of Slot)
    Private _Appointments As ObservableCollection(Of Telerik.Windows.Controls.ScheduleView.Appointment)
    ''' <summary>
    ''' Shared across instances: each constructor overwrites it, so a view bound to it sees the
    ''' resources of the most recently built plan.
    ''' </summary>
    Shared _ResourcesTypes As ObservableCollection(Of ResourceType)

    Public Property SpecialSlots() As ObservableCollection(Of Slot)
        Get
            ' Every read gives each slot a Mitarbeiter resource for every entry in
            ' AppSettings.Mitarbeiter, active or not, that the slot lacks; the Any check by name
            ' and type keeps repeated reads from adding duplicates.
            For Each sSlot As Slot In _SpecialSlots
                For Each adb As DataObjects.DataObjectMitarbeiter In AppSettings.Mitarbeiter
                    If Not sSlot.Resources.Any(Function(r As IResource) r.ResourceName = adb.Name1 AndAlso r.ResourceType = "Mitarbeiter") Then
                        sSlot.Resources.Add(New Resource(adb.Name1, "Mitarbeiter"))
                    End If
                Next
            Next
            Return _SpecialSlots
        End Get
        Set(ByVal value As ObservableCollection(Of Slot))
            _SpecialSlots = value
        End Set
    End Property

    Public Property Appointments() As ObservableCollection(Of Appointment)
        Get
            Return Me._Appointments
        End Get
        Set(ByVal value As ObservableCollection(Of Appointment))
            Me._Appointments = value
        End Set
    End Property

    Public Shared Property ResourcesTypes As ObservableCollection(Of ResourceType)
        Get
            Return _ResourcesTypes
        End Get
        Set(value As ObservableCollection(Of ResourceType))
            _ResourcesTypes = value
        End Set
    End Property

    ''' <summary>
    ''' Builds a single ResourceType "Mitarbeiter" holding one MitarbeiterResource per active
    ''' employee whose employment overlaps the shown period; Name1 is both the key and the display
    ''' text.
    ''' </summary>
    Private Function GenerateResourceTypesWochenPlanung(pbolDisplayArbAuftraege As Boolean) As ObservableCollection(Of ResourceType)
        Dim retVal As ObservableCollection(Of ResourceType)
        Dim resourceTypes As New ObservableCollection(Of ResourceType)
        Dim resourceTypeMitarbeiter As New ResourceType("Mitarbeiter")

        Try
            For Each adb As DataObjects.DataObjectMitarbeiter In AppSettings.Mitarbeiter
                If adb.Aktiv = True Then
                    Dim bolIsAssignable As Boolean = True

                    If Not IsNothing(adb.DatumEintritt) Then
                        ' Entry up to five days after CurrentDate still counts: with CurrentDate
                        ' on the 10th, entry on the 15th is kept, entry on the 16th is not.
                        If adb.DatumEintritt > DateAdd(DateInterval.Day, 5, _ScheduleControlWochenplan.CurrentDate) Then
                            bolIsAssignable = False
                        End If
                    End If
                    If Not IsNothing(adb.DatumAustritt) Then
                        ' Exit before CurrentDate removes the employee; exit on CurrentDate itself
                        ' or later keeps them.
                        If adb.DatumAustritt < _ScheduleControlWochenplan.CurrentDate Then
                            bolIsAssignable = False
                        End If
                    End If
                    ' Employees sharing a Name1 yield one resource, taken from the first of them
                    ' in AppSettings.Mitarbeiter.
                    If bolIsAssignable = True AndAlso IsNothing(CType(resourceTypeMitarbeiter.Resources.FirstOrDefault(Function(ByVal bl As IResource) bl.ResourceName = adb.Name1), MitarbeiterResource)) Then
                        resourceTypeMitarbeiter.Resources.Add(New MitarbeiterResource With {.ResourceName = adb.Name1, .DisplayName = adb.Name1, .Nummer = adb.Nummer})
                    End If
                End If
            Next

            resourceTypes.Add(resourceTypeMitarbeiter)

            retVal = resourceTypes
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

        ' If anything above throws, retVal was never assigned, so Nothing is returned after the
        ' message box.
        Return retVal
    End Function




    ''' <summary>
    ''' The call order matters: SpecialSlots are seeded from the working hours, so
    ''' UpdateWorkingHours must run first, and both the resources and the holidays depend on the
    ''' schedule control's CurrentDate.
    ''' </summary>
    Public Sub New(pradSchedWochenplan As RadScheduleView, pWochenplanung As List(Of DataObjects.DataObjectProjekt), pArbAufTermine As List(Of ArbeitsauftragViewModel), Optional pbolDisplayArbAuftraege As Boolean = False)
        Try
            _ScheduleControlWochenplan = pradSchedWochenplan
            _Wochenplanung = pWochenplanung
            _ArbAufTermine = pArbAufTermine

            Me._WorkingHours = New ObservableCollection(Of Slot)
            UpdateWorkingHours()

            ' Holidays are added to this copy only, so _WorkingHours keeps just the weekend slot.
            Me._SpecialSlots = New ObservableCollection(Of Slot)(Me._WorkingHours)
            SetSpecialSlotsFeiertage()

            Me._Appointments = New ObservableCollection(Of Appointment)
            _ResourcesTypes = GenerateResourceTypesWochenPlanung(pbolDisplayArbAuftraege)

            SetAppointmentsWochenPlanung(pbolDisplayArbAuftraege)

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub SetSpecialSlotsFeiertage()
        Try
            ' Holidays from the year before CurrentDate's year through the year after are loaded,
            ' so a week crossing New Year also gets the other year's days.
            Dim intYear As Integer = DatePart(DateInterval.Year, _ScheduleControlWochenplan.CurrentDate)

            Dim ldtblFeiertage As List(Of CommonPlanBZP.DataObjects.DataObjectFeiertag) = AppSettings.Feiertage.FindAll(Function(f As CommonPlanBZP.DataObjects.DataObjectFeiertag) f.Datum >= New Date(intYear - 1, 1, 1) And f.Datum <= New Date(intYear + 1, 12, 31))


            For Each drFeiertage As CommonPlanBZP.DataObjects.DataObjectFeiertag In ldtblFeiertage
                Dim fdatumDate As Date = drFeiertage.Datum
                ' Each holiday becomes a slot from its Datum to exactly one day later.
                Dim slotSpecial1 As Slot = CreateSpecialSlotFeiertag(fdatumDate, DateAdd(DateInterval.Day, 1, fdatumDate))
                _SpecialSlots.Add(slotSpecial1)
            Next

        Catch ex As Exception

            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Turns every employee position of every project into one appointment on the project's start
    ''' day and, when asked, adds one all-day appointment per work order not already shown for that
    ''' day.
    ''' </summary>
    Private Sub SetAppointmentsWochenPlanung(pbolDisplayArbAuftraege As Boolean)
        Dim fForeground As Brush
        Dim fBackground As Brush
        Dim redBrush As Brush

        Dim converter As BrushConverter = New BrushConverter()

        ' Only these three brushes are used below: the first for ordinary project positions, the
        ' second for work orders, the third for positions with PrjNr "99999999".
        fForeground = CType(converter.ConvertFromString("#FFC6D9F1"), Brush)
        fBackground = CType(converter.ConvertFromString("#f5fffa"), Brush)
        redBrush = CType(converter.ConvertFromString("#FFFFA07A"), Brush)

        Dim converter2 As ColorConverter = New ColorConverter()

        Dim col As Color = CType(ColorConverter.ConvertFromString("#FFC6D9F1"), Color)

        Dim result As Color

        Dim gradientColorBrush As LinearGradientBrush
        gradientColorBrush = New LinearGradientBrush()
        gradientColorBrush.GradientStops.Add(New GradientStop(col, 0.0))

        result = Color.FromArgb(150, col.R * 0.8, col.G * 0.8, col.B * 0.8)
        gradientColorBrush.GradientStops.Add(New GradientStop(result, 1.0))


        For Each MitarbeiterWoche As DataObjectProjekt In _Wochenplanung

            ' Projects flagged as work orders are left out entirely unless the caller asked to
            ' display work orders.
            If MitarbeiterWoche.Arbeitsauftrag AndAlso pbolDisplayArbAuftraege = False Then
                'Do nothing
            Else
                For Each pos As DataObjectProjektPosition In MitarbeiterWoche.ItemsSource
                    ' The vehicle and machine lists cover the whole project, so every employee
                    ' appointment of that project lists the same items.
                    Dim lstFahrzeuge As List(Of DataObjectProjektPosition) = MitarbeiterWoche.ItemsSource.FindAll(Function(f As DataObjectProjektPosition) f.Typ = Settings.PositionTyp.Fahrzeug)
                    Dim lstGeräte As List(Of DataObjectProjektPosition) = MitarbeiterWoche.ItemsSource.FindAll(Function(f As DataObjectProjektPosition) f.Typ = Settings.PositionTyp.Maschine)

                    Dim intAnzFahrzeuge As Integer = If(IsNothing(lstFahrzeuge), 0, lstFahrzeuge.Count)
                    Dim intAnzGeräte As Integer = If(IsNothing(lstGeräte), 0, lstGeräte.Count)

                    ' Only employee positions produce appointments; vehicle and machine positions
                    ' appear solely inside their texts.
                    If pos.Typ = Settings.PositionTyp.Mitarbeiter Then 'Mitarbeiter

                        Dim ptAppointment As Telerik.Windows.Controls.ScheduleView.Appointment = New Telerik.Windows.Controls.ScheduleView.Appointment
                        With ptAppointment

                            Dim gkProjekt As String = String.Empty
                            ' Positions with PrjNr "99999999" take their title from
                            ' StdPrjBezeichnung; all others use the project number plus its
                            ' Suchbegriff on a second line.
                            If pos.PrjNr = "99999999" Then
                                gkProjekt = pos.StdPrjBezeichnung
                            Else
                                gkProjekt = MitarbeiterWoche.PrjNr & (If(String.IsNullOrEmpty(MitarbeiterWoche.Suchbegriff), String.Empty, vbCrLf & MitarbeiterWoche.Suchbegriff))
                            End If
                            Dim sBody As String = gkProjekt & (If(String.IsNullOrEmpty(MitarbeiterWoche.Kunde), String.Empty, vbCrLf & "Kunde: " & MitarbeiterWoche.Kunde))

                            If intAnzFahrzeuge > 0 Or intAnzGeräte > 0 Then
                                sBody &= vbCrLf & vbCrLf & "Fahrzeuge, Geräte:" & vbCrLf
                            End If
                            ' Numbering runs on from vehicles into machines: two vehicles and one
                            ' machine give items 1, 2 and 3.
                            Dim intElement As Integer = 0

                            If intAnzFahrzeuge > 0 Then
                                For Each fahrzeug As DataObjectProjektPosition In lstFahrzeuge
                                    intElement += 1
                                    sBody &= intElement.ToString & ". " & fahrzeug.Name & vbCrLf
                                Next
                            End If
                            If intAnzGeräte > 0 Then
                                For Each gerät As DataObjectProjektPosition In lstGeräte
                                    intElement += 1
                                    sBody &= intElement.ToString & ". " & gerät.Name & vbCrLf
                                Next
                            End If

                            ' The subject gets a count line after the body is built, so the body
                            ' does not contain it; two vehicles and one machine give "2 Fahrzeuge,
                            ' 1 Gerät", and with none the subject just ends in a line break.
                            gkProjekt &= vbCrLf
                            If intAnzFahrzeuge > 0 Then gkProjekt &= intAnzFahrzeuge.ToString & (If(intAnzFahrzeuge = 1, " Fahrzeug", " Fahrzeuge"))
                            If intAnzGeräte > 0 Then gkProjekt &= (If(intAnzFahrzeuge > 0, ", ", String.Empty)) & intAnzGeräte.ToString & (If(intAnzGeräte = 1, " Gerät", " Geräte"))

                            Dim idMitarbeiterWoche As Integer = pos.Nummer

                            Dim vm As Boolean = False
                            Dim nm As Boolean = False

                            .Body = sBody
                            .Subject = gkProjekt

                            ' PrjStart.Value throws when the project has no start; nothing here
                            ' catches it, so the constructor's handler shows the message and the
                            ' appointments not yet built are missing.
                            Dim dateProjStart As Date = MitarbeiterWoche.PrjStart.Value

                            If pos.VM = True Then vm = True
                            If pos.NM = True Then nm = True

                            ' VM marks the morning and NM the afternoon, always on PrjStart's day:
                            ' VM alone gives 00:00 to 11:59, NM alone 12:00 to 23:59, and both
                            ' together or neither 00:00 to 23:59.
                            If vm = True OrElse nm = False Then
                                .Start = New Date(DatePart(DateInterval.Year, dateProjStart), DatePart(DateInterval.Month, dateProjStart), DatePart(DateInterval.Day, dateProjStart), 0, 0, 0)
                            Else
                                .Start = New Date(DatePart(DateInterval.Year, dateProjStart), DatePart(DateInterval.Month, dateProjStart), DatePart(DateInterval.Day, dateProjStart), 12, 0, 0)
                            End If
                            If nm = True OrElse vm = False Then
                                .End = New Date(DatePart(DateInterval.Year, dateProjStart), DatePart(DateInterval.Month, dateProjStart), DatePart(DateInterval.Day, dateProjStart), 23, 59, 0)
                            Else
                                .End = New Date(DatePart(DateInterval.Year, dateProjStart), DatePart(DateInterval.Month, dateProjStart), DatePart(DateInterval.Day, dateProjStart), 11, 59, 0)
                            End If

                            ' "R" marks a repair project, "P" any other; the same letter prefixes
                            ' Url below.
                            .Location = If(MitarbeiterWoche.Reparatur = True, "R", "P")

                            If MitarbeiterWoche.Arbeitsauftrag Then
                                ' Work-order projects get the work-order brush and a tentative
                                ' time marker; others get no marker.
                                .Category = New Category With {.CategoryBrush = fBackground}
                                .TimeMarker = Telerik.Windows.Controls.TimeMarker.Tentative

                            Else
                                .Category = New Category With {.CategoryBrush = If(pos.PrjNr = "99999999", redBrush, fForeground)}
                                .TimeMarker = Nothing
                            End If


                            ' Url is the letter plus PrjNr; the work-order pass below compares Url
                            ' with AuftragKey to avoid duplicates.
                            .Url = If(MitarbeiterWoche.Reparatur = True, "R", "P") & MitarbeiterWoche.PrjNr
                            .UniqueId = pos.GUID

                            Dim gkProjektkey As String = If(MitarbeiterWoche.Arbeitsauftrag = False, MitarbeiterWoche.PrjNr, "P" & MitarbeiterWoche.PrjNr)

                            ' ResourceName pos.Name with type Mitarbeiter is what links this
                            ' appointment to an employee resource, which was built from Name1, so
                            ' the two values must match for the appointment to land in that row.
                            .Resources.Add(New MitarbeiterResource With {.DisplayName = MitarbeiterWoche.PrjNr, .ResourceName = pos.Name, .ResourceType = "Mitarbeiter", .Arbeitsauftrag = MitarbeiterWoche.Arbeitsauftrag})
                            _Appointments.Add(ptAppointment)
                        End With

                    End If
                Next
            End If
        Next

        If pbolDisplayArbAuftraege Then
            For Each ArbAuftrag As ArbeitsauftragViewModel In _ArbAufTermine
                ' A work order is skipped when an appointment with its AuftragKey as Url already
                ' starts on the day of its Datum, morning or afternoon, so a key planned or
                ' repeated on one day is added once only.
                If IsNothing(_Appointments.FirstOrDefault(Function(f As Telerik.Windows.Controls.ScheduleView.Appointment) f.Url = ArbAuftrag.AuftragKey And f.Start.Date = ArbAuftrag.Datum.Value.Date)) Then
                    Dim ptAppointment As Telerik.Windows.Controls.ScheduleView.Appointment = New Telerik.Windows.Controls.ScheduleView.Appointment
                    With ptAppointment

                        Dim sBody As String = String.Empty
                        Dim gkProjekt As String = String.Empty

                        ' The subject carries the order key and its document's Schlagworte; the
                        ' body stays empty.
                        Dim sSubject As String = "Arbeitsauftrag: " & ArbAuftrag.AuftragKey & vbCrLf & ArbAuftrag.Dokument.Schlagworte


                        .Body = sBody
                        .Subject = sSubject
                        .Importance = Telerik.Windows.Controls.ScheduleView.Importance.None
                        .Url = ArbAuftrag.AuftragKey

                        .IsAllDayEvent = False

                        ' Datum.Value throws when the work order has no date, which also aborts
                        ' the rest of this pass.
                        .Start = New Date(DatePart(DateInterval.Year, ArbAuftrag.Datum.Value), DatePart(DateInterval.Month, ArbAuftrag.Datum.Value), DatePart(DateInterval.Day, ArbAuftrag.Datum.Value), 0, 0, 0)
                        .End = New Date(DatePart(DateInterval.Year, ArbAuftrag.Datum.Value), DatePart(DateInterval.Month, ArbAuftrag.Datum.Value), DatePart(DateInterval.Day, ArbAuftrag.Datum.Value), 23, 59, 0)

                        .Category = New Category With {.CategoryBrush = fBackground}
                        .TimeMarker = Telerik.Windows.Controls.TimeMarker.Tentative
                        .Location = "A"

                        ' The resource is named after AuftragKey, not an employee, so the
                        ' appointment is attached to that key rather than to any employee row
                        ' built by GenerateResourceTypesWochenPlanung.
                        .Resources.Add(New MitarbeiterResource With {.DisplayName = ArbAuftrag.AuftragKey, .ResourceName = ArbAuftrag.AuftragKey, .ResourceType = "Mitarbeiter",
                                                                     .PrjNr = ArbAuftrag.AuftragKey, .Reparatur = False, .Suchbegriff = ArbAuftrag.Dokument.Schlagworte, .Arbeitsauftrag = True})

                        _Appointments.Add(ptAppointment)
                    End With

                End If
            Next
        End If
    End Sub


    ''' <summary>
    ''' Defines the weekend as one no-work slot that repeats weekly; each occurrence keeps the
    ''' slot's length, measured from one second before midnight.
    ''' </summary>
    Private Sub UpdateWorkingHours()

        Try
            ' Clearing first lets the method run again without stacking a second weekend slot.
            _WorkingHours.Clear()

            Dim Date1 As New Date(2011, 1, 1, 0, 0, 0)
            Dim Deadline As New Date(2011, 1, 1, 23, 59, 59)

            ' With Saturday as a working day the slot lasts one day and one second and recurs on
            ' Saturday, so it covers Sunday until Monday 00:00; otherwise it lasts two days and
            ' one second and recurs on Friday, covering Saturday and Sunday.
            If My.Settings.SamstagArbeitstag Then

                _WorkingHours.Add(New NoWorkSlotProjektPlanung(Deadline, Date1.AddDays(2)) With {
                    .RecurrencePattern = New RecurrencePattern(Nothing, RecurrenceDays.Saturday, RecurrenceFrequency.Weekly, 1, Nothing, Nothing)
                                  })

            Else

                _WorkingHours.Add(New NoWorkSlotProjektPlanung(Deadline, Date1.AddDays(3)) With {
    .RecurrencePattern = New RecurrencePattern(Nothing, RecurrenceDays.Friday, RecurrenceFrequency.Weekly, 1, Nothing, Nothing)
                  })

            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Creates a writable slot for the given span tagged with a "Projekt" resource; the
    ''' SpecialSlots getter later adds an employee resource for every employee as well.
    ''' </summary>
    Private Function CreateSpecialSlotFeiertag(ByVal pdatStart As Date, ByVal pdatEnde As Date) As Slot
        Dim slot As Slot = New Slot()
        slot.Start = pdatStart
        slot.End = pdatEnde
        slot.IsReadOnly = False
        slot.Resources.Add(New Resource("Projekt"))
        Return slot
    End Function


End Class


End Namespace
