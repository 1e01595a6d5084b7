/*
 * Wraps the shared transmission-settings repository behind IVelvelorTransmitRepository. Besides
 * the record-number calls, it exposes a parameterless Get that returns one entity. Each method
 * clears a local error string and passes it by ref to the back end. It throws before returning
 * when that string comes back non-empty.
 */
using Common.VB.Data.Entities;
using Common.VB.Data.Repositories;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using WinConfig.Core.Contracts.Repositories;

namespace WinConfig.Data {
    /// <summary>
    /// Adapts the shared transmission-settings repository to IVelvelorTransmitRepository. The back
    /// end's error text is raised as an exception.
    /// </summary>
    public class VelvelorTransmitRepository : IVelvelorTransmitRepository {
        private readonly Common.VB.Data.Repositories.VelvelorTransmitRepository _repo;

        public VelvelorTransmitRepository(Common.VB.Data.Repositories.VelvelorTransmitRepository repo) {
            _repo = repo;
        }

        public ObservableCollection<string> PropertiesFilter => _repo.PropertiesFilter;

        public void Delete(int id) {
            string error = null;
            _repo.Delete(id, ref error);
            if (!string.IsNullOrEmpty(error)) {
                throw new Exception(error);
            }
        }

        public VelvelorTransmit GetById(int id) {
            string error = null;
            var entity = _repo.GetByRecordNr(id, ref error);
            if (!string.IsNullOrEmpty(error)) {
                throw new Exception(error);
            }
            return entity;
        }

        public List<VelvelorTransmit> GetList() {
            string error = null;
            // On an error, the list reference is discarded rather than returned, even if the back
            // end filled it.
            var list = _repo.GetList(ref error);
            if (!string.IsNullOrEmpty(error)) {
                throw new Exception(error);
            }
            return list;
        }

        public void Insert(VelvelorTransmit entity) {
            string error = null;
            _repo.Insert(entity, ref error);
            if (!string.IsNullOrEmpty(error)) {
                throw new Exception(error);
            }
        }

        public void Update(VelvelorTransmit entity) {
            string error = null;
            _repo.Update(entity, ref error);
            if (!string.IsNullOrEmpty(error)) {
                throw new Exception(error);
            }
        }

        /// <summary>
        /// This takes no id, so the wrapped repository's Get alone decides which entity comes back.
        /// A null result is passed on unchanged.
        /// </summary>
        public VelvelorTransmit Get() {
            string error = null;
            var entity = _repo.Get(ref error);
            // This check runs before the return, so on a failure the caller never receives the
            // value the back end produced. Empty text counts as success, the same as null.
            if (!string.IsNullOrEmpty(error)) {
                throw new Exception(error);
            }
            return entity;
        }
    }
}
