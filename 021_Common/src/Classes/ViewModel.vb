' Builds the data a schedule view binds to. This is one resource type holding one resource per
' device, appointments made from device-management entries, and special slots. The constructor
' fills these in a fixed order. Working hours come first, then special slots copied from them plus
' fixed holiday ranges, then the resource types, then the appointments. Devices are linked across
' these parts by their number as a string under the type name "ResourceGeräte". Each step catches
' its own errors and shows them, so construction continues with whatever was built so far.
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.ScheduleView
Imports System.Windows.Media
Imports System.Windows
Imports System.Collections.ObjectModel
Imports Common.VB
Imports DataObjects

Namespace Classes
Public Class ViewModel

    Private _WorkingHours As ObservableCollection(Of Slot)
    Private _SpecialSlots As ObservableCollection(Of Slot)
    ''' <summary>
    ''' Each read of this getter attaches one "ResourceGeräte" resource per device to every slot
    ''' that does not carry it yet.
    ''' </summary>
    Public Property SpecialSlots() As ObservableCollection(Of Slot)
        Get
            For Each objSlot In _SpecialSlots
                For Each Gerät In ProjektData.Geräte
                    ' Because of this check, repeated reads do not add duplicates. Each read still
                    ' costs slots times devices times existing resources.
                    If Not HasGeräteResource(objSlot, Gerät.Nummer.ToString) Then
                        objSlot.Resources.Add(New Resource(Gerät.Nummer.ToString, "ResourceGeräte"))
                    End If
                Next
            Next
            Return _SpecialSlots
        End Get
        Set(ByVal value As ObservableCollection(Of Slot))
            _SpecialSlots = value
        End Set
    End Property

    ''' <summary>
    ''' A match needs both the name and the type "ResourceGeräte", so a resource of another type
    ''' with the same name does not count.
    ''' </summary>
    Private Shared Function HasGeräteResource(ByVal pSlot As Slot, ByVal pstrName As String) As Boolean
        For Each objResource In pSlot.Resources
            If objResource.ResourceName = pstrName AndAlso objResource.ResourceType = "ResourceGeräte" Then Return True
        Next
        Return False
    End Function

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
    ''' This field is Shared, so every constructor call replaces the resource types for all
    ''' instances.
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
    ''' ResourceName is the device number as a string, and it must equal the names used on slots and
    ''' appointments. DisplayName shows the number and the designation on two lines. On an exception
    ''' the method returns an empty collection instead of Nothing.
    ''' </summary>
    Private Function GenerateResourceTypes() As ObservableCollection(Of ResourceType)
        Try
            Dim ResourceTypes As New ObservableCollection(Of ResourceType)

            Dim ResourceTypeGeräte As New ResourceType("ResourceGeräte")
            For Each Gerät In ProjektData.Geräte
                ResourceTypeGeräte.Resources.Add(New Telerik.Windows.Controls.Resource With {.ResourceName = Gerät.Nummer.ToString, .DisplayName = Gerät.Nummer.ToString & vbNewLine & Gerät.Bezeichnung})
            Next
            ResourceTypes.Add(ResourceTypeGeräte)
            Return ResourceTypes
        Catch ex As Exception
            Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            Return New ObservableCollection(Of ResourceType)
        End Try
    End Function
    Private Sub UpdateWorkingHours()
        Try
            ' Clearing first keeps repeated calls from stacking up slots.
            _WorkingHours.Clear()

            Dim startDate As New DateTime(year:=2014, month:=1, day:=1, hour:=0, minute:=0, second:=0)
            Dim endDate As New DateTime(year:=2030, month:=1, day:=1, hour:=23, minute:=59, second:=59)

            ' The single slot gets a monthly recurrence limited to Fridays, with interval 1.
            _WorkingHours.Add(New NoWorkSlotGeräteÜbersicht(endDate, startDate.AddDays(3)) With {.RecurrencePattern = New RecurrencePattern(Nothing, RecurrenceDays.Friday, RecurrenceFrequency.Monthly, 1, Nothing, Nothing)})

        Catch ex As Exception
            Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
    Private Sub SetAppointments()
        Try
            Dim brushCheckOut As New SolidColorBrush(Colors.LightGreen)
            Dim brushAusgabe As New SolidColorBrush(Colors.DarkSalmon)
            Dim brushSperre As New SolidColorBrush(Colors.DarkGreen)

            Dim NewAppointment As New Appointment

            For Each Gerät In ProjektData.GeräteVerwaltung
                ' Finds the master device by FM_Index. If Find returns Nothing, the body is still
                ' built, but the appointment is dropped further down.
                Dim GerätEntry = ProjektData.Geräte.Find(Function(f As Gerät) f.FM_Index = Gerät.FM_Index)
                NewAppointment = New Appointment
                With NewAppointment
                    ' The start is midnight of the CheckOut date. If CheckOut is empty, .Value
                    ' throws. The catch below then shows the error and ends the loop, so the
                    ' remaining entries get no appointment.
                    .Start = New Date(DatePart(DateInterval.Year, Gerät.CheckOut.Value), DatePart(DateInterval.Month, Gerät.CheckOut.Value), DatePart(DateInterval.Day, Gerät.CheckOut.Value), 0, 0, 0)
                    ' An entry with no CheckIn runs until 31.12.2099. For example, CheckOut
                    ' 03.05.2015 with no CheckIn gives 03.05.2015 00:00:00 to 31.12.2099 23:59:59.
                    ' That entry is then treated as an open loan, with high importance and the
                    ' salmon brush.
                    Dim datEndDate As Date = If(Gerät.CheckIn.HasValue, Gerät.CheckIn.Value, #12/31/2099#)
                    .End = New Date(DatePart(DateInterval.Year, datEndDate), DatePart(DateInterval.Month, datEndDate), DatePart(DateInterval.Day, datEndDate), 23, 59, 59)
                    .IsAllDayEvent = True

                    Dim strBodyText As String = String.Empty
                    If IsNothing(GerätEntry) = False Then
                        .Subject = GerätEntry.Nummer.ToString
                        strBodyText = "Gerät: " & GerätEntry.Bezeichnung & vbNewLine
                    End If
                    ' The employee is matched on Nummer being equal to the entry's own Nummer.
                    Dim MitarbeiterVerliehenAn = ProjektData.Mitarbeiter.Find(Function(m As Mitarbeiter) m.Nummer = Gerät.Nummer)
                    If IsNothing(MitarbeiterVerliehenAn) = False Then
                        strBodyText &= "Ausgabe an: " & MitarbeiterVerliehenAn.Name1
                    End If
                    If IsNothing(Gerät.PrjNr) = False Then
                        strBodyText &= vbNewLine & "Projekt: " & Gerät.PrjNr
                    Else
                        strBodyText &= vbNewLine & "keine Projektzuordnung"
                    End If
                    ' A lock is checked before the open-loan test, so a locked entry is dark green
                    ' with low importance even if it has no CheckIn. Only locked entries get a
                    ' Url, made of "Sperre|" followed by the GUID. A returned, unlocked entry is
                    ' light green.
                    If Gerät.Sperre = True Then
                        .Importance = Importance.Low
                        .Category = New Category With {.CategoryBrush = brushSperre}
                        .Url = "Sperre|" & Gerät.GUID
                        strBodyText &= vbNewLine & "Sperre, Grund: " & Gerät.Notizen
                    ElseIf DatePart(DateInterval.Year, .End) = 2099 Then
                        .Importance = Importance.High
                        .Category = New Category With {.CategoryBrush = brushAusgabe}
                        strBodyText &= vbNewLine & "verliehen seit: " & Gerät.CheckOut.Value.ToString("dd.MM.yyyy")
                    Else
                        .Importance = Importance.None
                        .Category = New Category With {.CategoryBrush = brushCheckOut}
                    End If
                    .Body = strBodyText
                End With
                If IsNothing(GerätEntry) = False Then
                    ' The resource name and type match those from GenerateResourceTypes, which
                    ' places the appointment in that device's row.
                    NewAppointment.Resources.Add(New Telerik.Windows.Controls.Resource With {.DisplayName = GerätEntry.Nummer.ToString, .ResourceName = GerätEntry.Nummer.ToString, .ResourceType = "ResourceGeräte"})
                    _Appointments.Add(NewAppointment)
                End If
            Next
        Catch ex As Exception
            Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Public Sub New()
        Try
            _WorkingHours = New ObservableCollection(Of Slot)
            UpdateWorkingHours()

            ' The collection constructor copies the working-hour items into a new list, so the
            ' holiday slots added next do not change _WorkingHours.
            _SpecialSlots = New ObservableCollection(Of Slot)(_WorkingHours)
            'PublicHolidays and School Holidays - Special Days
            SetSpecialSlotsFeiertage()

            ' This collection must exist before SetAppointments, which adds to it.
            _Appointments = New ObservableCollection(Of Appointment)

            ' The resource types are built before the appointments. Both read ProjektData.Geräte.
            _ResourcesTypes = GenerateResourceTypes()
            SetAppointments()
        Catch ex As Exception
            Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
#Region "Feiertage"
    ''' <summary>
    ''' Adds two fixed date ranges. The getter still attaches the per-device resources to them when
    ''' SpecialSlots is read.
    ''' </summary>
    Private Sub SetSpecialSlotsFeiertage()
        Try
            'Schulferien
            _SpecialSlots.Add(CreateSpecialSlotFeiertag(New Date(2014, 12, 4), New Date(2014, 12, 5)))
            _SpecialSlots.Add(CreateSpecialSlotFeiertag(New Date(2014, 12, 12), New Date(2014, 12, 24)))
        Catch ex As Exception
            Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
    Private Function CreateSpecialSlotFeiertag(ByVal pdatStart As Date, ByVal pdatEnde As Date) As Slot
        Dim newSlot As New Slot With {
            .Start = pdatStart,
            .End = pdatEnde,
            .IsReadOnly = False
        }
        ' The one-argument resource added here comes on top of the per-device resources that the
        ' getter attaches later.
        newSlot.Resources.Add(New Telerik.Windows.Controls.Resource("ResourceGeräte"))
        Return newSlot
    End Function

#End Region


End Class
End Namespace
