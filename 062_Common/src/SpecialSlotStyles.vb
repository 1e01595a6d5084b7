' Supplies the scheduling view with non-working-day slots and a style selector for them.
' ViewModelBauphasen builds weekly recurring all-day NoWorkSlotBauphasen slots for Sunday, and for
' Saturday unless the company works Saturdays, and exposes them as SpecialSlots. The selector
' recognises those slots by type, and the Copy override keeps that type when the view clones a
' slot. AppSettings.EinstellungenFirma must be loaded before the view model is constructed.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports Telerik.Windows.Controls.ScheduleView
Imports Telerik.Windows.Controls

Public Class SpecialSlotStyleSelectorBauphasen
    Inherits ScheduleViewStyleSelector

    Public Property NonWorkingHourStyle As Style

    Public Property MonthViewStyle As Style

    Public Property ReadOnlyStyle As Style

    ''' <summary>
    ''' Select the style based on the item
    ''' </summary>
    ''' <param name="item">Business object</param>
    ''' <param name="container">DependencyObject</param>
    ''' <param name="activeViewDefinition">Active ViewDefinition</param>
    ''' <returns>Style for the item</returns>
    Public Overrides Function SelectStyle(item As Object, container As DependencyObject, ByVal activeViewDefinition As ViewDefinitionBase) As Style

        ' Priority order: read-only slots win over month view, and month view wins over
        ' non-working slots; only the remaining cases fall back to the base selector.
        Dim slot As Slot = TryCast(item, Slot)
        If slot.IsReadOnly Then
            Return Me.ReadOnlyStyle
        Else
            If TypeOf activeViewDefinition Is MonthViewDefinition Then
                Return Me.MonthViewStyle
            Else
                If TypeOf item Is NoWorkSlotBauphasen Then
                    Return Me.NonWorkingHourStyle
                Else
                    Return MyBase.SelectStyle(item, container, activeViewDefinition)
                End If
            End If

        End If
    End Function
End Class

Public Class ViewModelBauphasen
    Private _WorkingHours As ObservableCollection(Of Slot)
    Private _SpecialSlots As ObservableCollection(Of Slot)
    Private _Appointments As ObservableCollection(Of Appointment)
    Private Shared _ScheduleViewControl As RadScheduleView

    Public Property Appointments() As ObservableCollection(Of Appointment)
        Get
            Return Me._Appointments
        End Get
        Set(value As ObservableCollection(Of Appointment))
            Me._Appointments = value
        End Set
    End Property

    Public Sub New()
        Me._WorkingHours = New ObservableCollection(Of Slot)()
        UpdateWorkingHours()
        ' The constructor copies the elements, so a later UpdateWorkingHours call would not change
        ' SpecialSlots.
        Me._SpecialSlots = New ObservableCollection(Of Slot)(Me._WorkingHours)
        Me._Appointments = New ObservableCollection(Of Appointment)()

    End Sub

    Public Property SpecialSlots() As ObservableCollection(Of Slot)
        Get
            Return Me._SpecialSlots
        End Get
        Set(value As ObservableCollection(Of Slot))
            Me._SpecialSlots = value
        End Set
    End Property

    ''' <summary>
    ''' Each slot spans one whole anchor day from midnight to 23:59:59, and its weekly recurrence
    ''' pattern with interval 1 repeats it on the given weekday.
    ''' </summary>
    Private Sub UpdateWorkingHours()
        Me._WorkingHours.Clear()

        Dim startDate As New DateTime(2011, 1, 1, 0, 0, 0)
        Dim endDate As New DateTime(2011, 1, 1, 23, 59, 59)

        ' With SamstagArbeit False there are two slots (Saturday and Sunday); otherwise Sunday is
        ' the only one.
        If Not AppSettings.EinstellungenFirma.SamstagArbeit Then
            Me._WorkingHours.Add(New NoWorkSlotBauphasen(startDate, endDate) With {.RecurrencePattern = New RecurrencePattern(Nothing, RecurrenceDays.Saturday, RecurrenceFrequency.Weekly, 1, Nothing, Nothing)})
        End If
        Me._WorkingHours.Add(New NoWorkSlotBauphasen(startDate, endDate) With {.RecurrencePattern = New RecurrencePattern(Nothing, RecurrenceDays.Sunday, RecurrenceFrequency.Weekly, 1, Nothing, Nothing)})

    End Sub

End Class

Public Class NoWorkSlotBauphasen
    Inherits Slot
    Public Sub New(start As DateTime, [end] As DateTime)
        MyBase.New(start, [end])
    End Sub

    ''' <summary>
    ''' Creates the copy as NoWorkSlotBauphasen so that the selector's type check still matches it,
    ''' then CopyFrom transfers the base Slot state from this instance.
    ''' </summary>
    Public Overrides Function Copy() As Slot
        Dim copiedSlot As Slot = New NoWorkSlotBauphasen(Me.Start, Me.End)
        copiedSlot.CopyFrom(Me)
        Return copiedSlot
    End Function
End Class
