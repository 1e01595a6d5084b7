/*
 * Declares int-keyed read, insert, update and delete of VelvelorTransmit records, a full list, an
 * observable PropertiesFilter string collection, and a parameterless Get that returns one record
 * without an id.
 */
using System.Collections.Generic;
using System.Collections.ObjectModel;
using Common.VB.Data.Entities;

namespace WinConfig.Core.Contracts.Repositories {
    /// <summary>
    /// Transmission record (Velvelor_Transmit) for WinConfig; errors are thrown.
    /// </summary>
    public interface IVelvelorTransmitRepository {
        ObservableCollection<string> PropertiesFilter { get; }

        void Delete(int id);

        VelvelorTransmit GetById(int id);

        List<VelvelorTransmit> GetList();

        void Insert(VelvelorTransmit entity);

        void Update(VelvelorTransmit entity);

        VelvelorTransmit Get();
    }
}
