' Code-behind for a device calendar on a Telerik schedule view. CreateSpecialSlots marks a range
' starting today as a special slot on the view. CreateNonWorkingHours builds a recurring
' evening-to-morning slot in a local collection.
Imports System.Collections.ObjectModel
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.ScheduleView
Imports System.Windows.Controls
Imports System.Collections.Generic
Imports Telerik.Windows
Imports Telerik.Windows.Controls.Data

Partial Public Class GeräteKalender

    Public Sub Start()



    End Sub

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub

    Public Sub CreateSpecialSlots()
        Dim slots As New List(Of Slot)()

        Dim newSlot As New Slot()
        newSlot.Start = Date.Today
        ' The range runs from midnight today to midnight fifteen days later and replaces any
        ' previous special slots.
        newSlot.End = DateAdd(DateInterval.Day, 15, Date.Today)
        slots.Add(newSlot)

        radschedGeräte.SpecialSlotsSource = slots
    End Sub
    Public Sub CreateNonWorkingHours()
        Dim appointments As New ObservableCollection(Of Slot)()

        Dim startDate As New DateTime(2010, 1, 1, 8, 0, 0)
        Dim endDate As New DateTime(2010, 1, 1, 18, 0, 0)

        ' The slot runs from 18:00 to 08:00 the next day, and the weekly pattern repeats it on
        ' Monday through Thursday.
        Dim appointment As New Slot(endDate, startDate.AddDays(1.0))
        appointment.RecurrencePattern = New RecurrencePattern(Nothing, RecurrenceDays.Monday Or RecurrenceDays.Tuesday Or RecurrenceDays.Wednesday Or RecurrenceDays.Thursday, _
            RecurrenceFrequency.Weekly, 1)

        appointments.Add(appointment)


    End Sub

End Class
