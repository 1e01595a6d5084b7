' Builds the data a Telerik ScheduleView binds to: one resource per employee, special slots for a
' recurring weekly block and for the holidays of one calendar year, and one all-day appointment
' per booking row. The constructor runs the steps in a fixed order. It stores the inputs, fills
' the working-hours slot, copies it into the special slots, adds the holidays, builds the shared
' resource types and finally turns the booking rows into appointments. Each step catches its own
' exceptions and shows the message in a message box instead of rethrowing, so a failing step
' leaves its collection partly filled and the later steps still run.
Imports DataObjects
Imports System.Collections.ObjectModel
Imports System.Windows
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.ScheduleView
Imports System.Windows.Media
Imports CommonPlanBZP.DataObjects

Namespace ViewModels
Public Class ViewModelUrlPlaner

    ''' <summary>
    ''' Calendar year whose holidays become special slots; the balance text built in
    ''' GenerateResourceTypes uses today's year instead.
    ''' </summary>
    Private _Kalenderjahr As Integer
    ''' <summary>
    ''' Holds only the recurring slot; its items are copied into _SpecialSlots once in the
    ''' constructor, so later changes here do not reach SpecialSlots.
    ''' </summary>
    Private _WorkingHours As ObservableCollection(Of Slot)
    Private _ListMitarbeiter As List(Of DataObjectMitarbeiter)
    Private _ListProjektdaten As List(Of DataObjectProjektdaten)
    Private Property ListMitarbeiter() As List(Of DataObjectMitarbeiter)
        Get
            Return Me._ListMitarbeiter
        End Get
        Set(ByVal value As List(Of DataObjectMitarbeiter))
            Me._ListMitarbeiter = value
        End Set
    End Property
    Private Property ListProjektdaten() As List(Of DataObjectProjektdaten)
        Get
            Return Me._ListProjektdaten
        End Get
        Set(ByVal value As List(Of DataObjectProjektdaten))
            Me._ListProjektdaten = value
        End Set
    End Property
    ''' <summary>
    ''' When False, SetAppointments hides every booking row except standard-project rows with index
    ''' 1001.
    ''' </summary>
    Private _DisplayProjekte As Boolean
    Private Property DisplayProjekte() As Boolean
        Get
            Return Me._DisplayProjekte
        End Get
        Set(ByVal value As Boolean)
            Me._DisplayProjekte = value
        End Set
    End Property


    Private _SpecialSlots As ObservableCollection(Of Slot)
    Public Property SpecialSlots() As ObservableCollection(Of Slot)
        Get
            ' Each read of this property appends one resource per employee in
            ' AppSettings.Mitarbeiter to every slot that does not have it yet.
            For Each lo_slot In Me._SpecialSlots
                For Each lo_mitarbeiter In AppSettings.Mitarbeiter
                    If Not SlotHasMitarbeiter(lo_slot, lo_mitarbeiter.Nummer) Then
                        lo_slot.Resources.Add(New Telerik.Windows.Controls.Resource(lo_mitarbeiter.Nummer, "ResourceMitarbeiter"))
                    End If
                Next
            Next
            Return _SpecialSlots
        End Get
        Set(ByVal value As ObservableCollection(Of Slot))
            Me._SpecialSlots = value
        End Set
    End Property

    ''' <summary>
    ''' A resource counts only if both its name and its type "ResourceMitarbeiter" match, so
    ''' resources of other types with the same name do not stop the getter from adding one.
    ''' </summary>
    Private Function SlotHasMitarbeiter(ByVal pSlot As Slot, ByVal pName As String) As Boolean
        For Each lo_res As IResource In pSlot.Resources
            If lo_res.ResourceName = pName AndAlso lo_res.ResourceType = "ResourceMitarbeiter" Then
                Return True
            End If
        Next
        Return False
    End Function

    Private _Appointments As ObservableCollection(Of Appointment)
    Public Property Appointments() As ObservableCollection(Of Appointment)
        Get
            Return Me._Appointments
        End Get
        Set(ByVal value As ObservableCollection(Of Appointment))
            Me._Appointments = value
        End Set
    End Property

    ''' <summary>
    ''' Shared, so every new instance overwrites the resource types seen through all instances.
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
    ''' Returns one ResourceType "ResourceMitarbeiter" with one resource per employee; on an
    ''' exception it returns the empty collection created first, because the filled one is assigned
    ''' only at the end.
    ''' </summary>
    Private Function GenerateResourceTypes() As ObservableCollection(Of ResourceType)
        Dim lResourcesTypes As ObservableCollection(Of ResourceType) = Nothing
        Try
            lResourcesTypes = New ObservableCollection(Of ResourceType)
            Dim lResourcesTypes1 As New ObservableCollection(Of ResourceType)

            Dim resourceTypeMitarbeiter = New ResourceType("ResourceMitarbeiter")
            For Each lo_dom In Me.ListMitarbeiter
                Dim bolDisplayMitarb As Boolean = True
                lo_dom.UrlaubGebuchtAktJahr = lo_dom.UrlaubGebuchtAktJahr
                ' Employees with status 4 keep their resource but get no balance text when the
                ' company setting is off.
                If AppSettings.Einstellungen.Firma.UrlaubsplanerMitarbStatusAnzeigen = False And lo_dom.Status = 4 Then
                    bolDisplayMitarb = False
                End If

                If bolDisplayMitarb = True Then
                    lo_dom.UrlaubInfoString = "Rest: (" & (DatePart(DateInterval.Year, Date.Today) - 1).ToString() & "): " & lo_dom.UrlaubRestVorjahr.ToString() & ", Urlaub (" & DatePart(DateInterval.Year, Date.Today).ToString() & "): " & lo_dom.UrlaubGesamt.ToString() & ", gebucht (" & DatePart(DateInterval.Year, Date.Today).ToString("00") & "): " & lo_dom.UrlaubGebuchtAktJahr.ToString()

                    ' Example: 3 days left from last year plus 30 this year minus 10 booked gives
                    ' a balance of 23.
                    lo_dom.UrlaubSaldo = lo_dom.UrlaubRestVorjahr + lo_dom.UrlaubGesamt - lo_dom.UrlaubGebuchtAktJahr
                    lo_dom.SaldoVisibility = Visibility.Visible
                Else
                    lo_dom.UrlaubInfoString = String.Empty
                    lo_dom.UrlaubSaldo = 0
                    lo_dom.SaldoVisibility = Visibility.Collapsed
                End If
                ' ResourceName is the employee number, which appointments and the SpecialSlots
                ' getter use to match this resource.
                resourceTypeMitarbeiter.Resources.Add(New UrlPlanerResource() With {.ResourceName = lo_dom.Nummer, .DisplayName = lo_dom.Name1, .UrlaubInfoString = lo_dom.UrlaubInfoString, .UrlaubSaldo = lo_dom.UrlaubSaldo, .SaldoVisibility = lo_dom.SaldoVisibility})
            Next
            lResourcesTypes1.Add(resourceTypeMitarbeiter)
            lResourcesTypes = lResourcesTypes1
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
        Return lResourcesTypes

    End Function

    ''' <summary>
    ''' Replaces the contents with a single slot built from 2011-01-01 23:59:59 and three days after
    ''' 2011-01-01 00:00, repeated by its pattern every week on Friday.
    ''' </summary>
    Private Sub UpdateWorkingHours()
        Try

            'Working hours
            Me._WorkingHours.Clear()
            Dim workStart As New DateTime(2011, 1, 1, 0, 0, 0)
            Dim workEnd As New DateTime(2011, 1, 1, 23, 59, 59)
            Me._WorkingHours.Add(New NoWorkSlotUrlPlaner(workEnd, workStart.AddDays(3)) With {.RecurrencePattern = New RecurrencePattern(Nothing, RecurrenceDays.Friday, RecurrenceFrequency.Weekly, 1, Nothing, Nothing)})
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Each booking row whose employee number is found in ListMitarbeiter and that passes the
    ''' DisplayProjekte filter becomes one all-day appointment on that employee's row.
    ''' </summary>
    Private Sub SetAppointments()
        Try

            For Each lo_domProject In Me.ListProjektdaten
                Dim lbolShowResource As Boolean = False
                Dim loMitarbeiter As DataObjectMitarbeiter = Me.ListMitarbeiter.Find(Function(fc) fc.Nummer = lo_domProject.Nummer)
                If Not IsNothing(loMitarbeiter) = True Then
                    lbolShowResource = True
                End If
                ' And binds tighter than Or, so with DisplayProjekte False a row is hidden unless
                ' PrjNr is "99999999" and StdPrjIndex is 1001. Example: PrjNr "99999999" with
                ' index 1002 is hidden, and with index 1001 it stays. With DisplayProjekte True
                ' nothing is hidden here.
                If lo_domProject.PrjNr <> "99999999" And Me.DisplayProjekte = False Or lo_domProject.PrjNr = "99999999" And Me.DisplayProjekte = False And Not lo_domProject.StdPrjIndex = 1001 Then
                    lbolShowResource = False
                End If


                If lbolShowResource = True Then
                    Dim lo_app As New Appointment
                    With lo_app
                        ' Datum.Value throws on a row without a date; the catch below then stops
                        ' all remaining rows, not just this one.
                        .Start = New DateTime(DatePart(DateInterval.Year, lo_domProject.Datum.Value), DatePart(DateInterval.Month, lo_domProject.Datum.Value), DatePart(DateInterval.Day, lo_domProject.Datum.Value), 0, 0, 0)
                        .End = New DateTime(DatePart(DateInterval.Year, lo_domProject.Datum.Value), DatePart(DateInterval.Month, lo_domProject.Datum.Value), DatePart(DateInterval.Day, lo_domProject.Datum.Value), 23, 59, 59)
                        .IsAllDayEvent = True
                        Dim lsolidcolor As Brush

                        ' Rows with PrjNr "99999999" take their text from the standard-project
                        ' list looked up by StdPrjIndex; index 1001 is coloured light yellow, the
                        ' others white.
                        If lo_domProject.PrjNr = "99999999" Then
                            Dim lo_domStdPrj As DataObjectProjektStandard
                            lo_domStdPrj = AppSettings.ProjektListStandard.Find(Function(f) f.StdPrjIndex = lo_domProject.StdPrjIndex)
                            If Not IsNothing(lo_domStdPrj) = True Then
                                .Subject = lo_domStdPrj.KurzBezeichnung
                                .Body = lo_domStdPrj.Bezeichnung & " am: " & .Start.ToString("dd.MM.yy")
                                If lo_domStdPrj.StdPrjIndex = 1001 Then
                                    lsolidcolor = New SolidColorBrush(Colors.LightYellow)
                                Else
                                    lsolidcolor = New SolidColorBrush(Colors.White)
                                End If
                            End If
                        Else
                            lsolidcolor = New SolidColorBrush(Colors.White)
                            .Subject = "P"
                            .Body = "Projekt: " & lo_domProject.PrjNr
                            Dim lo_domProjekt As DataObjectProjekt
                            ' A project matches only when both PrjNr and Reparatur are equal;
                            ' without a match the body keeps just the project number.
                            lo_domProjekt = AppSettings.ProjektList.Find(Function(f) f.PrjNr = lo_domProject.PrjNr And f.Reparatur = lo_domProject.Reparatur)
                            If Not IsNothing(lo_domProjekt) Then
                                .Body &= vbNewLine & lo_domProjekt.Suchbegriff
                            End If
                        End If

                        ' The row's GUID becomes the appointment id, so each appointment maps back
                        ' to its booking row.
                        .UniqueId = lo_domProject.GUID
                        .Category = New Category() With {.CategoryBrush = lsolidcolor}
                        '' Mitarbeiter Resource zuweisen
                        .Resources.Add(New Telerik.Windows.Controls.Resource() With {.DisplayName = "DISPLAYNAME", .ResourceName = lo_domProject.Nummer, .ResourceType = "ResourceMitarbeiter"})
                        _Appointments.Add(lo_app)
                    End With
                End If
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The order matters: _WorkingHours must exist before UpdateWorkingHours fills it,
    ''' _SpecialSlots is copied from it before holidays are appended, and _Appointments must exist
    ''' before SetAppointments adds to it.
    ''' </summary>
    Public Sub New(ByVal pintKalenderjahr As Integer, ByVal pListMitarbeiter As List(Of DataObjectMitarbeiter), ByVal pListProjektdaten As List(Of DataObjectProjektdaten), ByVal pbolDislayProjekte As Boolean)
        Try
            Me._Kalenderjahr = pintKalenderjahr
            Me._ListMitarbeiter = pListMitarbeiter
            Me._ListProjektdaten = pListProjektdaten
            Me.DisplayProjekte = pbolDislayProjekte
            Me._WorkingHours = New ObservableCollection(Of Slot)
            ''load working hours
            UpdateWorkingHours()
            ' Copies the current slot references, so the holiday slots added next do not appear in
            ' _WorkingHours.
            Me._SpecialSlots = New ObservableCollection(Of Slot)(Me._WorkingHours)
            SetSpecialSlotsFeiertage()
            Me._Appointments = New ObservableCollection(Of Appointment)
            ' Assigns the shared field directly, replacing the value any earlier instance set.
            _ResourcesTypes = Me.GenerateResourceTypes()
            SetAppointments()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub SetSpecialSlotsFeiertage()
        Try
            ' Both bounds compare against midnight, so for year N a holiday stored with a time of
            ' day on N-12-31 falls outside the range.
            Dim lobjListFeiertage As List(Of DataObjectFeiertag) = AppSettings.Feiertage.FindAll(Function(f) f.Datum >= New Date(Me._Kalenderjahr, 1, 1) And f.Datum <= New Date(Me._Kalenderjahr, 12, 31))
            '' Feiertage
            For Each lofeiertag In lobjListFeiertage
                ' Each holiday spans one whole day, from its date to the same time on the next
                ' day.
                _SpecialSlots.Add(Me.CreateSpecialSlotFeiertag(lofeiertag.Datum, DateAdd(DateInterval.Day, 1, lofeiertag.Datum)))
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The slot is editable and starts with a single resource built from "ResourceMitarbeiter";
    ''' per-employee resources are added later when SpecialSlots is read.
    ''' </summary>
    Private Function CreateSpecialSlotFeiertag(ByVal pdatStart As DateTime, ByVal pdatEnde As DateTime) As Slot
        Dim ls_slot As New Slot() With {.Start = pdatStart, .End = pdatEnde, .IsReadOnly = False}
        ls_slot.Resources.Add(New Resource("ResourceMitarbeiter"))
        Return ls_slot
    End Function


End Class
End Namespace
