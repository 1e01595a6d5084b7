' Shows a read-only Telerik schedule-view timeline of the construction phases in
' ProjektÜbersichtBauphasen for an observation period. The constructor sets a wait cursor and
' hides the scheduler. The window's Loaded event calls InitControls, which sets 21 visible days
' and hooks the scheduler's own Loaded event. That handler builds the view model from the phase
' list, unhooks itself, shows the scheduler and restores the cursor. ProjektÜbersichtBauphasen
' must therefore be assigned before the scheduler loads.
Option Explicit On
Option Infer Off
Imports System.ComponentModel
Imports Common.VB
Imports Common.VB.Dialogs
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.ScheduleView
Imports Telerik.Windows.Controls.GridView


Public Class ProjektÜbersichtOpt

#Region "Felder"

    Private _intSeite As Integer = 0
    Private Const _intProjektePage As Integer = 15
    Private _LoadDataFrom As DateTime
    Private _LoadDataTo As DateTime
    Private _ProjektÜbersichtBauphasen As List(Of CommonPlanBZP.DataObjects.Bauphase)

#End Region 'Felder

#Region "Eigenschaften"

    Public Property LoadDataFrom As DateTime
        Get
            Return _LoadDataFrom
        End Get
        Set(value As DateTime)
            _LoadDataFrom = value
        End Set
    End Property

    Public Property LoadDataTo As DateTime
        Get
            Return _LoadDataTo
        End Get
        Set(value As DateTime)
            _LoadDataTo = value
            ' The label is rebuilt from both dates here but not in the LoadDataFrom setter, so
            ' LoadDataFrom must be assigned first or the label shows the previous start date.
            txbZeitraum.Text = "Beobachtungszeitraum: " & LoadDataFrom.ToString("dd.MM.yy") & " bis " & LoadDataTo.ToString("dd.MM.yyyy")
        End Set
    End Property

    Public Property ProjektÜbersichtBauphasen As List(Of CommonPlanBZP.DataObjects.Bauphase)
        Get
            Return _ProjektÜbersichtBauphasen
        End Get
        Set(value As List(Of CommonPlanBZP.DataObjects.Bauphase))
            _ProjektÜbersichtBauphasen = value
        End Set
    End Property

#End Region 'Eigenschaften

#Region "Methoden"

    Private Sub Event_ProjektÜbersicht_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try

            InitControls()

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    Public Sub New()
        Try
            ' This call is required by the designer.
            Me.InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.
            Me.Cursor = System.Windows.Input.Cursors.Wait
            Me.radSchedProjektÜbersicht.Visibility = Windows.Visibility.Collapsed
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    ''' <summary>
    ''' A Comparison for List.Sort that orders by ProjektArt and then by PrjNr. For example, two
    ''' items with equal ProjektArt are ordered by their project numbers; a Nothing item throws.
    ''' </summary>
    Public Shared Function SortProjektAuswahlByProjektArt(ByVal item1 As DataObjects.ProjektAuswahl, ByVal item2 As DataObjects.ProjektAuswahl) As Integer
        Dim retval As Integer

        retval = item1.ProjektArt.CompareTo(item2.ProjektArt)
        If retval = 0 Then
            retval = item1.PrjNr.CompareTo(item2.PrjNr)
        End If

        Return retval
    End Function

#End Region 'Methoden


#Region "Kalender"

    Private Sub Event_radbtnClose_Click(sender As Object, e As RoutedEventArgs) Handles radbtnClose.Click
        Close()
    End Sub

    Private Sub Event_radSchedProjekt_ShowDialog(sender As Object, e As ShowDialogEventArgs) Handles radSchedProjektÜbersicht.ShowDialog
        ' Cancelling suppresses every built-in scheduler dialog, which keeps the view read-only.
        e.Cancel = True
    End Sub

    Private Sub Event_radSchedProjektÜbersicht_AppointmentEditing(sender As Object, e As AppointmentEditingEventArgs) Handles radSchedProjektÜbersicht.AppointmentEditing
        ' Appointment editing is refused so the user cannot move or change phases.
        e.Cancel = True
    End Sub

    Private Sub Event_radSchedProjektÜbersicht_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs)
        Try
            ' The phase list is read at this moment, so later changes to ProjektÜbersichtBauphasen
            ' do not reach the view; the empty string is passed as the second constructor
            ' argument.
            radSchedProjektÜbersicht.DataContext = New ViewModelProjektÜbersicht(_ProjektÜbersichtBauphasen, "")

            ' Detaching ensures the view model is built only once, even if the scheduler raises
            ' Loaded again.
            RemoveHandler radSchedProjektÜbersicht.Loaded, AddressOf Event_radSchedProjektÜbersicht_Loaded
            radSchedProjektÜbersicht.Visibility = Windows.Visibility.Visible

            Me.Cursor = AppSettings.curDefault
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    Private Sub Event_radsldVisibleDays_ValueChanged(sender As System.Object, e As System.Windows.RoutedPropertyChangedEventArgs(Of Double)) Handles radsldVisibleDays.ValueChanged
        ' CInt rounds half to even, so a slider value of 14.5 shows 14 days and 15.5 shows 16.
        radschedViewTimeLine.VisibleDays = CInt(radsldVisibleDays.Value)
    End Sub

    Private Sub InitControls()
        Try

            ' This is the initial timeline width; the slider handler overrides it afterwards.
            radschedViewTimeLine.VisibleDays = 21

            AddHandler radSchedProjektÜbersicht.Loaded, AddressOf Event_radSchedProjektÜbersicht_Loaded

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

#End Region 'Kalender

End Class
