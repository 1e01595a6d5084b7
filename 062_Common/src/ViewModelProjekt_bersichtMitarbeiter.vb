' Builds the data for a Telerik ScheduleView overview that shows construction phases per employee:
' one resource per employee, one all-day appointment for each day an employee is assigned to a
' phase, and special slots for the weekly non-working days and for holidays. The constructor runs
' its steps in a fixed order. The weekly slots come first because the special-slot list starts as
' a copy of them, then holidays are added, then resource types and appointments are built. The
' employee's Name1 is the resource name that links resources, slots and appointments. The employee
' Nummer is used to match the data rows.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Media
Imports Common.VB.Dialogs
Imports DataObjects
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.ScheduleView
Imports Telerik.Windows.Controls.ScheduleView.ResourcesPanel
Imports Telerik.Windows.Data

Public Class ViewModelProjektÜbersichtMitarbeiter

    ''' <summary>
    ''' Shared, so all instances of this class see the same resource types, and each constructor
    ''' call replaces them.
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
            ' Each read adds a "Mitarbeiter" resource for every employee that a slot still lacks,
            ' changing the slots in place. Repeated reads add nothing, and employees added later
            ' are picked up on the next read.
            For Each slot As Slot In _SpecialSlots
                For Each ma As Mitarbeiter In AppSettings.Mitarbeiter
                    If Not slot.Resources.Any(Function(r) r.ResourceName = ma.Name1 AndAlso r.ResourceType = "Mitarbeiter") Then slot.Resources.Add(New Resource(ma.Name1, "Mitarbeiter"))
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
    ''' Builds one resource type "Mitarbeiter" with one resource per employee, named by Name1 to
    ''' match the names used by SpecialSlots and by the appointments. If anything throws, the error
    ''' is shown and the function returns Nothing.
    ''' </summary>
    Private Function GenerateResourceTypesMitarbeiterÜbersicht() As ObservableCollection(Of ResourceType)

        Dim resourceTypes = New ObservableCollection(Of ResourceType)
        Dim resourceType = New ResourceType("Mitarbeiter")

        Try

            '' Mitarbeiter
            For Each ma As Mitarbeiter In AppSettings.Mitarbeiter
                resourceType.Resources.Add(New MitarbeiterÜbersichtResource() With {.ResourceName = ma.Name1, .DisplayName = ma.Name1, .Name = ma.Name1,
                    .Nummer = ma.Nummer})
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

            ' Holds the same slot objects as _WorkingHours; holidays are appended only to this
            ' list.
            _SpecialSlots = New ObservableCollection(Of Slot)(_WorkingHours)

            SetSpecialSlotsFeiertage()

            _Appointments = New ObservableCollection(Of Appointment)

            ' Overwrites the shared resource types for every instance of this class.
            _ResourcesTypes = GenerateResourceTypesMitarbeiterÜbersicht()

            SetAppointmentsMitarbeiterÜbersicht(pBauphasen)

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
        Dim slotFeiertag As Slot = New Slot() With {
                .Start = pdatStart,
                .End = pdatEnde,
                .IsReadOnly = False
            }
        slotFeiertag.Resources.Add(New Resource("Gerät"))

        Return slotFeiertag

    End Function

    ''' <summary>
    ''' Loads the project data once, then selects for each phase the rows of Typ 0 whose BZPGUID
    ''' equals the phase URL. Each row whose Nummer matches an employee becomes a one-day all-day
    ''' appointment for that employee. Rows with no matching employee are skipped. Unlike the
    ''' machine overview, there is no index range check. An exception ends the whole loop, and
    ''' appointments already added remain.
    ''' </summary>
    Private Sub SetAppointmentsMitarbeiterÜbersicht(ByVal pBauphasen As List(Of CommonPlanBZP.DataObjects.Bauphase))

        Dim brushGeräte As Brush = AppSettings.ColorGeräte

        Dim intTyp As Integer = 0   'Mitarbeiter
        Dim dstDaten As DataSet
        Dim strFehler As String

        Try

            strFehler = ""
            dstDaten = CommonPlanBZP.Classes.PlanBZPData.GetDataProjektDatenZeitraum(strFehler, "", False, Date.MinValue, Date.MinValue, False, True)

            For Each bauphase As CommonPlanBZP.DataObjects.Bauphase In pBauphasen

                Dim drowMitarbeiterBauphasen As DataRow()
                ' For a phase URL "abc" the filter reads BZPGUID = 'abc' AND Typ = 0.
                drowMitarbeiterBauphasen = dstDaten.Tables(0).Select("BZPGUID = '" & bauphase.URL & "' AND Typ = " & intTyp.ToString)

                For Each drowMitarbeiterBauphase As DataRow In drowMitarbeiterBauphasen

                    Dim strMANr As String

                    ' Implicit conversion to String; a DBNull cell throws and ends the method
                    ' through the Catch.
                    strMANr = drowMitarbeiterBauphase("Nummer")

                    For Each ma As Mitarbeiter In AppSettings.Mitarbeiter

                        ' String comparison, so "7" and "07" do not match.
                        If ma.Nummer = strMANr Then

                            Dim bauleiter As String
                            Dim strBauleiter As String = bauphase.PrjNr
                            Dim onReparatur As Boolean = bauphase.Reparatur

                            bauleiter = AppSettings.GetBauleiterFromProjektAuswahl(strBauleiter, onReparatur, Nothing)

                            Dim infoOfBauphase As String = AppSettings.GetSuchbegriffFromProjektAuswahl(bauphase.PrjNr, bauphase.Reparatur)
                            ' The body lists project number, search term and phase on separate
                            ' lines, plus a Bauleiter line only when a name is found.
                            Dim neueTerminart = New Appointment() With {
                                .Body = "Projekt: " & bauphase.PrjNr & vbNewLine & infoOfBauphase & vbNewLine & "Bauphase: " & bauphase.Bezeichnung}

                            If Not String.IsNullOrEmpty(bauleiter) Then
                                neueTerminart.Body += vbNewLine & "Bauleiter: " & bauleiter
                            End If

                            neueTerminart.Subject = String.Empty
                            neueTerminart.Importance = Telerik.Windows.Controls.ScheduleView.Importance.None
                            neueTerminart.Url = bauphase.URL
                            neueTerminart.IsAllDayEvent = True
                            ' Start is the row's Datum and End is one day later, making a single
                            ' all-day block.
                            neueTerminart.Start = drowMitarbeiterBauphase("Datum")
                            neueTerminart.End = DateAdd(DateInterval.Day, 1, neueTerminart.Start)
                            neueTerminart.Category = New Category() With {.CategoryBrush = brushGeräte}
                            ' Name1 and type "Mitarbeiter" must match a resource from
                            ' GenerateResourceTypesMitarbeiterÜbersicht for the appointment to be
                            ' assigned to that employee.
                            neueTerminart.Resources.Add(New Resource(ma.Name1, "Mitarbeiter"))

                            _Appointments.Add(neueTerminart)

                            ' Only the first employee with this Nummer gets the appointment.
                            Exit For

                        End If

                    Next

                Next

            Next

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds _WorkingHours as one weekly slot from 23:59:59 of the anchor day to midnight two
    ''' days later when SamstagArbeit is set, otherwise three days later. It recurs on Saturday or
    ''' Friday, so each occurrence covers Sunday, or Saturday and Sunday.
    ''' </summary>
    Private Sub UpdateWorkingHours()

        Try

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
