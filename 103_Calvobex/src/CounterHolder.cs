/// <summary>
/// Holds a uint counter in a LockedValue that starts at zero; increment adds one, and decrement
/// stops at zero instead of wrapping below it.
/// </summary>
internal class CounterHolder
{
    private readonly LockedValue<uint> _Counter;

    internal CounterHolder()
    {
        this._Counter = new LockedValue<uint>(0);
    }

    internal void IncrementCounter()
    {
        this._Counter.Value = this._Counter.Value + 1;
    }

    internal void DecrementCounter()
    {
        if (this._Counter.Value > 0)
            this._Counter.Value = this._Counter.Value - 1;
    }
}
