' Builds the collections a Telerik ScheduleView binds to for the Abwesenheit entries: one resource
' per group, one all-day appointment per entry and one recurring slot. All of it is read from the
' Termin list in AppSettings.AbwesenheitDataContext, and only when the database type is SQL. The
' resource type is built first because the slot step reads it, and appointments carry resources of
' the same type name. Errors in each step are shown through CdMsgBox, not rethrown.
Imports System.Collections.ObjectModel
Imports System.Windows.Media
Imports Common.VB
Imports Common.VB.Dialogs
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.ScheduleView
Namespace ViewModels
Public Class AbwesenheitenViewModel
    Property Appointments As ObservableCollection(Of Telerik.Windows.Controls.ScheduleView.Appointment)
    ''' <summary>
    ''' Shared, so each new instance replaces the resource type list seen by all instances.
    ''' </summary>
    Shared Property ResourcesTypes As ObservableCollection(Of ResourceType)
    Property WorkingHours As ObservableCollection(Of Telerik.Windows.Controls.ScheduleView.Slot)
    Public Sub New()

        Try
            ' For any other DB type all three collections stay Nothing.
            If Classes.AppSettings.DataAccess.DBType = Common.VB.Classes.DataAccess.EnumDBType.SQL Then
                _WorkingHours = New ObservableCollection(Of Slot)()
                _Appointments = New ObservableCollection(Of Appointment)()
                ' Must run before UpdateNonWorkingHours, which reads the first resource type from
                ' this field.
                _ResourcesTypes = GenerateResourceTypesAbwesenheit()
                UpdateNonWorkingHours()
                SetAppointmentsAbwesenheit()
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub
    Private Function CreateSpecialSlotFeiertag(pdatStart As DateTime, pdatEnde As DateTime) As Slot
        Dim result As New Slot()
        result.Start = pdatStart
        result.End = pdatEnde
        result.IsReadOnly = False
        Dim lresource As New Resource("Gerät")
        result.Resources.Add(lresource)

        Return result
    End Function
    Private Function GenerateResourceTypesAbwesenheit() As ObservableCollection(Of ResourceType)
        Dim lresourceTypes As New ObservableCollection(Of ResourceType)

        Dim resourceTypeAbwesenheit As New ResourceType("Abwesenheit")
        Try
            If Not IsNothing(Classes.AppSettings.AbwesenheitDataContext) Then

                For Each tournament As Classes.Termin In Classes.AppSettings.AbwesenheitDataContext.Liste
                    ' Built for every entry, but only the first entry of each GroupName is added,
                    ' so its Nummer and BildPfad are the ones kept.
                    Dim klein As New MitarbeiterÜbersichtResource() With {.ResourceName = tournament.GroupName, .DisplayName = tournament.GroupName, .Name = tournament.GroupName, .Nummer = tournament.GroupIdentifier, .BildPfad = tournament.Bildpfad}
                    If IsNothing(resourceTypeAbwesenheit.Resources.FirstOrDefault(Function(fc) fc.ResourceName = tournament.GroupName)) Then

                        resourceTypeAbwesenheit.Resources.Add(klein)
                    End If
                Next
                ' Added only when the data context exists; otherwise the returned collection is
                ' empty.
                lresourceTypes.Add(resourceTypeAbwesenheit)
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
        Return lresourceTypes
    End Function
    Sub SetAppointmentsAbwesenheit()
        Dim appointmentCategories As New List(Of ColorList)

        Dim colorBrushes As New List(Of SolidColorBrush)()
        colorBrushes.Add(New SolidColorBrush(Colors.LightGreen))
        colorBrushes.Add(New SolidColorBrush(Colors.LightBlue))
        colorBrushes.Add(New SolidColorBrush(Colors.LightCoral))
        colorBrushes.Add(New SolidColorBrush(Colors.LightSalmon))
        colorBrushes.Add(New SolidColorBrush(Colors.LightSkyBlue))
        colorBrushes.Add(New SolidColorBrush(Colors.LightSteelBlue))
        colorBrushes.Add(New SolidColorBrush(Colors.LightGoldenrodYellow))
        ' Starts at -1 so the first new Bezeichnung gets brush 0.
        Dim index As Integer = -1
        Try
            For Each eintrag As Classes.Termin In Classes.AppSettings.AbwesenheitDataContext.Liste
                If IsNothing(appointmentCategories.Find(Function(fc) fc.Abwesenheit = eintrag.Bezeichnung)) Then
                    index += 1
                    ' Wraps around the seven brushes: the eighth distinct Bezeichnung reaches
                    ' index 7, which resets to 0 and reuses LightGreen.
                    If index > colorBrushes.Count - 1 Then
                        index = 0
                    End If
                    appointmentCategories.Add(New ColorList() With {.Abwesenheit = eintrag.Bezeichnung, .Color = colorBrushes(index)})
                End If
            Next

            _Appointments.Clear()
            For Each tournament As Classes.Termin In Classes.AppSettings.AbwesenheitDataContext.Liste

                Dim lappointment As Appointment

                ' The type name matches the ResourceType built in
                ' GenerateResourceTypesAbwesenheit, placing the appointment in that group's row.
                Dim resource1 As Resource = New Resource(tournament.GroupName, "Abwesenheit")
                lappointment = New Appointment()
                lappointment.Start = tournament.StartZeit
                ' One day is added so the all-day appointment also covers the EndeZeit day; an
                ' entry from Monday to Wednesday ends on Thursday.
                lappointment.End = DateAdd(DateInterval.Day, 1, tournament.EndeZeit)
                lappointment.Subject = tournament.Bezeichnung
                lappointment.Body = tournament.GroupName
                lappointment.Importance = Importance.None
                lappointment.IsAllDayEvent = True
                ' The first loop added a ColorList for every Bezeichnung in the list, so this Find
                ' matches, and entries with the same Bezeichnung share a brush.
                lappointment.Category = New Category() With {.CategoryBrush = CType(appointmentCategories.Find(Function(fc) fc.Abwesenheit = tournament.Bezeichnung).Color, Brush)}
                lappointment.Resources.Add(resource1)
                _Appointments.Add(lappointment)

            Next
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try

    End Sub
    Private Sub UpdateNonWorkingHours()

        Try

            WorkingHours.Clear()

            Dim startDate As DateTime = New DateTime(2011, 1, 1, 0, 0, 0)
            Dim endDate As DateTime = New DateTime(2011, 1, 1, 23, 59, 59)

            ' Starts one second before the end of the start day and ends three days after that
            ' day's midnight.
            Dim nonWorkingTime As New Slot(endDate, startDate.AddDays(3))
            ' Recurs on Fridays with monthly frequency and interval 1.
            nonWorkingTime.RecurrencePattern = New RecurrencePattern(Nothing, _
              RecurrenceDays.Friday, RecurrenceFrequency.Monthly, 1, Nothing, Nothing)


            Dim lslot As Slot = nonWorkingTime
            ' Throws if no resource type was generated, as when the data context is Nothing; the
            ' Catch then shows the error.
            Dim lresourceType As ResourceType = _ResourcesTypes(0)
            ' Attaches the slot to every group resource so it appears in each row.
            For Each lres As IResource In lresourceType.Resources
                lslot.Resources.Add(New Resource(lres.ResourceName, "Abwesenheit"))
            Next

            WorkingHours.Add(lslot)
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub
End Class

''' <summary>
''' Pairs one Bezeichnung with the brush SetAppointmentsAbwesenheit assigned to it.
''' </summary>
Public Class ColorList
    Property Abwesenheit As String
    Property Color As SolidColorBrush
End Class
End Namespace
