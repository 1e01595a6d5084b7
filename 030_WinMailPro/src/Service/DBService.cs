/*
 * Implements IDBService with one stored procedure call per method. Each method creates its own
 * DbContext from the factory and disposes it when the method ends. Values inserted into the
 * interpolated SQL become parameters, except in SetLookBackPeriodInDb. Some methods log exceptions
 * and return an empty list, while the others let exceptions reach the caller.
 */
using CommunityToolkit.Mvvm.ComponentModel;
using Microsoft.EntityFrameworkCore;
using Microsoft.Extensions.Logging;
using Microsoft.Win32;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Security.Principal;
using WinMailPro.Contracts.Services;
using WinMailPro.Data.Entities.VelvelorGlobal;
using WinMailPro.Models;
using static System.Runtime.InteropServices.JavaScript.JSType;

namespace WinMailPro.Service
{
    public class DBService : ObservableObject, IDBService
    {
        /// <summary>
        /// The factory is a singleton, so this service can be a singleton too without holding a
        /// long-lived context.
        /// </summary>
        private readonly IDbContextFactory<DBContextVelvelorGlobal> _dbContextFactory;
        private readonly ILogger<DBService> _logger;

        public DBService(IDbContextFactory<DBContextVelvelorGlobal> dbContextFactory, ILogger<DBService> logger)
        { 
            _dbContextFactory = dbContextFactory;
            _logger = logger;
        }
        /// <summary>
        /// fetch "Firmnr" as string form users database
        /// </summary>
        /// <param name="tan"></param>
        /// <param name="mailId"></param>
        public List<BestellDetails> GetFirmNr(int tan, string mailId)
        {
            var result = new List<BestellDetails>();

            using var context = _dbContextFactory.CreateDbContext();
            // SqlQuery with an interpolated string turns tan and mailId into DbParameters rather
            // than SQL text. The parameters are positional, so their order must match the
            // procedure.
            result = context.Database.SqlQuery<BestellDetails>($"EXEC _WinMailPro.GetBestellDetails {tan}, {mailId}").ToList();

            if (result.Count == 0)
            {
                _logger.LogInformation($"No data for: Tan: {tan}, MailId: {mailId}");
            }

            return result;
        }

        /// <summary>
        /// returns default configs for an datasource
        /// </summary>
        /// <returns></returns>
        public List<K_Konfstr> GetAllAccountConfigs()
        {
            using var context = _dbContextFactory.CreateDbContext();
            // No catch here, so connection or procedure errors reach the caller.
            var result = context.Database.SqlQuery<K_Konfstr>($"EXEC _WinMailPro.GetConfigs").ToList();
            return result;
        }
        
        /// <summary>
        /// returns all already existing bestellungenauto entries of the selected number of weeks
        /// </summary>
        /// <param name="auftragsuebersicht"></param>
        /// <returns></returns>
        public List<BestellungenAuto> GetOrdersInLastWeeks(AuftragsuebersichtModel auftragsuebersicht)
        {
            List<BestellungenAuto> result = new List<BestellungenAuto>();
            try 
            {
                using var context = _dbContextFactory.CreateDbContext();
                // On failure the error is logged and the empty list is returned, so callers cannot
                // tell an error from a period with no orders.
                result = context.Database.SqlQuery<BestellungenAuto>($"EXEC _WinMailPro.GetOrdersInLastWeeks {auftragsuebersicht.LookBackPeriodInWeeks}").ToList();
            }
            catch (Exception ex)
            { 
                _logger.LogError(ex, "Fehler bei der Anzeige der Auftragsübersicht");
            }
            
            return result;
        }

        public List<BestellungenAuto> UpdateBATableHead(BATableHead bATableHead)
        {
            // This list is never filled, so the method always returns an empty list; it only runs
            // the update.
            List<BestellungenAuto> result = new List<BestellungenAuto>();
            try
            {          
                using var context = _dbContextFactory.CreateDbContext();
                // The five values are passed positionally, in the order the procedure declares its
                // parameters.
                context.Database.ExecuteSqlInterpolated($"EXEC _WinMailPro.UpdateBATableHead {bATableHead.ZValue}, {bATableHead.Name1}, {bATableHead.TFirmenNr}, {bATableHead.Status}, {bATableHead.Disabled}");
            }

            catch (Exception ex)
            {
                _logger.LogError(ex, "Fehler bei der Anzeige der Auftragsübersicht");
            }

            return result;
        }

        /// <summary>
        /// since auftragsautomatisierte orders can be mapped via AS400 Bestellid, we need to update bestellid to confirm corretc
        /// mapping. i now use IDDOK
        /// </summary>
        /// <param name="mailId"></param>
        /// <param name="tan"></param>
        /// <param name="bestellIDCountValue"></param>
        public void UpdateBestellid(int tan, string mailId, DateTime date, long bestellIDCountValue)
        {
            using var context = _dbContextFactory.CreateDbContext();
            // No catch here, so a failed update throws to the caller.
            context.Database.ExecuteSqlInterpolated($"EXEC _WinMailPro.UpdateBestellId {tan}, {mailId}, {date}, {bestellIDCountValue}");
        }

        public List<B_BestellNr> SearchInvoiceNumber(string searchPred, int yearPred)
        {
            List<B_BestellNr> result = new List<B_BestellNr>();

            try
            {
                using var context = _dbContextFactory.CreateDbContext();
                // Named parameters bind by name, so their order here does not have to match the
                // procedure.
                result = context.Database.SqlQuery<B_BestellNr>($"EXEC _WinMailPro.SearchInvoiceNumber @searchPred = {searchPred}, @yearPred = {yearPred}").ToList();
            }
            catch (Exception ex)
            {
                _logger.LogError(ex, "Fehler bei der Anzeige der Auftragsübersicht");
            }

            return result;
        }

