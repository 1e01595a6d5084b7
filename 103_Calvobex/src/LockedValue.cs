/*
 * Guards one value so that each read and write of it happens under a private lock object. The lock
 * covers only the single get or set, so a read followed by a write is not atomic.
 */
#nullable disable



using System.Threading;


internal class LockedValue<T>
{
    private T _value;
    private readonly object _locker;

    internal T Value
    {
        get
        {
            var lockTaken = false;

            try
            {
                // Passing lockTaken by ref lets finally release the monitor only when Enter
                // actually acquired it.
                Monitor.Enter(_locker, ref lockTaken); return _value;

            }
            finally
            {
                if (lockTaken) Monitor.Exit(_locker); // ALWAYS release the lock

            }

            
        }
        set
        {
            var lockTaken = false;

            try
            {
                Monitor.Enter(_locker, ref lockTaken); _value = value;

            }
            finally
            {
                if (lockTaken) Monitor.Exit(_locker); // ALWAYS release the lock
            }


        }
    }

    internal LockedValue(T value)
    {
        _locker = new object();
        _value = value;
    }
}
