/*
 * Contract for starting a folder sync for one company and project, or for all of them, with
 * failures returned as exception values.
 */
using System;
using System.Collections.Generic;
using System.Threading.Tasks;

namespace WinMailPro.Contracts.Services
{
    public interface IDMSSyncService
    {
        Task<System.Exception> StartOLFolderSync(int firmenNummer, string prjNr);
        Task<List<System.Exception>> SyncAllOLUeberwachungsOrdner();

    }
}
