/*
 * Reads customer addresses and their contact persons from two SQL Server tables whose names carry
 * a configurable prefix, and turns them into Contact<Int32> records for synchronisation.
 * GetModifiedSince runs two raw SQL reads. One yields a contact per address row. The other joins
 * contact persons to addresses on KundenNr and yields a contact per pair. Both results are
 * filtered in memory by the address's GeändertWann day and mapped through
 * CreateContactFromAdrAndAsp, which uses ChangePhone and the prefix, company number and Outlook
 * prefix kept by BaseContext; Adressen and Ansprechpartner are the row types for the two tables.
 */
using Microsoft.EntityFrameworkCore;
using NLog;
using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;
using System.Linq;

namespace Calvario.AddressSynchronizer.DataSource.MsSqlDb
{
    /// <summary>
    /// Address data source; the constructor arguments are stored by BaseContext and reused when
    /// contacts are built.
    /// </summary>
    public class AdressContext : BaseContext
    {
        private static readonly Logger Logger = LogManager.GetCurrentClassLogger();

        /// <summary>
        /// Holds the same prefix as the base field tablePrefix; the raw SQL below reads this one,
        /// while the table mapping reads the base one.
        /// </summary>
        private string TablePrefix = "";

        public AdressContext(string connectionString, string tablePrefix = "", string outlookPrefix = null, string companyNumber = null) : base(connectionString, tablePrefix, outlookPrefix, companyNumber)
        {
            this.TablePrefix = tablePrefix;
        }

        protected override void OnConfiguring(DbContextOptionsBuilder optionsBuilder)
        {
            optionsBuilder.UseSqlServer(connectionString);
            base.OnConfiguring(optionsBuilder);
        }

        public DbSet<Adressen> Adressen { get; set; }
        public DbSet<Ansprechpartner> Ansprechpartner { get; set; }

        protected override void OnModelCreating(ModelBuilder modelBuilder)
        {
            // Maps each entity to its prefixed table, e.g. prefix "X_" gives "X_Adressen" and
            // "X_Ansprechpartner".
            modelBuilder.Entity<Adressen>().ToTable($"{tablePrefix}Adressen");
            modelBuilder.Entity<Ansprechpartner>().ToTable($"{tablePrefix}Ansprechpartner");
            base.OnModelCreating(modelBuilder);
        }

