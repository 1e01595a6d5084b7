/*
 * Declares int-keyed read, insert, update and delete of Mitarbeiter records, a full list, an
 * observable string collection PropertiesFilter, and GetByNummer, which looks a record up by
 * string instead.
 */
using System.Collections.Generic;
using System.Collections.ObjectModel;
using Common.VB.Data.Entities;

namespace WinConfig.Core.Contracts.Repositories {
    /// <summary>
    /// Employees (Velvelor_Mitarbeiter) for WinConfig; errors are thrown.
    /// </summary>
    public interface IVelvelorMitarbeiterRepository {
        ObservableCollection<string> PropertiesFilter { get; }

        void Delete(int id);

        Mitarbeiter GetById(int id);

        List<Mitarbeiter> GetList();

        void Insert(Mitarbeiter entity);

        void Update(Mitarbeiter entity);

        Mitarbeiter GetByNummer(string nummer);
    }
}
