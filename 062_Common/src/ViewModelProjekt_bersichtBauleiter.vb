' Builds the data for a Telerik ScheduleView overview of projects grouped by Bauleiter. It creates
' one "Projekt" resource type, whose resources are the non-Reparatur projects sorted by Bauleiter
' name and then by first Bauphase. It creates one all-day appointment per non-Reparatur Bauphase,
' coloured with the Bauleiter's Mitarbeiter colour, and special slots for weekly non-working days
' and Feiertage. The constructor fixes the order: working-hour slots, then a copy of them as
' special slots, then Feiertage, then resource types, then appointments. Resource types live in
' shared fields, so each new instance replaces what every other instance sees, and each step
' reports errors through CdMsgBox and carries on.
Imports System.Collections.ObjectModel
Imports System.Windows.Media
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.ScheduleView
Imports CommonPlanBZP.DataObjects
Imports Common.VB.Dialogs


Public Class ViewModelProjektÜbersichtBauleiter

    ''' <summary>
    ''' Recurring no-work slots filled by UpdateWorkingHours; they only seed _SpecialSlots in the
    ''' constructor.
    ''' </summary>
    Private _WorkingHours As ObservableCollection(Of Telerik.Windows.Controls.ScheduleView.Slot)

    ''' <summary>
    ''' Resource names under the "Projekt" type for the repair and device groups; the SpecialSlots
    ''' getter adds both to every slot.
    ''' </summary>
    Public Const _ResNameReparatur As String = "Reparatur"
    Public Const _ResNameGeräte As String = "Geräte"


    Private _Appointments As ObservableCollection(Of Appointment)
    Public Property Appointments() As ObservableCollection(Of Appointment)
        Get
            Return _Appointments
        End Get
        Set(ByVal value As ObservableCollection(Of Appointment))
            _Appointments = value
        End Set

    End Property

    ''' <summary>
    ''' Holds the working-hour slots plus one slot per Feiertag; a Feiertag slot starts with a
    ''' single Resource built from the string "Projekt", and the getter adds the named project
    ''' resources on read.
    ''' </summary>
    Private _SpecialSlots As ObservableCollection(Of Slot)
    Public Property SpecialSlots() As ObservableCollection(Of Slot)
        Get
            ' Every read of this property adds the Reparatur, Geräte and all project resources to
            ' each slot that does not have them yet, so each slot applies to every project group.
            For Each spSlot As Slot In _SpecialSlots
                If Not spSlot.Resources.Any(Function(r) r.ResourceName = _ResNameReparatur AndAlso r.ResourceType = "Projekt") Then spSlot.Resources.Add(New Resource(_ResNameReparatur, "Projekt"))
                If Not spSlot.Resources.Any(Function(r) r.ResourceName = _ResNameGeräte AndAlso r.ResourceType = "Projekt") Then spSlot.Resources.Add(New Resource(_ResNameGeräte, "Projekt"))
                ' Because this loop runs on every read, a project added to
                ' AppSettings.ProjektAuswahl later still gets its resource on the next read; the
                ' cost is slots times projects times the resources already on each slot.
                For Each prj As DataObjects.ProjektAuswahl In AppSettings.ProjektAuswahl
                    If Not spSlot.Resources.Any(Function(r) r.ResourceName = prj.PrjNr AndAlso r.ResourceType = "Projekt") Then spSlot.Resources.Add(New Resource(prj.PrjNr, "Projekt"))
                Next
            Next
            Return _SpecialSlots
        End Get
        Set(ByVal value As ObservableCollection(Of Slot))
            _SpecialSlots = value
        End Set
    End Property

    ''' <summary>
    ''' Shared, so constructing a second instance overwrites the resource types that an earlier
    ''' instance's view is bound to.
    ''' </summary>
    Private Shared _ResourcesTypes As ObservableCollection(Of ResourceType)
    Public Shared Property ResourcesTypes() As ObservableCollection(Of ResourceType)
        Get
            Return _ResourcesTypes
        End Get
        Set(ByVal value As ObservableCollection(Of ResourceType))
            _ResourcesTypes = value
        End Set
    End Property

    ''' <summary>
    ''' Filled only as a side effect of GenerateResourceTypesBauleiterÜbersicht, with separate
    ''' resource objects carrying the same values, so changing a displayed resource's Aktiviert does
    ''' not change its backup entry.
    ''' </summary>
    Private Shared _ResourcesTypesBackUp As ObservableCollection(Of ResourceType)
    Public Shared Property ResourcesTypesBackUp() As ObservableCollection(Of ResourceType)
        Get
            Return _ResourcesTypesBackUp
        End Get
        Set(ByVal value As ObservableCollection(Of ResourceType))
            _ResourcesTypesBackUp = value
        End Set
    End Property

    ''' <summary>
    ''' Filters out Reparatur projects, gives projects with no Bauleiter the name " Projekte ohne
    ''' Bauleiter", sorts the rest and builds one resource per project in both the returned type and
    ''' the backup type; the constructor stores the result in _ResourcesTypes.
    ''' </summary>
    Private Function GenerateResourceTypesBauleiterÜbersicht(Optional ByVal pstrDefaultProjekt As String = "") As ObservableCollection(Of Telerik.Windows.Controls.ResourceType)
        Dim tempResourceTypes As New ObservableCollection(Of Telerik.Windows.Controls.ResourceType)

        Dim tempResTypeProjektNummer As New ResourceType("Projekt")

        Dim tempResTypeProjektNummerBackUp As New ResourceType("Projekt")

        Try
            Dim colProjObj As New List(Of DataObjects.ProjektAuswahl)
            For Each prjAuswahl As DataObjects.ProjektAuswahl In AppSettings.ProjektAuswahl
                If Not prjAuswahl.Reparatur Then
                    colProjObj.Add(prjAuswahl)
                End If
            Next

            For Each projekt In colProjObj
                ' This sets BauleiterName on the AppSettings items themselves before sorting, and
                ' it is needed because the sort comparer calls CompareTo on BauleiterName.
                If String.IsNullOrEmpty(projekt.BauleiterName) Then projekt.BauleiterName = " Projekte ohne Bauleiter"
            Next

            colProjObj.Sort(AddressOf SortProjektAuswahlByBauleiterPrjBeginn)

            ' Placeholder so the first project always differs and opens a group. Example: sorted
            ' Bauleiters A, A, B give BauleiterName "A", "" and "B", so only the first project of
            ' each Bauleiter group carries the name.
            Dim lastBauleiter As String = "xxxxx"
            For Each prjAuswahl In colProjObj

                If Not prjAuswahl.Reparatur Then
                    Dim addItem As Boolean = False
                    If prjAuswahl.BauleiterName <> lastBauleiter Then
                        lastBauleiter = prjAuswahl.BauleiterName
                        addItem = True
                    End If
                    If addItem Then
                        tempResTypeProjektNummer.Resources.Add(New ProjektÜbersichtResource() With {
                                                        .Aktiviert = prjAuswahl.Aktiviert,
                                                        .ResourceName = prjAuswahl.PrjNr,
                                                        .DisplayName = prjAuswahl.PrjNr,
                                                        .Kunde = prjAuswahl.Kunde,
                                                        .PrjBez = prjAuswahl.Suchbegriff,
                                                        .PrjNr = prjAuswahl.PrjNr,
                                                        .BauleiterName = lastBauleiter})
                        tempResTypeProjektNummerBackUp.Resources.Add(New ProjektÜbersichtResource() With {
                                                        .Aktiviert = prjAuswahl.Aktiviert,
                                                        .ResourceName = prjAuswahl.PrjNr,
                                                        .DisplayName = prjAuswahl.PrjNr,
                                                        .Kunde = prjAuswahl.Kunde,
                                                        .PrjBez = prjAuswahl.Suchbegriff,
                                                        .PrjNr = prjAuswahl.PrjNr,
                                                        .BauleiterName = lastBauleiter})
                    Else
                        tempResTypeProjektNummer.Resources.Add(New ProjektÜbersichtResource() With {
                                                        .Aktiviert = prjAuswahl.Aktiviert,
                                                        .ResourceName = prjAuswahl.PrjNr,
                                                        .DisplayName = prjAuswahl.PrjNr,
                                                        .Kunde = prjAuswahl.Kunde,
                                                        .PrjBez = prjAuswahl.Suchbegriff,
                                                        .PrjNr = prjAuswahl.PrjNr,
                                                        .BauleiterName = ""})
                        tempResTypeProjektNummerBackUp.Resources.Add(New ProjektÜbersichtResource() With {
                                        .Aktiviert = prjAuswahl.Aktiviert,
                                        .ResourceName = prjAuswahl.PrjNr,
                                        .DisplayName = prjAuswahl.PrjNr,
                                        .Kunde = prjAuswahl.Kunde,
                                        .PrjBez = prjAuswahl.Suchbegriff,
                                        .PrjNr = prjAuswahl.PrjNr,
                                        .BauleiterName = ""})
                    End If
                End If
            Next

            ' Replaced on every call, so the backup always matches the type just returned.
            _ResourcesTypesBackUp = New ObservableCollection(Of ResourceType)
            _ResourcesTypesBackUp.Add(tempResTypeProjektNummerBackUp)

            tempResourceTypes.Add(tempResTypeProjektNummer)

            Return tempResourceTypes

        Catch ex As Exception
            ' After the message the function returns Nothing, so the constructor leaves
            ' ResourcesTypes as Nothing.
            CdMsgBox.ShowErr(ex)
        End Try
    End Function
    ''' <summary>
    ''' Comparison for List.Sort: Bauleiter names first, and the earlier BauphaseFirst wins within
    ''' the same Bauleiter; if either compare throws, Sort wraps the exception and the caller's
    ''' Catch shows it.
    ''' </summary>
    Private Function SortProjektAuswahlByBauleiterPrjBeginn(item1 As DataObjects.ProjektAuswahl, item2 As DataObjects.ProjektAuswahl) As Integer
        Dim compareResultBauleiterName As Integer = item1.BauleiterName.CompareTo(item2.BauleiterName)  'Reihenfolge ist: Bauleiter -> PrjBeginn 
        If compareResultBauleiterName = 0 Then
            Dim compareResultPrjBeginn As Integer = item1.BauphaseFirst.CompareTo(item2.BauphaseFirst)
            If compareResultPrjBeginn = 0 Then

            End If
            Return compareResultPrjBeginn
        End If

        Return compareResultBauleiterName
    End Function

    ''' <summary>
    ''' pstrBauleiterPersNr is passed on as the default-project argument of both generator methods.
    ''' </summary>
    Sub New(ByVal pBauphasen As List(Of Bauphase), Optional ByVal pstrBauleiterPersNr As String = "")
        Try
            _WorkingHours = New ObservableCollection(Of Slot)

            ' Working hours must exist before the next line copies them into the special slots.
            UpdateWorkingHours()

            ' The copy constructor gives a new collection holding the same slot objects, so adding
            ' Feiertage below does not grow _WorkingHours.
            _SpecialSlots = New ObservableCollection(Of Slot)(_WorkingHours)

            SetSpecialSlotsFeiertage()

            _Appointments = New ObservableCollection(Of Appointment)
            _ResourcesTypes = GenerateResourceTypesBauleiterÜbersicht(pstrBauleiterPersNr)

            SetAppointmentsBauleiterÜbersicht(pBauphasen, pstrBauleiterPersNr)
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub
    Private Sub SetSpecialSlotsFeiertage()
        Try
            For Each feiertag As DataObjectFeiertag In AppSettings.Feiertage
                ' Each Feiertag slot runs from its Datum to the same time one day later, e.g.
                ' 00:00 on the day to 00:00 the next day when Datum has no time part.
                _SpecialSlots.Add(CreateSpecialSlotFeiertag(feiertag.Datum, DateAdd(DateInterval.Day, 1, feiertag.Datum)))
            Next
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub
    Private Function CreateSpecialSlotFeiertag(ByVal pdatStart As DateTime, ByVal pdatEnde As DateTime) As Slot
        Dim specialSlotFeiertag As New Slot With {.Start = pdatStart,
                                                  .End = pdatEnde,
                                                  .IsReadOnly = False}
        specialSlotFeiertag.Resources.Add(New Resource("Projekt"))
        Return specialSlotFeiertag
    End Function

    ''' <summary>
    ''' For each non-Reparatur Bauphase, looks up the colour of its project's Bauleiter and adds one
    ''' all-day appointment assigned to the project's resource. An exception, such as an unparsable
    ''' Farbe, stops the loop, and the appointments already added remain.
    ''' </summary>
    Private Sub SetAppointmentsBauleiterÜbersicht(ByVal pBauphasen As List(Of Bauphase), Optional ByVal pstrDefaultProjekt As String = "")

        Dim lstResourceTypes As New List(Of String)
        Dim lstCategories As New List(Of Brush)

        Dim newBrush As Brush
        Dim converter As BrushConverter = New BrushConverter()

        Try
            For Each bauphase As Bauphase In pBauphasen
                If Not bauphase.Reparatur Then
                    ' Transparent stays the colour when no matching project exists, the project
                    ' has no BauleiterPersNr, or no Mitarbeiter has that number.
                    newBrush = CType(converter.ConvertFromString("Transparent"), Brush)
                    For Each prjAuswahl In AppSettings.ProjektAuswahl
                        If prjAuswahl.PrjNr = bauphase.PrjNr AndAlso Not prjAuswahl.Reparatur Then
                            If Not String.IsNullOrEmpty(prjAuswahl.BauleiterPersNr) Then
                                For Each mitarbeiter As DataObjects.Mitarbeiter In AppSettings.Mitarbeiter
                                    If mitarbeiter.Nummer = prjAuswahl.BauleiterPersNr Then
                                        newBrush = CType(converter.ConvertFromString(mitarbeiter.Farbe), Brush)
                                        Exit For
                                    End If
                                Next
                            End If
                            Exit For
                        End If
                    Next
                    Dim appointment As New Appointment
                    With appointment
                        .Subject = String.Empty
                        ' The body is built line by line, e.g. "Bauphase: X", then "3 Mitarbeiter
                        ' zugeordnet.", "Vorgänger: keiner" and an optional Bemerkung line; a
                        ' ToolTip replaces the staffing line and is set off by an extra blank
                        ' line.
                        .Body = "Bauphase: " & bauphase.Bezeichnung & vbCrLf
                        If Not String.IsNullOrEmpty(bauphase.ToolTip) Then
                            .Body &= vbCrLf & bauphase.ToolTip
                        Else
                            If bauphase.Fremdleistung Then
                                .Body &= "Fremdleistung!"
                            Else
                                If bauphase.MitarbeiterAnzahl > 0 Then
                                    .Body &= bauphase.MitarbeiterAnzahl.ToString & " Mitarbeiter zugeordnet."
                                Else
                                    .Body &= "keine Mitarbeiter zugeordnet!"
                                End If
                            End If
                        End If
                        ' A VorgängerBauphase of 0 means the Bauphase has no predecessor.
                        If bauphase.VorgängerBauphase = 0 Then
                            .Body &= vbCrLf & "Vorgänger: keiner"
                        Else
                            .Body &= vbCrLf & "Vorgänger: " & bauphase.VorgängerBauphaseBezeichnung
                        End If
                        If Not String.IsNullOrEmpty(bauphase.Bemerkung) Then
                            .Body &= vbCrLf & "Bemerkung: " & bauphase.Bemerkung
                        End If
                        .Importance = Importance.None
                        ' Start is cut to midnight of Beginn and End is pushed to 23:59:59 of the
                        ' computed last day, so the bar covers whole days; the end date comes from
                        ' DateTimeFunctions using Dauer and SamstagArbeit.
                        .Start = New DateTime(DatePart(DateInterval.Year, bauphase.Beginn), DatePart(DateInterval.Month, bauphase.Beginn), DatePart(DateInterval.Day, bauphase.Beginn), 0, 0, 0)
                        Dim endCheckWE As Date = DateTimeFunctions.DateBauphaseEndCheckWeekEnd(bauphase.Beginn, bauphase.Dauer, bauphase.SamstagArbeit)
                        .End = New DateTime(DatePart(DateInterval.Year, endCheckWE), DatePart(DateInterval.Month, endCheckWE), DatePart(DateInterval.Day, endCheckWE), 23, 59, 59)
                        .Category = New Category() With {
                            .CategoryBrush = newBrush}
                        .IsAllDayEvent = True

                        .Url = bauphase.URL
                        If bauphase.Reparatur Then
                            .Resources.Add(New Resource(_ResNameReparatur, "Projekt"))
                        Else
                            .Resources.Add(New Resource(bauphase.PrjNr, "Projekt"))
                        End If
                    End With

                    ' Appointments are added in the order of pBauphasen.
                    _Appointments.Add(appointment)
                End If
            Next

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the single recurring no-work slot; Clear first makes repeated calls replace it
    ''' rather than add more. 1 Jan 2011 is a Saturday, used only as a date anchor.
    ''' </summary>
    Private Sub UpdateWorkingHours()
        Try
            _WorkingHours.Clear()
            Dim startDate As New Date(2011, 1, 1, 0, 0, 0)
            Dim endDate As New Date(2011, 1, 1, 23, 59, 59)

            ' With Saturday work, the slot lasts from 23:59:59 to two days after midnight (1 day
            ' and 1 second) and recurs weekly on Saturday, blocking Sunday; otherwise it lasts 2
            ' days and 1 second and recurs on Friday, blocking Saturday and Sunday.
            If AppSettings.EinstellungenFirma.SamstagArbeit Then
                _WorkingHours.Add(New NoWorkSlotProjektÜbersicht(endDate, startDate.AddDays(2)) With {
                              .RecurrencePattern = New RecurrencePattern(Nothing, RecurrenceDays.Saturday, RecurrenceFrequency.Weekly, 1, Nothing, Nothing)})
            Else
                _WorkingHours.Add(New NoWorkSlotProjektÜbersicht(endDate, startDate.AddDays(3)) With {
                              .RecurrencePattern = New RecurrencePattern(Nothing, RecurrenceDays.Friday, RecurrenceFrequency.Weekly, 1, Nothing, Nothing)})
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

End Class
