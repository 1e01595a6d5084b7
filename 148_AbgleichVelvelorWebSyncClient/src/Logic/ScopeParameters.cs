/*
 * Pairs a scope name with optional sync parameters. ToString gives the scope name, followed by the
 * parameters in parentheses joined by ", " when they are set.
 */
using AbgleichVelvelor.Shared;
using Dotmim.Sync;

namespace AbgleichVelvelor.WebSyncClient.Logic
{
    public class ScopeParameters
    {
        public ScopeName ScopeName { get; set; }
        public SyncParameters? Parameters { get; set; }

        public ScopeParameters(ScopeName scopeName) : this(scopeName, null) { }

        public ScopeParameters(ScopeName scopeName, SyncParameters? parameters)
        {
            ScopeName = scopeName;
            Parameters = parameters;
        }

        public override string ToString()
        {
            string txt = $"{ScopeName}";
            if (Parameters is not null)
            {
                txt += $" ({string.Join(", ", Parameters)})";
            }

            return txt;
        }
    }
}
