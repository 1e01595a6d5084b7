using System;

/// <summary>
/// Carries no data; it adds nothing to EventArgs beyond a distinct type.
/// </summary>
internal class EmptyEventArgs : EventArgs
{
  public EmptyEventArgs()
  {
  }
}
