/*
 * Builds the lists of sync scope parameters for a client, each list starting with the
 * unparameterised global Velvelor scope at the current setup version. For a company number, the
 * local data service is asked which of the Nachka, Projek and Repara sync types apply. Projek
 * additionally contributes one PrjPos scope per synchronised project number, each carrying that
 * number as its PrjNr parameter. The global and DMS variants return only the single global scope.
 */
using AbgleichVelvelor.Data;
using AbgleichVelvelor.Shared;
using Dotmim.Sync;
using System.Collections.Generic;

namespace AbgleichVelvelor.WebSyncClient.Logic
{
    public interface IScopeParametersFactory
    {
        List<ScopeParameters> CreateVelvelorGlobalScopeParams();

        List<ScopeParameters> CreateVelvelorFirmaScopeParams(int firmenNr);

        List<ScopeParameters> CreateDmsScopeParams();
    }

    public class ScopeParametersFactoryVelvelor : IScopeParametersFactory
    {
        private readonly LocalDataServiceVelvelor _localDataService;

        /// <summary>
        /// Takes the concrete Velvelor service because the view and project lookups used below are
        /// called on that type.
        /// </summary>
        public ScopeParametersFactoryVelvelor(LocalDataServiceVelvelor localDataService)
        {
            _localDataService = localDataService;
        }

        /// <summary>
        /// Returns only the global Velvelor scope.
        /// </summary>
        public List<ScopeParameters> CreateVelvelorGlobalScopeParams()
        {
            var scopeParameters = new List<ScopeParameters>
            {
                new ScopeParameters(new ScopeName(DbName.Velvelor, SetupVersion.Velvelor()))
            };

            return scopeParameters;
        }

        /// <summary>
        /// Result order is global, Nachka, Projek, that type's PrjPos scopes, then Repara. For
        /// example, firm 5 where only Projek matches and projects 10 and 11 are synchronised yields
        /// four entries: global, Projek, PrjPos(10) and PrjPos(11).
        /// </summary>
        public List<ScopeParameters> CreateVelvelorFirmaScopeParams(int firmenNr)
        {
            var scopeParameters = new List<ScopeParameters>
            {
                new ScopeParameters(new ScopeName(DbName.Velvelor, SetupVersion.Velvelor()))
            };

            var firmenNrNachka = _localDataService.GetFirmenNrFromView(firmenNr, SyncType.Nachka);
            // A sync type is added only when the view lookup returns exactly the requested company
            // number; any other value skips that type.
            if (firmenNr == firmenNrNachka)
            {
                var nachkaScopeIdentifier = new ScopeName(DbName.Velvelor, SetupVersion.Velvelor(), SyncType.Nachka);
                scopeParameters.Add(new ScopeParameters(nachkaScopeIdentifier));
            }

            var firmenNrProject = _localDataService.GetFirmenNrFromView(firmenNr, SyncType.Projek);
            if (firmenNr == firmenNrProject)
            {
                var projectScopeIdentifier = new ScopeName(DbName.Velvelor, SetupVersion.Velvelor(), SyncType.Projek);
                scopeParameters.Add(new ScopeParameters(projectScopeIdentifier));

                // Project numbers are fetched only inside the Projek branch, so a PrjPos scope
                // never appears without its Projek scope; an empty result adds no PrjPos entries.
                var prjNrs = _localDataService.GetPrjNrsOfSynchronizedPrjPos(firmenNr);

                var prjPosScopeIdentifiers = new List<ScopeParameters>();
                foreach (var prjNr in prjNrs)
                {
                    // Every entry shares the same PrjPos scope name and differs only in its PrjNr
                    // parameter value.
                    prjPosScopeIdentifiers.Add(
                        new ScopeParameters(new ScopeName(DbName.Velvelor, SetupVersion.Velvelor(), SyncType.PrjPos), new SyncParameters( ("PrjNr", prjNr))));
                }

                scopeParameters.AddRange(prjPosScopeIdentifiers);
            }

            var firmenNrRepara = _localDataService.GetFirmenNrFromView(firmenNr, SyncType.Repara);
            if (firmenNr == firmenNrRepara)
            {
                var reparaScopeIdentifier = new ScopeName(DbName.Velvelor, SetupVersion.Velvelor(), SyncType.Repara);
                scopeParameters.Add(new ScopeParameters(reparaScopeIdentifier));
            }

            return scopeParameters;
        }

        /// <summary>
        /// Returns the same single global Velvelor scope as the global variant.
        /// </summary>
        public List<ScopeParameters> CreateDmsScopeParams()
        {
            // Content matches CreateVelvelorGlobalScopeParams; a new list is built on each call,
            // so one caller's changes do not reach another.
            var scopeParameters = new List<ScopeParameters>
            {
                new ScopeParameters(new ScopeName(DbName.Velvelor, SetupVersion.Velvelor()))
            };

            return scopeParameters;
        }
    }
}