        /// <summary>
        /// Returns the changed contacts plus the time of the read, or null contacts with the
        /// current time if anything throws.
        /// </summary>
        public override (IEnumerable<Contact<Int32>>, DateTime) GetModifiedSince(DateTime lastTimeStamp, string Category)
        {
            try
            {
                // DateTime.MinValue marks a first run, in which every row passes the change-date
                // filter.
                var isFirstRun = lastTimeStamp == DateTime.MinValue;

                // ToList loads every address row before the Where, because the date filter parses
                // a text column with ParseExact in memory. A GeändertWann on the same calendar day
                // as lastTimeStamp passes, since only the day is compared. An empty value is
                // skipped on later runs, and a value not in dd.MM.yyyy format throws and ends in
                // the catch below.
                var address = this.Adressen
                                      .FromSqlRaw($"Select RecordNr, KundenNr, AdressAnrede, BriefAnsprech, Name1, Name2, Name3, Name4, Straße, Postfach, NKZ, PLZ1, Ort, PLZ2,  Telefon1,Telefon2,  Telefax, Branche, Notizen, AnzahlBaustellen ,AngelegtWann, GeändertWann, AngelegtWer,GeändertWer,EigenKundenNr,DatanormKZ, eMail ,Homepage,SAPKundenNr,  UStID,Stadtteil,Mobil1, Mobil2, NotizenRTF,BildArchivDMSGUID, LeitwegID  from {TablePrefix}Adressen")
                                      .ToList()
                                      .Where(adr => isFirstRun || (!String.IsNullOrEmpty(adr.GeändertWann) && DateTime.ParseExact(adr.GeändertWann, "dd.MM.yyyy", null) >= lastTimeStamp.Date))
                                      .Select(adr => CreateContactFromAdrAndAsp(adr, null, Category));

                // Only contact persons with at least one non-empty phone, fax, car phone, email or
                // name are read; Len of an empty string is 0, so empty values count like NULL.
                var queryableAnspechpartner = this.Ansprechpartner.FromSqlRaw($"Select * from {TablePrefix}Ansprechpartner Where IsNull(Len(Telefon), 0) + IsNull(Len(Telefax), 0) + IsNull(Len(Autotelefon), 0) + IsNull(Len(eMail), 0) + IsNull(Len(Name), 0) > 0");
                // Same column list as the address read above; serves as the join partner for the
                // contact persons.
                var queryableAdressen = this.Adressen.FromSqlRaw($"Select RecordNr, KundenNr, AdressAnrede, BriefAnsprech, Name1, Name2, Name3, Name4, Straße, Postfach, NKZ, PLZ1, Ort, PLZ2,  Telefon1,Telefon2,  Telefax, Branche, Notizen, AnzahlBaustellen ,AngelegtWann, GeändertWann, AngelegtWer,GeändertWer,EigenKundenNr,DatanormKZ, eMail ,Homepage,SAPKundenNr,  UStID,Stadtteil,Mobil1, Mobil2, NotizenRTF,BildArchivDMSGUID, LeitwegID  from {TablePrefix}Adressen");

                // Inner join on KundenNr: a person without a matching address is dropped, and each
                // person-address pair becomes one contact. The change filter checks the address's
                // GeändertWann, not any date on the person.
                var query = queryableAnspechpartner
                        .Join(
                            queryableAdressen,
                            asp => asp.KundenNr,
                            adr => adr.KundenNr,
                            (asp, adr) => new { adr, asp })
                        .ToList()
                        .Where(an => isFirstRun || (!String.IsNullOrEmpty(an.adr.GeändertWann) && DateTime.ParseExact(an.adr.GeändertWann, "dd.MM.yyyy", null) >= lastTimeStamp.Date))
                        .Select(an => CreateContactFromAdrAndAsp(an.adr, an.asp, Category));
                // Address-only contacts come first in the list, followed by one contact per
                // contact person; enumerating here is where a date parse error surfaces.
                var contacts = address.ToList();
                contacts.AddRange(query);
                Logger.Debug($"Geändert {address.Count()} Adressen, {query.Count()} Ansprechpartner");

                // The timestamp is taken after both reads have completed.
                return (contacts, DateTime.Now);
            }
            catch (Exception ex)
            {
                Logger.Error(ex, "GetModifiedSince");
                return (null, DateTime.Now);
            }
        }

