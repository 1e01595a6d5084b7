/*
 * Database queries for company numbers and their project numbers; four of the five methods return
 * their result paired with an exception value, while GetAdresseKey returns a plain string.
 */
using System;
using System.Collections.Generic;
using System.Threading.Tasks;
using System.Threading.Tasks;
using Calvario.WinMail.Contract;

namespace WinMailPro.Contracts.Services;
public interface IDBService
{

    // Rückgabe Liste aller Firmennummer, Exception
    Task<(List<int>, Exception)> GetAllVelvelorFirmenNrs();

    Task<(List<string>, Exception)> GetAllPrjNrFromFirma(int FirmenNr);

    Task<(string, Exception)> GetProjectOLFolderID(int companyNr, string prjNr);
    Task<string> GetAdresseKey(int firmenNr, string  prNr);


    /// <summary>
    /// Maps an int key to a list of strings; by the method name, a company number to its monitored
    /// project numbers.
    /// </summary>
    Task<(Dictionary<int,List<string>>, Exception)> GetAllMonitoredPrjWithFirmenNr();
}
