using System.Collections.Generic;
using System.Collections.ObjectModel;
using Common.VB.Data.Entities;

namespace WinConfig.Core.Contracts.Repositories {
    /// <summary>
    /// Wage types (Nachka_Lohnarten of the current company) for WinConfig; errors are thrown.
    /// </summary>
    public interface IVelvelorLohnartRepository {
        ObservableCollection<string> PropertiesFilter { get; }

        void Delete(int id);

        Lohnart GetById(int id);

        List<Lohnart> GetList();

        void Insert(Lohnart entity);

        void Update(Lohnart entity);
    }
}