        /// <summary>
        /// Builds a contact from an address row and, when asp is given, overlays the person's data
        /// on it; returns null if any step throws, e.g. when asp.Name is null.
        /// </summary>
        private Contact<int> CreateContactFromAdrAndAsp(Adressen adr, Ansprechpartner asp, string Category)
        {
            try
            {
                var strName = adr.Name1?.Trim() ?? ""; // e.g. "Firma und Vorname, Nachname" oder "Nachname, Vorname" oder "Nachname"
                // Name1 is split at its last comma: "Muster GmbH, Hans" has the comma at index 11,
                // so lastName is "Muster GmbH" and firstName is "Hans". Without a comma idxComma
                // is 0, so lastName is empty and the whole name becomes firstName.
                var idxComma = strName.LastIndexOf(",") != -1 ? strName.LastIndexOf(",") : 0;

                // These fields describe the address itself. businessAddressPostalCode takes PLZ2
                // when a Postfach is present and PLZ1 otherwise. The street joins Name2, Name3 and
                // Straße, skipping empty parts.
                var contact = new Contact<Int32>
                {
                    customerID = adr.KundenNr,
                    lastName = strName.Substring(0, strName.Length - strName.Substring(idxComma).Length).Trim(),
                    firstName = strName.Substring(idxComma).Trim(',').Trim(),
                    title = adr.AdressAnrede,
                    assistantName = adr.BriefAnsprech,
                    businessTelephoneNumber = ChangePhone(adr.Telefon1),
                    business2TelephoneNumber = ChangePhone(adr.Telefon2),
                    mobileTelephoneNumber = ChangePhone(adr.Mobil1),
                    businessFaxNumber = ChangePhone(adr.Telefax),
                    billingInformation = adr.Branche,
                    body = adr.Notizen,
                    organizationalIDNumber = adr.EigenKundenNr,
                    webPage = adr.Homepage,
                    businessAddressStreet = String.Join(Environment.NewLine, (new string[] { adr.Name2, adr.Name3, adr.Straße }).Where(str => !string.IsNullOrEmpty(str))),
                    businessAddressCity = adr.Ort,
                    businessAddressState = adr.NKZ,
                    businessAddressPostalCode = String.IsNullOrEmpty(adr.Postfach) ? adr.PLZ1 : adr.PLZ2,
                    businessAddressPostOfficeBox = adr.Postfach,
                    email1Address = adr.eMail,
                    user1 = companyNumber,
                    user2 = outlookPrefix,                 // "Hannover", "Rostock"
                    categories = Category,                  // augenblickliche Globalvariable
                    radioTelephoneNumber = outlookPrefix,   // Farbsortierung auf Kontaktkarte
                    children = System.Convert.ToString(adr.KundenNr),
                    pagerNumber = "",
                };

                // For a contact person, the address name moves to companyName and the person's own
                // data replaces name, title, phones, notes and email.
                if (asp != null)
                {
                    var strNameAsp = asp.Name.Trim(); // e.g. "Firma und Vorname, Nachname" oder "Nachname, Vorname" oder "Nachname"
                    var idxCommaAsp = strNameAsp.LastIndexOf(",") != -1 ? strNameAsp.LastIndexOf(",") : 0;

                    // The person's RecordNr becomes the key and is also stored in user3 and
                    // pagerNumber.
                    contact.key = (Int32)asp.RecordNr;
                    // Must run before lastName and firstName are overwritten: "Muster GmbH" and
                    // "Hans" give companyName "Muster GmbH Hans".
                    contact.companyName = contact.lastName + " " + contact.firstName;
                    // Here the text after the last comma goes to lastName and the text before it
                    // to firstName, so "Meier, Anna" gives lastName "Anna" and firstName "Meier".
                    // With no comma, the whole name is lastName and firstName is empty.
                    contact.lastName = strNameAsp.Substring(idxCommaAsp).Trim(',').Trim();
                    contact.firstName = strNameAsp.Substring(0, strNameAsp.Length - strNameAsp.Substring(idxCommaAsp).Length).Trim(',').Trim();
                    // Anrede and Titel are joined with a space even when one of them is empty.
                    contact.title = asp.Anrede + " " + asp.Titel;
                    contact.mobileTelephoneNumber = ChangePhone(asp.Autotelefon);
                    contact.businessTelephoneNumber = ChangePhone(asp.Telefon);
                    contact.businessFaxNumber = ChangePhone(asp.Telefax);
                    contact.email1Address = adr.eMail;
                    // When Erreichbar is set, the body starts with "Erreichbar ", that text and a
                    // CRLF, followed by the person's notes.
                    contact.body = (!string.IsNullOrEmpty(asp.Erreichbar)) ? "Erreichbar " + asp.Erreichbar + "\r\n" + asp.Notizen : asp.Notizen;
                    // Replaces the address email assigned just above, so the person's own eMail is
                    // the value kept.
                    contact.email1Address = asp.eMail;
                    contact.user3 = asp.RecordNr.ToString();
                    // Home street lines come from the person's Name2 to Name4 and Straße, while
                    // home city and state come from the address.
                    contact.homeAddressStreet = String.Join(Environment.NewLine, (new string[] { asp.Name2, asp.Name3, asp.Name4, asp.Straße }).Where(str => !string.IsNullOrEmpty(str)));
                    contact.homeAddressCity = adr.Ort;
                    contact.homeAddressState = adr.NKZ;
                    contact.birthday = asp.Geburtstag;
                    contact.department = asp.Abteilung;
                    contact.pagerNumber = asp.RecordNr.ToString();
                }

                return contact;
            }
            catch (Exception ex)
            {
                Logger.Error(ex, "CreateContactFromAdrAndAsp");
                return null;
            }
        }
    }

    /// <summary>
    /// Row type for the prefixed Adressen table. RecordNr is the key, and StringLength gives each
    /// text column's maximum length.
    /// </summary>
    public class Adressen
    {
        [Key]
        public Int32 RecordNr { get; set; }

