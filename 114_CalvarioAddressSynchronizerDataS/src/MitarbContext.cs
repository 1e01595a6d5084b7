/*
 * Reads employee master data from the prefixed SMitarb_Stammdaten table and maps each row changed
 * since the given timestamp to a Contact<Int32>. GetModifiedSince wraps
 * GetMitarbeiterAdressenAsContacts and pairs its result with the current time. The mapping uses
 * ChangePhone and the company number and Outlook prefix stored in BaseContext.
 */
using Microsoft.EntityFrameworkCore;
using NLog;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Calvario.AddressSynchronizer.DataSource.MsSqlDb
{
    public class MitarbContext : BaseContext
    {
        private static readonly Logger Logger = LogManager.GetCurrentClassLogger();

        public MitarbContext(string connectionString, string tablePrefix = "", string outlookPrefix = null, string companyNumber = null) : base(connectionString, tablePrefix, outlookPrefix, companyNumber)
        {
        }

        public DbSet<Mitarb_Stammdaten> Mitarb_Stammdaten { get; set; }

        protected override void OnModelCreating(ModelBuilder modelBuilder)
        {
            // E.g. prefix "X_" maps to the table "X_SMitarb_Stammdaten".
            modelBuilder.Entity<Mitarb_Stammdaten>().ToTable($"{tablePrefix}SMitarb_Stammdaten");
            base.OnModelCreating(modelBuilder);
        }

        public override (IEnumerable<Contact<Int32>>, DateTime) GetModifiedSince(DateTime lastTimeStamp, string Category)
        {
            try
            {
                // The returned sequence is lazy, so the database read happens when the caller
                // enumerates it, after this time has been taken and outside this try block.
                return (GetMitarbeiterAdressenAsContacts(lastTimeStamp), DateTime.Now);
            }
            catch (Exception ex)
            {
                Logger.Error(ex, "GetModifiedSince");
                return (null, DateTime.Now);
            }
        }

        private IEnumerable<Contact<Int32>> GetMitarbeiterAdressenAsContacts(DateTime lastTimeStamp)
        {
            try
            {
                // The change filter sits before AsEnumerable, so Entity Framework sends it to the
                // database; AsNoTracking keeps the read rows out of the change tracker.
                var query = this.Mitarb_Stammdaten.AsNoTracking().Where(mit => mit.GeaendertWann >= lastTimeStamp).AsEnumerable();

                // Each row becomes one contact keyed by RecordNr, which also fills customerID and
                // user3. Name1 is split at its last space: "Hans Peter Meier" gives lastName
                // "Meier" and firstName "Hans Peter " with its trailing space. A name without a
                // space goes wholly to lastName, and a null Name1 throws during enumeration.
                return query.Select((mit) =>
                {
                    // Business and home fields share their sources: Telefon1 and Telefax fill
                    // both, and the home street adds Name4 to the business street lines.
                    return new Contact<Int32>
                    {
                        key = mit.RecordNr,
                        customerID = mit.RecordNr.ToString(),
                        lastName = mit.Name1.Substring(mit.Name1.LastIndexOf(' ') + 1),
                        firstName = mit.Name1.Substring(0, mit.Name1.Length - mit.Name1.Substring(mit.Name1.LastIndexOf(' ') + 1).Length),
                        title = mit.AdressAnrede,
                        assistantName = mit.BriefAnsprech,
                        businessTelephoneNumber = ChangePhone(mit.Telefon1),
                        business2TelephoneNumber = ChangePhone(mit.Telefon2),
                        mobileTelephoneNumber = ChangePhone(mit.Mobil1),
                        businessFaxNumber = ChangePhone(mit.Telefax),
                        body = mit.NotizenPerson,
                        organizationalIDNumber = mit.Personalnummer,
                        businessAddressStreet = String.Join(Environment.NewLine, (new string[] { mit.Name2, mit.Name3, mit.Strasse }).Where(str => !string.IsNullOrEmpty(str))),
                        businessAddressCity = mit.Ort,
                        businessAddressState = mit.NKZ,
                        businessAddressPostalCode = String.IsNullOrEmpty(mit.Postfach) ? mit.PLZ1 : mit.PLZ2,
                        businessAddressPostOfficeBox = mit.Postfach,
                        email1Address = mit.eMail1,
                        user1 = this.companyNumber,
                        user2 = this.outlookPrefix,
                        user3 = mit.RecordNr.ToString(),
                        categories = "",
                        radioTelephoneNumber = this.outlookPrefix,             // Farbsortierung auf Kontaktkarte
                        pagerNumber = "",
                        homeAddressStreet = String.Join(Environment.NewLine, (new string[] { mit.Name2, mit.Name3, mit.Name4, mit.Strasse }).Where(str => !string.IsNullOrEmpty(str))),
                        homeAddressCity = mit.Ort,
                        homeAddressState = mit.NKZ,
                        homeTelephoneNumber = ChangePhone(mit.Telefon1),
                        homeFaxNumber = ChangePhone(mit.Telefax),
                        email2Address = mit.eMail2,
                        birthday = mit.Geburtstag
                    };

                });
            }
            catch (Exception ex)
            {
                Logger.Error(ex, "GetMitarbeiterAdressenAsContacts");
                return null;
            }
        }
    }
}
