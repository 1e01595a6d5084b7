/*
 * Drives the launcher loop with a Stateless state machine. CheckSyncStartTime leads to StartSync
 * when the start time is reached and to WaitUntilSyncStart otherwise. After a sync the machine
 * returns to the check, going through Pause first if the sync was cancelled. Each state's entry
 * action raises an event, reads the subscriber's result from the event args and fires the next
 * trigger itself, so no state ends the cycle. Subscribers must be attached before Start.
 */
using System;
using System.Threading.Tasks;
using Calvario.AbgleichLauncher.Events;
using Calvario.AbgleichLauncher.Utils;
using Stateless;
using Stateless.Graph;


namespace Calvario.AbgleichLauncher.Workflow
{
  enum WorkflowState
  {
    InitialState,
    CheckSyncStartTime,
    WaitUntilSyncStart,
    StartSync,
    Pause,
  }

  enum WorkflowTrigger
  {
    Start,
    Continue,
    StartTimeReached,
    StartTimeNotReached,
    SyncDone,
    SyncCancelled,
  }


  internal class LauncherWorkflow
  {
    private readonly StateMachine<WorkflowState, WorkflowTrigger> _stateMachine;


    public LauncherWorkflow()
    {
      _stateMachine = new StateMachine<WorkflowState, WorkflowTrigger>(WorkflowState.InitialState);
      ConfigureStateMachine();
    }


    public event EventHandler<StateTransitionEventArgs> StateTransitioned;
    public event EventHandler<CheckSyncStartTimeEventArgs> CheckSyncStartTime;
    public event EventHandlerAsync WaitUntilSyncStart;
    public event EventHandlerAsync<StartSyncEventArgs> StartSync;
    public event EventHandlerAsync Pause;


    public void Start()
    {
      // Start does not wait for the returned task; the cycle keeps running through the triggers
      // fired by the entry actions.
      _stateMachine.FireAsync(WorkflowTrigger.Start);
    }


    public string GetDotGraph()
    {
      // Produces a DOT graph of the configured states and triggers, which can be rendered with
      // Graphviz.
      return UmlDotGraph.Format(_stateMachine.GetInfo());
    }


    private void ConfigureStateMachine()
    {
      // Publishes every completed transition so subscribers can log it.
      _stateMachine.OnTransitioned(t =>
      {
        StateTransitioned?.Invoke(this, new StateTransitionEventArgs
        {
          SourceState = t.Source,
          DestState = t.Destination,
          TriggerName = t.Trigger.ToString(),
        });
      });
      #region Zustands-Konfiguration

      #region InitialState

      _stateMachine.Configure(WorkflowState.InitialState)
        .Permit(WorkflowTrigger.Start, WorkflowState.CheckSyncStartTime);

      #endregion InitialState




      #region CheckSyncStartTime

      _stateMachine.Configure(WorkflowState.CheckSyncStartTime)
        .OnEntry(OnCheckSyncStartTime)
        .Permit(WorkflowTrigger.StartTimeNotReached, WorkflowState.WaitUntilSyncStart)
        .Permit(WorkflowTrigger.StartTimeReached, WorkflowState.StartSync);

      #endregion CheckSyncStartTime




      #region WaitUntilSyncStart

      _stateMachine.Configure(WorkflowState.WaitUntilSyncStart)
        .OnEntryAsync(async () => await OnWaitUntilSyncStart())
        .Permit(WorkflowTrigger.Continue, WorkflowState.CheckSyncStartTime);

      #endregion WaitUntilSyncStart




      #region StartSync

      _stateMachine.Configure(WorkflowState.StartSync)
        .OnEntryAsync(async () => await OnStartSync())
        .Permit(WorkflowTrigger.SyncDone, WorkflowState.CheckSyncStartTime)
        .Permit(WorkflowTrigger.SyncCancelled, WorkflowState.Pause);

      #endregion StartSync




      #region Pause

      _stateMachine.Configure(WorkflowState.Pause)
        .OnEntryAsync(async () => await OnPause())
        .Permit(WorkflowTrigger.Continue, WorkflowState.CheckSyncStartTime);

      #endregion Pause

      #endregion Zustands-Konfiguration
    }




    #region State-Aktionen

    private void OnCheckSyncStartTime()
    {
      var arg = new CheckSyncStartTimeEventArgs();
      // With no subscriber, or with one that leaves the flag untouched, StartTimeReached stays
      // false and the machine moves to WaitUntilSyncStart.
      CheckSyncStartTime?.Invoke(this, arg);
      if (arg.StartTimeReached)
      {
        _stateMachine.Fire(WorkflowTrigger.StartTimeReached);
      } else {
        _stateMachine.Fire(WorkflowTrigger.StartTimeNotReached);
      }
    }


    private async Task OnWaitUntilSyncStart()
    {
      // InvokeAsync on a null event returns a completed task, so without subscribers the state
      // moves on at once.
      await WaitUntilSyncStart.InvokeAsync(this, EventArgs.Empty);
      _stateMachine.Fire(WorkflowTrigger.Continue);
    }


    private async Task OnStartSync()
    {
      var arg = new StartSyncEventArgs();
      await StartSync.InvokeAsync(this, arg);
      // Example: the sync handler sets SyncCancelled for exit code 1, which routes to Pause. Any
      // other outcome returns straight to the check.
      if (arg.SyncCancelled)
      {
        _stateMachine.Fire(WorkflowTrigger.SyncCancelled);
      }
      else
      {
        _stateMachine.Fire(WorkflowTrigger.SyncDone);
      }
    }


    private async Task OnPause()
    {
      // 30s Wartezeit bieten dazwischen
      await Pause.InvokeAsync(this, EventArgs.Empty);
      // Pause inserts the subscriber's delay between a cancelled sync and the next check. Without
      // a subscriber, the machine continues immediately.
      _stateMachine.Fire(WorkflowTrigger.Continue);
    }

    #endregion State-Aktionen
  }
}
