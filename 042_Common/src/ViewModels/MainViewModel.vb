' View model for the main view: it exposes an exit command that raises ExitApp for the host to
' handle, a progress sub-view-model, and a coarse program state. Whoever sets WorkflowZustand
' drives the program state. Each real change notifies the view first and then recomputes
' ProgrammZustand, which is read-only and changes only through that path.
Imports System.ComponentModel
Imports Common.VB.Classes
Imports MvvmHelpers

Namespace ViewModels
Public Class MainViewModel
    Inherits PropertyChangedBase

    ' Fields
    Private _ProgressVM As ProgressViewModel = New ProgressViewModel
    ''' <summary>
    ''' Starts as AppState.Error, the enum's first value, until a workflow state maps to something
    ''' else.
    ''' </summary>
    Private _ProgrammZustand As AppState
    Private _WorkflowZustand As Workflow.WfAppState

#Region "Events"

    ''' <summary>
    ''' Main view requests to close the application
    ''' </summary>
    Public Event ExitApp As EventHandler


#End Region

#Region "Commands"

    ''' <summary>
    ''' Built without a predicate, so the command is always executable.
    ''' </summary>
    Public ReadOnly Property ExitAppCommand As New DelegateCommand(AddressOf Cmd_ExitApp)

    Private Sub Cmd_ExitApp(parameter As Object)
        RaiseEvent ExitApp(Me, EventArgs.Empty)
    End Sub

#End Region

#Region "Properties"

    Public ReadOnly Property ProgressVM As ProgressViewModel
        Get
            Return _ProgressVM
        End Get
    End Property

    Public ReadOnly Property ProgrammZustand As AppState
        Get
            Return _ProgrammZustand
        End Get
    End Property

    Public Property WorkflowZustand As Workflow.WfAppState
        Get
            Return _WorkflowZustand
        End Get
        Set(value As Workflow.WfAppState)
            ' Equal values are ignored, so repeated assignments raise no notifications and skip
            ' the recalculation.
            If value <> _WorkflowZustand Then
                _WorkflowZustand = value
                OnPropertyChanged(NameOf(WorkflowZustand))

                ProgrammZustandAktualisieren()
            End If
        End Set
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Init states give Error, search states give Inactive and OCR states give InProgress;
    ''' permission states and the OCR check keep the current value. Example: setting PerformOcr
    ''' after SearchDocs moves Inactive to InProgress and raises one ProgrammZustand notification.
    ''' </summary>
    Private Sub ProgrammZustandAktualisieren()
        Dim vNeuerState As AppState

        Select Case WorkflowZustand
            Case Workflow.WfAppState.InitialState
                vNeuerState = AppState.Error
            Case Workflow.WfAppState.InitDmsApi
                vNeuerState = AppState.Error
            Case Workflow.WfAppState.AquireWritePermission
                vNeuerState = _ProgrammZustand
            Case Workflow.WfAppState.CheckIsOcrInProgress
                vNeuerState = _ProgrammZustand
            Case Workflow.WfAppState.DisplaySearchProgress
                vNeuerState = AppState.Inactive
            Case Workflow.WfAppState.DisplayOcrProgress
                vNeuerState = AppState.InProgress
            Case Workflow.WfAppState.SearchDocs
                vNeuerState = AppState.Inactive
            Case Workflow.WfAppState.PerformOcr
                vNeuerState = AppState.InProgress
            Case Workflow.WfAppState.ResetWritePermission
                vNeuerState = _ProgrammZustand
            Case Else
                vNeuerState = _ProgrammZustand
        End Select

        If vNeuerState <> _ProgrammZustand Then
            _ProgrammZustand = vNeuerState
            OnPropertyChanged(NameOf(ProgrammZustand))
        End If
    End Sub

#End Region

End Class
End Namespace
