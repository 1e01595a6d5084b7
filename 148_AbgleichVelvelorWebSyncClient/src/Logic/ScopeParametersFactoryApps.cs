/*
 * Gives every database kind the same single "Apps" scope, built with the current
 * SetupVersion.Apps(). The company number passed for company databases is ignored.
 */
using AbgleichVelvelor.Shared;

namespace AbgleichVelvelor.WebSyncClient.Logic
{
    public class ScopeParametersFactoryApps : IScopeParametersFactory
    {
        public List<ScopeParameters> CreateVelvelorGlobalScopeParams() =>
            [new ScopeParameters(new ScopeName("Apps", SetupVersion.Apps()))];

        public List<ScopeParameters> CreateVelvelorFirmaScopeParams(int firmenNr) =>
            [new ScopeParameters(new ScopeName("Apps", SetupVersion.Apps()))];

        public List<ScopeParameters> CreateDmsScopeParams() =>
            [new ScopeParameters(new ScopeName("Apps", SetupVersion.Apps()))];
    }
}
