/*
 * Wraps the shared global-view repository behind IVelvelorXVelvelorGlobalSichtRepository so that
 * failures reach callers as exceptions. Every member forwards to the wrapped instance. The data
 * methods pass it a null error string by ref and raise an Exception with its text when it comes
 * back non-empty. They return results only when the string stays null or empty.
 */
using Common.VB.Data.Entities;
using Common.VB.Data.Repositories;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using WinConfig.Core.Contracts.Repositories;

namespace WinConfig.Data {
    /// <summary>
    /// Adapts the shared global-view repository to IVelvelorXVelvelorGlobalSichtRepository. Any
    /// non-empty error text from the back end becomes an exception.
    /// </summary>
    public class VelvelorXVelvelorGlobalSichtRepository : IVelvelorXVelvelorGlobalSichtRepository {
        /// <summary>
        /// Set once in the constructor and never replaced, so all calls on one wrapper go to the
        /// same back-end instance.
        /// </summary>
        private readonly XVelvelorGlobalSichtRepository _repo;

        public VelvelorXVelvelorGlobalSichtRepository(XVelvelorGlobalSichtRepository repo) {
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

        public XVelvelorGlobalSicht GetById(int id) {
            string error = null;
            // The id is passed on as the record number, and the caller receives whatever entity
            // the back end returns when no error text is set.
            var entity = _repo.GetByRecordNr(id, ref error);
            if (!string.IsNullOrEmpty(error)) {
                throw new Exception(error);
            }
            return entity;
        }

        public List<XVelvelorGlobalSicht> GetList() {
            string error = null;
            var list = _repo.GetList(ref error);
            if (!string.IsNullOrEmpty(error)) {
                throw new Exception(error);
            }
            return list;
        }

        public void Insert(XVelvelorGlobalSicht entity) {
            string error = null;
            _repo.Insert(entity, ref error);
            if (!string.IsNullOrEmpty(error)) {
                throw new Exception(error);
            }
        }

        public void Update(XVelvelorGlobalSicht entity) {
            string error = null;
            _repo.Update(entity, ref error);
            if (!string.IsNullOrEmpty(error)) {
                throw new Exception(error);
            }
        }
    }
}
