/// <summary>
/// Wraps one value so that every get and set of Value runs under a private lock object, making each
/// single read or write one synchronized step.
/// </summary>
internal class TaskProperty<T>
{
    internal T Value
    {
        get
        {
            lock ( syncRoot )
            {
                return value;
            }
        }
        set
        {
            lock ( syncRoot )
            {
                this.value = value;
            }
        }
    }

    private T value;
    private readonly object syncRoot;

    internal TaskProperty ( T initialValue )
    {
        value = initialValue;
        syncRoot = new object();
    }
}
