/*
 * Wraps the shared employee repository behind IVelvelorMitarbeiterRepository and adds a lookup by
 * number to the usual record-number calls. Every method follows the same order: clear a local
 * error string and pass it by ref to the back end. If it comes back non-empty, throw a plain
 * Exception carrying that text; otherwise return the result.
 */
using Common.VB.Data.Repositories;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using WinConfig.Core.Contracts.Repositories;
using MitarbeiterEntity = Common.VB.Data.Entities.Mitarbeiter;

namespace WinConfig.Data {
    /// <summary>
    /// Adapts the shared employee repository to IVelvelorMitarbeiterRepository. Every method throws
    /// when the back end sets a non-empty error message.
    /// </summary>
    public class VelvelorMitarbeiterRepository : IVelvelorMitarbeiterRepository {
        private readonly Common.VB.Data.Repositories.VelvelorMitarbeiterRepository _repo;

        public VelvelorMitarbeiterRepository(Common.VB.Data.Repositories.VelvelorMitarbeiterRepository repo) {
            _repo = repo;
        }

        public ObservableCollection<string> PropertiesFilter => _repo.PropertiesFilter;

        public void Delete(int id) {
            string error = null;
            _repo.Delete(id, ref error);
            // The thrown type is System.Exception, with the back end's text as its message and no
            // inner exception, so callers can only tell failures apart by that text. For example,
            // an error set to "" lets Delete return normally, while any non-empty text aborts it.
            if (!string.IsNullOrEmpty(error)) {
                throw new Exception(error);
            }
        }

        public MitarbeiterEntity GetById(int id) {
            string error = null;
            var entity = _repo.GetByRecordNr(id, ref error);
            if (!string.IsNullOrEmpty(error)) {
                throw new Exception(error);
            }
            return entity;
        }

        public List<MitarbeiterEntity> GetList() {
            string error = null;
            var list = _repo.GetList(ref error);
            if (!string.IsNullOrEmpty(error)) {
                throw new Exception(error);
            }
            return list;
        }

        public void Insert(MitarbeiterEntity entity) {
            string error = null;
            _repo.Insert(entity, ref error);
            if (!string.IsNullOrEmpty(error)) {
                throw new Exception(error);
            }
        }

        public void Update(MitarbeiterEntity entity) {
            string error = null;
            _repo.Update(entity, ref error);
            if (!string.IsNullOrEmpty(error)) {
                throw new Exception(error);
            }
        }

        public MitarbeiterEntity GetByNummer(string nummer) {
            string error = null;
            // The number string is forwarded as given, including null or empty values; no format
            // check happens here.
            var entity = _repo.GetByNummer(nummer, ref error);
            if (!string.IsNullOrEmpty(error)) {
                throw new Exception(error);
            }
            return entity;
        }
    }
}
