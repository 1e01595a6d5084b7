' Builds the data for a Telerik ScheduleView overview that shows construction phases per machine:
' one resource per machine, one all-day appointment for each day a machine is booked to a phase,
' and special slots for the weekly non-working days and for holidays. The constructor runs its
' steps in a fixed order. The weekly slots come first because the special-slot list starts as a
' copy of them, then holidays are added, then resource types and appointments are built. The
' machine's Bezeichnung is the resource name that links resources, slots and appointments. Each
' step catches and shows its own errors, so a failing step leaves its collection partly filled and
' the later steps still run.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Media
Imports Common.VB.Dialogs
Imports DataObjects
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.ScheduleView
Imports Telerik.Windows.Controls.ScheduleView.ResourcesPanel
Imports Telerik.Windows.Data

Public Class ViewModelProjektÜbersichtGeräte

    ''' <summary>
    ''' Shared, so every instance of this class reads the same resource types, and each new instance
    ''' replaces them in its constructor.
    ''' </summary>
    Private Shared _ResourcesTypes As ObservableCollection(Of ResourceType)
    Private _WorkingHours As ObservableCollection(Of Slot)
    Private _Appointments As ObservableCollection(Of Appointment)
    Private _SpecialSlots As ObservableCollection(Of Slot)

    Public Property Appointments As ObservableCollection(Of Appointment)
        Get
            Return _Appointments
        End Get
        Set(value As ObservableCollection(Of Appointment))
            _Appointments = value
        End Set
    End Property

    Public Property SpecialSlots As ObservableCollection(Of Slot)
        Get
            ' Each read makes sure every slot carries a "Gerät" resource for every machine and
            ' adds only the missing ones. Repeated reads change nothing, and a machine added to
            ' AppSettings.Maschinen later is picked up on the next read. The slots are changed in
            ' place, including the ones shared with _WorkingHours.
            For Each slot As Slot In _SpecialSlots
                For Each maschine As FahrzeugMaschine In AppSettings.Maschinen
                    ' The check on both name and type prevents duplicates; for example, with
                    ' machines A and B and a slot that already holds A, only B is added.
                    If Not slot.Resources.Any(Function(r) r.ResourceName = maschine.Bezeichnung AndAlso r.ResourceType = "Gerät") Then slot.Resources.Add(New Resource(maschine.Bezeichnung, "Gerät"))
                Next
            Next
            Return _SpecialSlots
        End Get
        Set(value As ObservableCollection(Of Slot))
            _SpecialSlots = value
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
    ''' Builds one resource type "Gerät" with one resource per machine, named by its Bezeichnung.
    ''' SpecialSlots and SetAppointmentsGeräteÜbersicht use the same string, so slots and
    ''' appointments are assigned to that machine. If anything throws, the error is shown and the
    ''' function returns Nothing.
    ''' </summary>
    Private Function GenerateResourceTypesGeräteÜbersicht() As ObservableCollection(Of ResourceType)

        Dim resourceTypes = New ObservableCollection(Of ResourceType)
        Dim resourceType = New ResourceType("Gerät")

        Try

            ' Geräte
            For Each maschine As FahrzeugMaschine In AppSettings.Maschinen
                resourceType.Resources.Add(New GeräteÜbersichtResource() With {.ResourceName = maschine.Bezeichnung, .DisplayName = maschine.Bezeichnung, .GerätBez = maschine.Bezeichnung,
                                                                .FMIndex = maschine.FM_Index})
            Next

            resourceTypes.Add(resourceType)

            Return resourceTypes

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

        Return Nothing

    End Function

    Public Sub New(ByVal pBauphasen As List(Of CommonPlanBZP.DataObjects.Bauphase))

        Try

            _WorkingHours = New ObservableCollection(Of Slot)()
            UpdateWorkingHours()

            ' The copy holds the same slot objects as _WorkingHours, so the weekly slots appear
            ' here, while the holidays added next go only into this list.
            _SpecialSlots = New ObservableCollection(Of Slot)(_WorkingHours)

            SetSpecialSlotsFeiertage()

            _Appointments = New ObservableCollection(Of Appointment)

            ' Overwrites the shared resource types for all instances of this class.
            _ResourcesTypes = GenerateResourceTypesGeräteÜbersicht()

            SetAppointmentsGeräteÜbersicht(pBauphasen)

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    Private Sub SetSpecialSlotsFeiertage()
        Try

            For Each tag As CommonPlanBZP.DataObjects.DataObjectFeiertag In AppSettings.Feiertage
                ' Each holiday becomes a slot from its Datum to exactly one day later.
                _SpecialSlots.Add(CreateSpecialSlotFeiertag(tag.Datum, DateAdd(DateInterval.Day, 1, tag.Datum)))
            Next

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    Private Function CreateSpecialSlotFeiertag(ByVal pdatStart As Date, ByVal pdatEnde As Date) As Slot
        ' IsReadOnly False means the slot only marks the day and does not block editing in the
        ' scheduler.
        Dim slotFeiertag As Slot = New Slot() With {
                .Start = pdatStart,
                .End = pdatEnde,
                .IsReadOnly = False
            }
        slotFeiertag.Resources.Add(New Resource("Gerät"))

        Return slotFeiertag

    End Function

    ''' <summary>
    ''' Loads the project data once. For each phase it selects the rows of Typ 2 whose BZPGUID
    ''' equals the phase URL. Each row whose FM_Index lies in the machine index range and matches a
    ''' machine becomes a one-day all-day appointment for that machine. Rows outside the range or
    ''' matching no machine are skipped silently. An exception ends the whole loop, and appointments
    ''' already added remain.
    ''' </summary>
    Private Sub SetAppointmentsGeräteÜbersicht(ByVal pBauphasen As List(Of CommonPlanBZP.DataObjects.Bauphase))

        Dim brushGeräte As Brush = AppSettings.ColorGeräte

        Dim intTyp As Integer = 2   'Geräte
        Dim dstDaten As DataSet
        Dim strFehler As String

        Try

            strFehler = ""
            dstDaten = CommonPlanBZP.Classes.PlanBZPData.GetDataProjektDatenZeitraum(strFehler, "", False, Date.MinValue, Date.MinValue, False, True)

            For Each bauphase As CommonPlanBZP.DataObjects.Bauphase In pBauphasen

                Dim drowGeräteBauphase As DataRow()
                ' For a phase URL "abc" the filter reads BZPGUID = 'abc' AND Typ = 2.
                drowGeräteBauphase = dstDaten.Tables(0).Select("BZPGUID = '" & bauphase.URL & "' AND Typ = " & intTyp.ToString)

                For Each drowGerätBauphase As DataRow In drowGeräteBauphase

                    Dim intFMIndex As Integer

                    ' Implicit conversion of the cell value; a DBNull here throws and ends the
                    ' method through the Catch.
                    intFMIndex = drowGerätBauphase("FM_Index")

                    ' The bounds come from PlanBZPData for the machine resource type; an index
                    ' outside them is ignored even if a machine carries it.
                    If intFMIndex >= CommonPlanBZP.Classes.PlanBZPData.GetMinFMIndex(CommonPlanMILALIA.Classes.ResourceTyp.Maschine) AndAlso intFMIndex <= CommonPlanBZP.Classes.PlanBZPData.GetMaxFMIndex(CommonPlanMILALIA.Classes.ResourceTyp.Maschine) Then

                        For Each maschine As FahrzeugMaschine In AppSettings.Maschinen

                            If maschine.FM_Index = intFMIndex Then

                                Dim bauleiter As String
                                Dim strBauleiter As String = bauphase.PrjNr
                                Dim onReparatur As Boolean = bauphase.Reparatur

                                ' The project number is passed in strBauleiter to look up the site
                                ' manager name.
                                bauleiter = AppSettings.GetBauleiterFromProjektAuswahl(strBauleiter, onReparatur, Nothing)

                                Dim infoOfBauphase As String = AppSettings.GetSuchbegriffFromProjektAuswahl(bauphase.PrjNr, bauphase.Reparatur)
                                ' With PrjNr P1, search term S and phase B, the body has the lines
                                ' "Projekt: P1", "S" and "Bauphase: B". A fourth line, "Bauleiter:
                                ' ...", is added only when a name is found.
                                Dim neueTerminart = New Appointment() With {
                                .Body = "Projekt: " & bauphase.PrjNr & vbNewLine & infoOfBauphase & vbNewLine & "Bauphase: " & bauphase.Bezeichnung}

                                If Not String.IsNullOrEmpty(bauleiter) Then
                                    neueTerminart.Body += vbNewLine & "Bauleiter: " & bauleiter
                                End If

                                neueTerminart.Subject = String.Empty
                                neueTerminart.Importance = Telerik.Windows.Controls.ScheduleView.Importance.None
                                neueTerminart.Url = bauphase.URL
                                neueTerminart.IsAllDayEvent = True
                                ' Start is the row's Datum and End is one day later, so each row
                                ' shows as a single all-day block.
                                neueTerminart.Start = drowGerätBauphase("Datum")
                                neueTerminart.End = DateAdd(DateInterval.Day, 1, neueTerminart.Start)
                                neueTerminart.Category = New Category() With {.CategoryBrush = brushGeräte}
                                ' Name and type must match a resource from
                                ' GenerateResourceTypesGeräteÜbersicht for the appointment to be
                                ' assigned to that machine.
                                neueTerminart.Resources.Add(New Telerik.Windows.Controls.Resource(maschine.Bezeichnung, "Gerät"))

                                _Appointments.Add(neueTerminart)

                                ' Stops at the first machine with this FM_Index, so a row yields
                                ' at most one appointment even if several machines share the
                                ' index.
                                Exit For

                            End If

                        Next

                    End If

                Next

            Next

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds _WorkingHours as one weekly recurring non-work slot. It starts at 23:59:59 of the
    ''' anchor day ("sunday") and ends at midnight two days later when SamstagArbeit is set,
    ''' otherwise three days later, so it lasts 24 hours 1 second or 48 hours 1 second. It recurs
    ''' weekly on Saturday or Friday respectively, so each occurrence covers Sunday, or Saturday and
    ''' Sunday.
    ''' </summary>
    Private Sub UpdateWorkingHours()

        Try

            ' Clearing first makes repeated calls replace the slot instead of adding another.
            _WorkingHours.Clear()

            Dim monday = New Date(2011, 1, 1, 0, 0, 0)
            Dim sunday = New Date(2011, 1, 1, 23, 59, 59)

            If AppSettings.EinstellungenFirma.SamstagArbeit = True Then
                _WorkingHours.Add(New NoWorkSlotProjektÜbersicht(sunday, monday.AddDays(2)) With {
                    .RecurrencePattern = New RecurrencePattern(Nothing, RecurrenceDays.Saturday, RecurrenceFrequency.Weekly, 1, Nothing, Nothing)
                })
            Else
                _WorkingHours.Add(New NoWorkSlotProjektÜbersicht(sunday, monday.AddDays(3)) With {
                    .RecurrencePattern = New RecurrencePattern(Nothing, RecurrenceDays.Friday, RecurrenceFrequency.Weekly, 1, Nothing, Nothing)
                })
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub
End Class