        /// <summary>
        /// change b_bestellnr.kunde to right user, if he has chosen one in mail detect
        /// </summary>
        /// <param name="fiNr"></param>
        /// <param name="tan"></param>
        /// <param name="mailId"></param>
        public void UpdateKundeUsingMailDetect(int fiNr, int tan, string mailId)
        {
            using var context = _dbContextFactory.CreateDbContext();
            context.Database.ExecuteSqlInterpolated($"EXEC [_WinMailPro].[UpdateKunde] {fiNr}, {tan}, {mailId}");
        }

        /// <summary>
        /// time period selection between today and x weeks for auto bestellung automatisierung menu (MONI/MUD)
        /// </summary>
        /// <param name="weeks"></param>
        public void SetLookBackPeriodInDb(int weeks)
        {
            using var context = _dbContextFactory.CreateDbContext();
            // ExecuteSqlRaw receives text that is already formatted, so weeks is embedded as a
            // literal instead of a parameter. For example, 4 becomes "EXEC
            // _WinMailPro.SetLookBackPeriodInDb 4".
            context.Database.ExecuteSqlRaw($"EXEC {"_WinMailPro.SetLookBackPeriodInDb"} {weeks}");
        }

        /// <summary>
        /// get all bestelldetails in regards to extisting bestellid and sortier, also including all kinds of lookups for order and corporate infos
        /// </summary>
        /// <param name="orderMeta"></param>
        /// <returns></returns>
        public (List<BestellDetailsFromUser>, int) GetOrderInfoFromUser(OrderMetaData orderMeta)
        {
            int tan;
            // A Tan that cannot be parsed leaves tan at 0, and 0 is passed to the procedure. For
            // example, "123" gives 123 and "abc" gives 0. The parsed value is returned so that
            // callers see what was used.
            int.TryParse(orderMeta.Tan, out tan);

            List<BestellDetailsFromUser> result = new List<BestellDetailsFromUser>();

                try
                {
                    using var context = _dbContextFactory.CreateDbContext();
                    result = context.Database.SqlQuery<BestellDetailsFromUser>($"EXEC _WinMailPro.GetOrderInfoFromUser {tan}, {orderMeta.MailId}, {orderMeta.SortierNr}, {orderMeta.IDDOK}, {orderMeta.KuerzelBestellung}").ToList();
                }
                catch (Exception ex)
                {
                    // Only the exception message is logged, and the empty list is returned.
                    _logger.LogError($"Id: {orderMeta.MailId} Sortier: {orderMeta.SortierNr} ID: {orderMeta.IDDOK}, no order found for: {ex.Message}");
                }
            return (result, tan);

        }

        /// <summary>
        /// get the balances of the accounts
        /// </summary>
        /// <returns></returns>
        public List<dynamic> GetAccountBalance() 
        {            
            List<Balance> result = new List<Balance>();
            List<dynamic> response = new List<dynamic>();
            using var context = _dbContextFactory.CreateDbContext();
            result = context.Database.SqlQuery<Balance>($"EXEC _WinMailPro.GetAccountBalance").ToList();
            foreach (Balance item in result) 
            {
                // Anonymous types are internal to this assembly, so dynamic access to accountName
                // and balance works only from code in this assembly.
                dynamic data = new
                {
                    accountName = item.Kontotitel,
                    balance = item.Kontostand
                };
                response.Add(data);
            }

            return response;
        }

        public List<Artikel> GetAllArtikel()
        {
            List<Artikel> result = new List<Artikel>();

            using var context = _dbContextFactory.CreateDbContext();
            result = context.Database.SqlQuery<Artikel>($"EXEC _WinMailPro.GetAllArtikel").ToList();
            return result;
        }
        
        public List<K_Sprach> GetAllSprachen()
        {
            List<K_Sprach> result = new List<K_Sprach>();

            using var context = _dbContextFactory.CreateDbContext();
            result = context.Database.SqlQuery<K_Sprach>($"EXEC _WinMailPro.GetAllSprachen").ToList();
            return result;
        }

        public List<K_Konfstr> GetCompanyInfo()
        {
            List<K_Konfstr> result = new List<K_Konfstr>();

            using var context = _dbContextFactory.CreateDbContext();
            result = context.Database.SqlQuery<K_Konfstr>($"EXEC _WinMailPro.GetCompanyInfo").ToList();
            return result;
        }
        
        public OrderStatusModel ReloadOrderStatus(int tan, string mailId, OrderConfig orderConfig)
        {
            List<OrderStatusModel> result = new List<OrderStatusModel>();
            // With no OrderConfig, both unit values are -1, and -1 is passed to the procedure.
            int tanUnit = orderConfig != null ? orderConfig.AAUESystemString.strTeilnehmerid : -1;
            int pidUnit = orderConfig != null ? orderConfig.AAUESystemString.strPIDnr : -1;
            try
            {
                using var context = _dbContextFactory.CreateDbContext();
                result = context.Database.SqlQuery<OrderStatusModel>($"EXEC _WinMailPro.ReloadOrderStatus {tan}, {mailId}, {tanUnit}, {pidUnit}").ToList();
            }
            catch (Exception ex)
            {
                _logger.LogError($"Fehler bei der Wiederholung der Anfrage bzw. des Status: {ex.Message}");
            }

            if (result.Count == 0)
            {
                _logger.LogInformation($"Keine Daten vorhanden für Status: Tan: {tan}, MailId: {mailId}");
            }
            // Returns null when there are no rows or the query failed. When there are several
            // rows, only the first is used.
            return result.FirstOrDefault();
        }
    }
}
