/*
 * Declares list, by-id read, insert, update and delete of VelvelorFirma records keyed by an int
 * id, plus an observable string collection named PropertiesFilter.
 */
using System.Collections.Generic;
using System.Collections.ObjectModel;
using Common.VB.Data.Entities;

namespace WinConfig.Core.Contracts.Repositories {
    /// <summary>
    /// Companies (Velvelor_Firma) for WinConfig; errors are thrown.
    /// </summary>
    public interface IVelvelorFirmaRepository {
        ObservableCollection<string> PropertiesFilter { get; }

        void Delete(int id);

        VelvelorFirma GetById(int id);

        List<VelvelorFirma> GetList();

        void Insert(VelvelorFirma entity);

        void Update(VelvelorFirma entity);
    }
}
