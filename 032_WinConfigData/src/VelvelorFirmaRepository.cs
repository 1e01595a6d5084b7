/*
 * Wraps a shared company repository behind the WinConfig contract. Each call is forwarded to the
 * wrapped repository, and the error string it fills in is checked afterwards. Each method starts
 * with a fresh null error and lets the back end set it. If the text is non-empty, the method
 * throws before returning anything; otherwise results pass through unchanged.
 */
using Common.VB.Data.Entities;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using WinConfig.Core.Contracts.Repositories;

namespace WinConfig.Data {
    /// <summary>
    /// Adapts the shared company repository to IVelvelorFirmaRepository, turning the back end's ref
    /// error string into an exception.
    /// </summary>
    public class VelvelorFirmaRepository : IVelvelorFirmaRepository {
        /// <summary>
        /// The wrapped back-end repository. Every member delegates to it, and none of them checks
        /// it for null.
        /// </summary>
        private readonly Common.VB.Data.Repositories.VelvelorFirmaRepository _repo;

        public VelvelorFirmaRepository(Common.VB.Data.Repositories.VelvelorFirmaRepository repo) {
            _repo = repo;
        }

        public ObservableCollection<string> PropertiesFilter => _repo.PropertiesFilter;

        public void Delete(int id) {
            // This is a fresh local on every call, so an error left over from an earlier call
            // cannot cause a throw here. If the back end never assigns it, it stays null and the
            // call counts as a success.
            string error = null;
            _repo.Delete(id, ref error);
            if (!string.IsNullOrEmpty(error)) {
                throw new Exception(error);
            }
        }

        public VelvelorFirma GetById(int id) {
            string error = null;
            var entity = _repo.GetByRecordNr(id, ref error);
            if (!string.IsNullOrEmpty(error)) {
                throw new Exception(error);
            }
            return entity;
        }

        public List<VelvelorFirma> GetList() {
            string error = null;
            var list = _repo.GetList(ref error);
            if (!string.IsNullOrEmpty(error)) {
                throw new Exception(error);
            }
            return list;
        }

        public void Insert(VelvelorFirma entity) {
            string error = null;
            _repo.Insert(entity, ref error);
            if (!string.IsNullOrEmpty(error)) {
                throw new Exception(error);
            }
        }

        public void Update(VelvelorFirma entity) {
            string error = null;
            _repo.Update(entity, ref error);
            if (!string.IsNullOrEmpty(error)) {
                throw new Exception(error);
            }
        }
    }
}