        [StringLength(7)]
        public String KundenNr { get; set; }
        [StringLength(25)]
        public String AdressAnrede { get; set; }
        [StringLength(50)]
        public String BriefAnsprech { get; set; }
        [StringLength(40)]
        public String Name1 { get; set; }
        [StringLength(40)]
        public String Name2 { get; set; }
        [StringLength(40)]
        public String Name3 { get; set; }
        [StringLength(40)]
        public String Name4 { get; set; }
        [StringLength(40)]
        public String Straße { get; set; }
        [StringLength(10)]
        public String Postfach { get; set; }
        [StringLength(3)]
        public String NKZ { get; set; }
        [StringLength(5)]
        public String PLZ1 { get; set; }
        [StringLength(40)]
        public String Ort { get; set; }
        [StringLength(5)]
        public String PLZ2 { get; set; }
        [StringLength(20)]
        public String Telefon1 { get; set; }
        [StringLength(20)]
        public String Telefon2 { get; set; }
        [StringLength(20)]
        public String Telefax { get; set; }
        [StringLength(20)]
        public String Branche { get; set; }

        /// <summary>
        /// Mapped to the SQL Server ntext type rather than a sized string.
        /// </summary>
        [Column(TypeName = "ntext")]
        public String Notizen { get; set; }
        
        public Int32? AnzahlBaustellen { get; set; }
        [StringLength(10)]
        public String AngelegtWann { get; set; }
        /// <summary>
        /// Change date stored as text; GetModifiedSince parses it with the dd.MM.yyyy format.
        /// </summary>
        [StringLength(10)]
        public String GeändertWann { get; set; }
        [StringLength(50)]
        public String AngelegtWer { get; set; }
        [StringLength(50)]
        public String GeändertWer { get; set; }
        [StringLength(10)]
        public String EigenKundenNr { get; set; }
        [StringLength(5)]
        public String DatanormKZ { get; set; }
        [StringLength(100)]
        public String eMail { get; set; }
        [StringLength(100)]
        public String Homepage { get; set; }
        [StringLength(15)]
        public String SAPKundenNr { get; set; }
        [StringLength(20)]
        public String UStID { get; set; }
        [StringLength(40)]
        public String Stadtteil { get; set; }
        [StringLength(20)]
        public String Mobil1 { get; set; }
        [StringLength(20)]
        public String Mobil2 { get; set; }
        
        [Column(TypeName = "ntext")]
        public String NotizenRTF { get; set; }
        
        [StringLength(40)]
        public String BildArchivDMSGUID { get; set; }
        [StringLength(50)]
        public String LeitwegID { get; set; }
    }

    /// <summary>
    /// Row type for the prefixed Ansprechpartner table; KundenNr links each person to an Adressen
    /// row.
    /// </summary>
    public class Ansprechpartner
    {
        [Key]
        public Int32 RecordNr { get; set; }

        [StringLength(7)]
        public String KundenNr { get; set; }
        [StringLength(50)]
        public String Name { get; set; }
        [StringLength(4)]
        public String Anrede { get; set; }
        [StringLength(20)]
        public String Titel { get; set; }
        [StringLength(20)]
        public String Abteilung { get; set; }
        [StringLength(20)]
        public String Telefon { get; set; }
        [StringLength(20)]
        public String Autotelefon { get; set; }
        [StringLength(20)]
        public String Telefax { get; set; }
        [StringLength(50)]
        public String Erreichbar { get; set; }
        [Column(TypeName = "ntext")]
        public String Notizen { get; set; }
        [StringLength(100)]
        public String eMail { get; set; }
        public DateTime? Geburtstag { get; set; }
        [StringLength(15)]
        public String SAPAnsprechNr { get; set; }
        [StringLength(40)]
        public String Name2 { get; set; }
        [StringLength(40)]
        public String Name3 { get; set; }
        [StringLength(40)]
        public String Name4 { get; set; }
        [StringLength(40)]
        public String Straße { get; set; }
        [StringLength(5)]
        public String PLZ { get; set; }
        [StringLength(40)]
        public String Ort { get; set; }
        [StringLength(3)]
        public String NKZ { get; set; }
    }
}
