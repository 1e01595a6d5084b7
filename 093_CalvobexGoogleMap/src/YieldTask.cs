/*
 * Abstract base for a cancellable background task that holds its Task, cancellation source,
 * running and cancelled flags, and an integer value in locked wrappers. The constructor only sets
 * the starting state and leaves Start and Run to subclasses.
 */
using System.Threading;
using System.Threading.Tasks;

internal abstract class YieldTask
{
    internal static readonly int DefaultValue;

    private Task task;
    private CancellationTokenSource cancellationTokenSource;
    private readonly TaskProperty<bool> isRunning;
    private readonly TaskProperty<bool> isCancelled;
    private readonly TaskProperty<int> value;

    protected abstract void Run ();

    internal abstract bool Start ();

    protected YieldTask ( int? initialValue = null )
    {
        task = null;
        isCancelled = new TaskProperty<bool> ( false );
        isRunning = new TaskProperty<bool> ( false );
        cancellationTokenSource = null;
        // Without an initial value this falls back to DefaultValue, which has no initializer and
        // so is 0.
        value = initialValue.HasValue
            ? new TaskProperty<int> ( initialValue.Value )
            : new TaskProperty<int> ( DefaultValue );
    }
}
