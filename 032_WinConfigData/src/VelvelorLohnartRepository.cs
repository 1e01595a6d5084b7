/*
 * Wraps the shared wage-type repository so that callers of IVelvelorLohnartRepository get results
 * or exceptions instead of checking an error string. Each call hands a null ref string to the back
 * end and inspects it afterwards. Only then does it return the back end's value.
 */
using Common.VB.Data.Repositories;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using WinConfig.Core.Contracts.Repositories;
using LohnartEntity = Common.VB.Data.Entities.Lohnart;

namespace WinConfig.Data {
    /// <summary>
    /// Adapts the shared wage-type repository to IVelvelorLohnartRepository, with the same rule: any
    /// non-empty error text becomes an exception.
    /// </summary>
    public class VelvelorLohnartRepository : IVelvelorLohnartRepository {
        private readonly LohnartRepository _repo;

        public VelvelorLohnartRepository(LohnartRepository repo) {
            _repo = repo;
        }

        /// <summary>
        /// Passes through whatever collection the wrapped repository's property returns; nothing is
        /// copied or filtered here.
        /// </summary>
        public ObservableCollection<string> PropertiesFilter => _repo.PropertiesFilter;

        public void Delete(int id) {
            string error = null;
            _repo.Delete(id, ref error);
            if (!string.IsNullOrEmpty(error)) {
                throw new Exception(error);
            }
        }

        public LohnartEntity GetById(int id) {
            string error = null;
            // The contract's id is handed over as the record number. The entity is returned
            // without a null check, so a null result reaches the caller as null.
            var entity = _repo.GetByRecordNr(id, ref error);
            if (!string.IsNullOrEmpty(error)) {
                throw new Exception(error);
            }
            return entity;
        }

        public List<LohnartEntity> GetList() {
            string error = null;
            var list = _repo.GetList(ref error);
            if (!string.IsNullOrEmpty(error)) {
                throw new Exception(error);
            }
            return list;
        }

        public void Insert(LohnartEntity entity) {
            string error = null;
            _repo.Insert(entity, ref error);
            if (!string.IsNullOrEmpty(error)) {
                throw new Exception(error);
            }
        }

        public void Update(LohnartEntity entity) {
            string error = null;
            _repo.Update(entity, ref error);
            if (!string.IsNullOrEmpty(error)) {
                // Insert and Update return nothing, so the exception is the caller's only sign
                // that the back end reported a failure.
                throw new Exception(error);
            }
        }
    }
}
