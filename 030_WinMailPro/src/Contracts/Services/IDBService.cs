/*
 * Declares the database operations used by the models and views. DBService implements each one by
 * running a stored procedure in the _WinMailPro schema on a newly created context.
 */
using Calvario.WinMail.Database.Properties;
using Microsoft.EntityFrameworkCore;
using System;
using System.Collections.Generic;
using System.Data.Common;
using WinMailPro.Data.Entities.VelvelorGlobal;
using WinMailPro.Models;

namespace WinMailPro.Contracts.Services
{
    public interface IDBService
    {
        List<Models.BestellDetails> GetFirmNr(int tan, string mailId);
        void SetLookBackPeriodInDb(int weeks);

        List<BestellungenAuto> GetOrdersInLastWeeks(AuftragsuebersichtModel auftragsuebersicht);

        (List<Models.BestellDetailsFromUser>, int) GetOrderInfoFromUser(Models.OrderMetaData orderMetaData);

        List<K_Konfstr> GetAllAccountConfigs();

        void UpdateBestellid(int tan, string mailId, DateTime date, long bestellIDCountValue);

        List<B_BestellNr> SearchInvoiceNumber(string searchPred, int yearPred);

        void UpdateKundeUsingMailDetect(int fiNr, int tan, string mailId);

        List<BestellungenAuto> UpdateBATableHead(Models.BATableHead bATableHead);

        /// <summary>
        /// Each element is an object with accountName and balance members.
        /// </summary>
        List<dynamic> GetAccountBalance();
        
        List<Artikel> GetAllArtikel();
        
        List<K_Sprach> GetAllSprachen();
        
        List<K_Konfstr> GetCompanyInfo();

        /// <summary>
        /// Returns null when the procedure yields no row.
        /// </summary>
        OrderStatusModel ReloadOrderStatus(int tan, string mailId, OrderConfig orderConfig);
    }
}
