/// <summary>
/// Mutable holder for three independent boolean options, all false until set. Each option is an
/// internal read-write property over a private field. The fields are marked never to be browsable,
/// so debugger variable windows show only the properties, not each value twice.
/// </summary>
internal class OptionFlags
{
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private bool _IsOptionOne;

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private bool _IsOptionTwo;

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private bool _IsOptionThree;

    public OptionFlags() 
    {
    }

    internal bool IsOptionOne
    {
        get
        {
            return this._IsOptionOne;
        }
        set
        {
            this._IsOptionOne = value;
        }
    }

    internal bool IsOptionTwo
    {
        get
        {
            return this._IsOptionTwo;
        }
        set
        {
            this._IsOptionTwo = value;
        }
    }

    internal bool IsOptionThree
    {
        get
        {
            return this._IsOptionThree;
        }
        set
        {
            this._IsOptionThree = value;
        }
    }
}
