/*
 * Describes one state machine transition: the trigger's name plus its source and destination
 * states.
 */
using System;
using Calvario.AbgleichLauncher.Workflow;


namespace Calvario.AbgleichLauncher.Events
{
  internal class StateTransitionEventArgs : EventArgs
  {
    public string TriggerName { get; set; }
    public WorkflowState SourceState { get; set; }
    public WorkflowState DestState { get; set; }
  }
}
