/*
 * Stores a proxy host, port, user name and password, each wrapped in its own TaskProperty so that
 * every read or write of one value takes that wrapper's lock. The constructors set these values in
 * one of five ways: empty defaults, host and port only, full credentials, a copy of another
 * instance, or values taken from a ProxySettings.
 */
using Calvobex.Shared.Proxies;

internal class ProxyCredentials
{
    /// <summary>
    /// The wrapper fields are readonly, so each wrapper is fixed at construction and only its Value
    /// changes through the properties below.
    /// </summary>
    private readonly TaskProperty<string> host;
    private readonly TaskProperty<int> port;
    private readonly TaskProperty<string> userName;
    private readonly TaskProperty<string> password;

    internal string Host
    {
        get
        {
            return host.Value;
        }
        set
        {
            host.Value = value;
        }
    }

    internal int Port
    {
        get
        {
            return port.Value;
        }
        set
        {
            port.Value = value;
        }
    }

    internal string UserName
    {
        get
        {
            return userName.Value;
        }
        set
        {
            userName.Value = value;
        }
    }

    internal string Password
    {
        get
        {
            return password.Value;
        }
        set
        {
            password.Value = value;
        }
    }

    /// <summary>
    /// Defaults mean "unset": empty strings for text and -1 for the port.
    /// </summary>
    internal ProxyCredentials ()
    {
        host = new TaskProperty<string> ( string.Empty );
        port = new TaskProperty<int> ( -1 );
        userName = new TaskProperty<string> ( string.Empty );
        password = new TaskProperty<string> ( string.Empty );
    }

    /// <summary>
    /// User name and password become empty strings, so a proxy without authentication still has
    /// non-null credential values.
    /// </summary>
    internal ProxyCredentials ( string host, int port )
    {
        this.host = new TaskProperty<string> ( host );
        password = new TaskProperty<string> ( string.Empty );
        userName = new TaskProperty<string> ( string.Empty );
        this.port = new TaskProperty<int> ( port );
    }

    internal ProxyCredentials ( string host, int port, string userName, string password )
    {
        this.host = new TaskProperty<string> ( host );
        this.userName = new TaskProperty<string> ( userName );
        this.password = new TaskProperty<string> ( password );
        this.port = new TaskProperty<int> ( port );
    }

    /// <summary>
    /// Each value of other is read under its own lock and put in a new wrapper, so later changes to
    /// either instance do not reach the other. The four reads are separate steps, though, and do
    /// not form one atomic snapshot.
    /// </summary>
    internal ProxyCredentials ( ProxyCredentials other )
    {
        host = new TaskProperty<string> ( other.Host );
        password = new TaskProperty<string> ( other.Password );
        userName = new TaskProperty<string> ( other.UserName );
        port = new TaskProperty<int> ( other.Port );
    }

    /// <summary>
    /// A null settings fails on the first read, before any field is assigned.
    /// </summary>
    internal ProxyCredentials ( ProxySettings settings )
    {
        host = new TaskProperty<string> ( settings.Host );
        port = new TaskProperty<int> ( settings.Port );
        password = new TaskProperty<string> ( settings.Password );
        userName = new TaskProperty<string> ( settings.UserName );
    }
}
