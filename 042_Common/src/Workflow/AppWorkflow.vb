' Runs an endless polling loop as a Stateless state machine: it initialises a DMS API, then
' repeatedly asks for write permission, searches for documents and runs OCR on them. Each state's
' entry action raises a Request event, reads the answer that subscribers wrote into the event
' args, and fires the next trigger. Once Start is called, a granted permission leads through
' SearchDocs, optionally PerformOcr, and ResetWritePermission. A denied permission shows search or
' OCR progress instead. Every path returns to AquireWritePermission, so the machine never reaches
' a final state.
Imports System.Diagnostics
Imports System.Threading.Tasks
Imports Common.VB.Classes
Imports Stateless
Imports Stateless.Graph

Namespace Workflow

Public Class AppWorkflow

    ''' <summary>
    ''' Raised from OnTransitioned for every transition, carrying the source state, the destination
    ''' state and the trigger's name.
    ''' </summary>
    Event StateTransitioned As EventHandler(Of WfAppStateTransitionEventArgs)

    ''' <summary>
    ''' Each Request event is raised synchronously inside a state's entry action. Subscribers answer
    ''' by setting properties on the args, and the raising method reads them straight after
    ''' RaiseEvent to choose the next trigger. With no subscriber, the args keep their default
    ''' values.
    ''' </summary>
    Event RequestInitDmsApi As EventHandler(Of WfErrorEventArgs)
    Event RequestAquireWritePermission As EventHandler(Of WfPermissionEventArgs)
    Event RequestCheckIsOcrInProgress As EventHandler(Of WfInProgressEventArgs)
    Event RequestDisplaySearchProgress As EventHandler
    Event RequestDisplayOcrProgress As EventHandler
    Event RequestSearchDocs As EventHandler(Of WfDocsEventArgs)
    Event RequestPeformOcr As EventHandler(Of WfDocsEventArgs)
    Event RequestResetWritePermission As EventHandler

    Private Enum Trigger
        Start
        [Continue]
        Repeat
        DocsFound
        DocsNotFound
        PermissionGranted
        PermissionDenied
        [True]
        [False]
    End Enum

    ''' <summary>
    ''' Parameterised form of Trigger.DocsFound, so the found document list reaches PerformOcr's
    ''' entry action.
    ''' </summary>
    Private ReadOnly Property DocsFoundTrigger As StateMachine(Of WfAppState, Trigger).TriggerWithParameters(Of List(Of String))
    Private ReadOnly Property StateMachine As New StateMachine(Of WfAppState, Trigger)(WfAppState.InitialState)
    Public Sub New()
        ' Must be assigned before ConfigureStateMachine, because PerformOcr's OnEntryFromAsync
        ' uses it. StateMachine already exists here, since property initializers run before the
        ' constructor body.
        DocsFoundTrigger = Me.StateMachine.SetTriggerParameters(Of List(Of String))(Trigger.DocsFound)
        Me.ConfigureStateMachine()
    End Sub


    ''' <summary>
    ''' Returns at once without awaiting the chain. A fault anywhere in the triggered entry actions
    ''' is only logged as an error with the exception text and is not rethrown to the caller.
    ''' </summary>
    Public Sub Start()
        Me.StateMachine.FireAsync(Trigger.Start).ContinueWith(
            Sub(t) Logging.Logger.WriteEntry("Workflow angehalten" & vbNewLine & t.Exception.ToString(), TraceEventType.Error),
            TaskContinuationOptions.OnlyOnFaulted)
    End Sub

    ''' <summary>
    ''' Produces DOT text for the configured states and transitions, not for the current run.
    ''' </summary>
    Public Function GetDotGraph() As String
        Return UmlDotGraph.Format(StateMachine.GetInfo())
    End Function

    Private Sub ConfigureStateMachine()
        With Me.StateMachine

            .OnTransitioned(
                Sub(t)
                    RaiseEvent StateTransitioned(Me, New WfAppStateTransitionEventArgs With {.SourceState = t.Source, .DestState = t.Destination, .TriggerName = t.Trigger.ToString})
                End Sub)

            ' Trigger.Start is accepted only in InitialState, so it leaves InitialState once and
            ' is never permitted again.
            .Configure(WfAppState.InitialState).Permit(Trigger.Start, WfAppState.InitDmsApi)

            ' Trigger.Repeat re-enters this same state, so its entry action runs again with
            ' IsReentry true, which adds a one-second pause before each retry.
            .Configure(WfAppState.InitDmsApi).
                OnEntryAsync(
                    Async Function(t)
                        Await Me.OnInitDmsApiAsync(t.IsReentry)
                    End Function).
                Permit(Trigger.Continue, WfAppState.AquireWritePermission).PermitReentry(Trigger.Repeat)

            ' Every path through the loop ends back here, and each attempt waits 500 ms first,
            ' which paces the polling.
            .Configure(WfAppState.AquireWritePermission).
                OnEntryAsync(
                    Async Function()
                        Await Me.OnAquireWritePermissionAsync()
                    End Function).
                Permit(Trigger.PermissionGranted, WfAppState.SearchDocs).Permit(Trigger.PermissionDenied, WfAppState.CheckIsOcrInProgress)

            .Configure(WfAppState.CheckIsOcrInProgress).
                OnEntry(AddressOf Me.OnCheckIsOcrInProgress).
                Permit(Trigger.False, WfAppState.DisplaySearchProgress).Permit(Trigger.True, WfAppState.DisplayOcrProgress)

            .Configure(WfAppState.DisplaySearchProgress).
                OnEntryAsync(
                    Async Function()
                        Await Me.OnDisplaySearchProgressAsync()
                    End Function).
                Permit(Trigger.Continue, WfAppState.AquireWritePermission)

            .Configure(WfAppState.DisplayOcrProgress).
                OnEntryAsync(
                    Async Function()
                        Await Me.OnDisplayOcrProgressAsync()
                    End Function).
                Permit(Trigger.Continue, WfAppState.AquireWritePermission)

            .Configure(WfAppState.SearchDocs).
                OnEntryAsync(
                    Async Function()
                        Await Me.OnSearchDocsAsync()
                    End Function).
                Permit(Trigger.DocsFound, WfAppState.PerformOcr).Permit(Trigger.DocsNotFound, WfAppState.ResetWritePermission)

            ' The entry action runs only when the state is entered through DocsFoundTrigger, which
            ' is the only transition permitted into PerformOcr.
            .Configure(WfAppState.PerformOcr).
                OnEntryFromAsync(DocsFoundTrigger,
                    Async Function(docs)
                        Await Me.OnPerformOcrAsync(docs)
                    End Function).
                Permit(Trigger.Continue, WfAppState.ResetWritePermission)

            .Configure(WfAppState.ResetWritePermission).
                OnEntry(AddressOf Me.OnResetWritePermission).
                Permit(Trigger.Continue, WfAppState.AquireWritePermission)
        End With
    End Sub

    Private Sub OnInitDmsApi()
        Dim ea As New WfErrorEventArgs
        RaiseEvent RequestInitDmsApi(Me, ea)
        ' Success moves on to the permission loop; any error retries initialisation indefinitely.
        If Not ea.Error Then
            Me.StateMachine.Fire(Trigger.Continue)
        Else
            Me.StateMachine.Fire(Trigger.Repeat)
        End If
    End Sub
    Private Sub OnAquireWritePermission()
        Dim ea As New WfPermissionEventArgs
        RaiseEvent RequestAquireWritePermission(Me, ea)
        If ea.PermissionGranted Then
            Me.StateMachine.Fire(Trigger.PermissionGranted)
        Else
            Me.StateMachine.Fire(Trigger.PermissionDenied)
        End If
    End Sub
    Private Sub OnCheckIsOcrInProgress()
        Dim ea As New WfInProgressEventArgs
        RaiseEvent RequestCheckIsOcrInProgress(Me, ea)
        If ea.InProgress Then
            Me.StateMachine.Fire(Trigger.True)
        Else
            Me.StateMachine.Fire(Trigger.False)
        End If
    End Sub

    Private Sub OnDisplaySearchProgress()
        RaiseEvent RequestDisplaySearchProgress(Me, EventArgs.Empty)
        Me.StateMachine.Fire(Trigger.Continue)
    End Sub

    Private Sub OnDisplayOcrProgress()
        RaiseEvent RequestDisplayOcrProgress(Me, EventArgs.Empty)
        Me.StateMachine.Fire(Trigger.Continue)
    End Sub
    Private Sub OnSearchDocs()
        Dim ea As New WfDocsEventArgs
        RaiseEvent RequestSearchDocs(Me, ea)
        ' A Nothing list is treated as empty. For example, Docs = Nothing or a list with 0 items
        ' fires DocsNotFound, while a list with 2 paths fires DocsFound carrying those 2 paths.
        Dim docs = If(ea.Docs, New List(Of String))
        If docs.Count > 0 Then
            Me.StateMachine.Fire(DocsFoundTrigger, docs)
        Else
            Me.StateMachine.Fire(Trigger.DocsNotFound)
        End If


    End Sub
    Private Sub OnPerformOcr(docs As List(Of String))
        Dim ea As New WfDocsEventArgs With {.Docs = docs}
        RaiseEvent RequestPeformOcr(Me, ea)
        ' Continue is fired whatever the subscribers did with the documents, so an OCR outcome
        ' never changes the path.
        Me.StateMachine.Fire(Trigger.Continue)

    End Sub
    Private Sub OnResetWritePermission()

        RaiseEvent RequestResetWritePermission(Me, EventArgs.Empty)
        ' After the reset, the loop restarts at AquireWritePermission.
        Me.StateMachine.Fire(Trigger.Continue)
    End Sub


#Region "Async Callbacks"

    ''' <summary>
    ''' IsReentry is true only when Trigger.Repeat re-entered the state after a failed
    ''' initialisation.
    ''' </summary>
    Private Async Function OnInitDmsApiAsync(isReentry As Boolean) As Task
        If isReentry Then
            Await Task.Delay(1000)
        End If
        ' Task.Run moves the synchronous handler, and so the event subscribers, onto a thread-pool
        ' thread.
        Await Task.Run(AddressOf Me.OnInitDmsApi)
    End Function

    Private Async Function OnAquireWritePermissionAsync() As Task


        Await Task.Delay(500)
        Await Task.Run(AddressOf Me.OnAquireWritePermission)

    End Function

    Private Async Function OnDisplaySearchProgressAsync() As Task

        Await Task.Run(AddressOf Me.OnDisplaySearchProgress)
    End Function
    Private Async Function OnDisplayOcrProgressAsync() As Task
        Await Task.Run(AddressOf Me.OnDisplayOcrProgress)
    End Function
    Private Async Function OnSearchDocsAsync() As Task
        Await Task.Run(AddressOf Me.OnSearchDocs)
    End Function
    Private Async Function OnPerformOcrAsync(docs As List(Of String)) As Task

        ' The lambda captures docs so the list passed in by DocsFoundTrigger reaches OnPerformOcr.
        Await Task.Run(Sub() Me.OnPerformOcr(docs))
    End Function

#End Region
End Class
End Namespace
