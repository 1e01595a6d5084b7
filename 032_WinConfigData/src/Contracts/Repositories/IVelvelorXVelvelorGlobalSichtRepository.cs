/*
 * Declares list, by-id read, insert, update and delete of XVelvelorGlobalSicht records keyed by an
 * int id, plus an observable string collection named PropertiesFilter, with no lookup beyond the
 * id.
 */
using System.Collections.Generic;
using System.Collections.ObjectModel;
using Common.VB.Data.Entities;

namespace WinConfig.Core.Contracts.Repositories {
    /// <summary>
    /// Global company views (XVELVELORGlobal_Sichten) for WinConfig; errors are thrown.
    /// </summary>
    public interface IVelvelorXVelvelorGlobalSichtRepository {
        ObservableCollection<string> PropertiesFilter { get; }

        void Delete(int id);

        XVelvelorGlobalSicht GetById(int id);

        List<XVelvelorGlobalSicht> GetList();

        void Insert(XVelvelorGlobalSicht entity);

        void Update(XVelvelorGlobalSicht entity);
    }
}
