// Word add-in PelbeRel (040) in the Word stand-in (stubs/Word), behind its licence check (module 800, which refuses
// here: the group stays hidden, see stubs/OfficeHost). The address and search dialogs are WPF (they don't run here):
// the address goes in as the search mask hands it on (AdresseRepository.GetByKundenNr), the fields as the field
// selection sends them (DataFieldsSelectedMessage). Referenced under an alias: its Connect and Classes.AppSettings have
// the names of other programs' classes.
extern alias PelbeRel;
using System;
using System.Linq;
using System.Reflection;
using System.Xml.Linq;
using Common.VB.Classes;
using Common.VB.Data.Entities;
using Common.VB.Data.Repositories;
using Common.VB.ExtensionMethods;
using CS.Tests.Shared;
using Xunit;
using AppSettings = PelbeRel::Classes.AppSettings;
using Connect = PelbeRel::Connect;
using DataField = PelbeRel::Classes.DataField;
using DataFieldsRepository = PelbeRel::Classes.DataFieldsRepository;
using DataFieldsSelectedMessage = PelbeRel::Classes.Messages.DataFieldsSelectedMessage;
using Word = Microsoft.Office.Interop.Word;

namespace CS.Tests.PelbeRel
{
    public class Adressen : SqlServerStandIn
    {
        public Adressen() : base("Velvelor001=db/VelvelorFirma.sql")
        {
            Da.DBNonQuery("SKunde", "INSERT INTO SKunde_Adressen (KundenNr, AdressAnrede, Name1, [Straße], PLZ1, Ort, Telefon1) " +
                                    "VALUES ('1001', 'Firma', 'Müller Bedachungen', 'Hauptstr. 1', '30159', 'Hannover', '0511 123456')", null);
        }

        public DataAccess Da => new DataAccess { DBType = DataAccess.EnumDBType.SQL, Server = DataSource, User = User, Password = Password, FirmenNr = 1 };
    }

    public class PelbeRelTests : IClassFixture<Adressen>
    {
        readonly Adressen _db;
        readonly Connect _connect = new Connect();
        readonly Word.Document _doc;

        public PelbeRelTests(Adressen db)
        {
            _db = db;
            AppSettings.Clear();
            AppSettings.WordApp = new Word.Application();
            _doc = AppSettings.WordApp.ActiveDocument;
        }

        DataFieldsRepository Adresse(string kundenNr)
        {
            string msg = "";
            var adresse = new AdresseRepository(_db.Da, EnumAdressgruppe.Kunde).GetByKundenNr(kundenNr, ref msg);
            Assert.True(msg == "", msg);
            var rep = new DataFieldsRepository();
            rep.InsertAddressData(adresse.AsDictionary(BindingFlags.DeclaredOnly | BindingFlags.Instance | BindingFlags.Public));
            return rep;
        }

        void Call(string method, params object[] args) =>
            typeof(Connect).GetMethod(method, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(_connect, args);

        [Fact]
        public void Ribbon_NenntNurVorhandeneRueckrufeUndBilder()
        {
            var ribbon = XElement.Parse(_connect.GetCustomUI("Microsoft.Word.Document"));
            var rueckrufe = ribbon.DescendantsAndSelf().SelectMany(e => e.Attributes())
                .Where(a => a.Name.LocalName == "onAction" || a.Name.LocalName.StartsWith("get") || a.Name.LocalName.StartsWith("load")).Select(a => a.Value).Distinct();
            Assert.All(rueckrufe, r => Assert.NotNull(typeof(Connect).GetMethod(r, BindingFlags.Public | BindingFlags.Instance)));
            Assert.All(ribbon.Descendants().Select(e => (string)e.Attribute("image")).Where(i => i != null), i => Assert.NotNull(_connect.customUI_LoadImage(i)));
        }

        [Fact]
        public void Datenfelder_LandenAnDerEinfuegemarke()
        {
            _connect.Msg_DataFieldsSelectionViewModel_DataFieldsSelectedMessage(new DataFieldsSelectedMessage(new[]
            {
                new DataField { Name = "Name1", Result = "Müller\r\nBedachungen", DataFieldType = DataField.EnumDataFieldType.FormField, Delimiter = DataField.EnumDelimiter.Linebreak },
                new DataField { Name = "PLZ", DataFieldType = DataField.EnumDataFieldType.MailMergeField, Delimiter = DataField.EnumDelimiter.Space },
                new DataField { Name = "Ort", Result = "Hannover", DataFieldType = DataField.EnumDataFieldType.FormField },
            }.ToList()));

            // LF dropped from the result (Word's paragraphs end in CR), each field behind the one before
            Assert.Equal("Müller\rBedachungen\r«PLZ» Hannover", _doc.Content.Text);
            Assert.Equal(new[] { "Name1", "Ort" }, _doc.FormFields.Cast<Word.FormField>().Select(f => f.Name));
            Assert.Equal(1, _doc.MailMerge.Fields.Count);
        }

        [Fact]
        public void Adresse_EinfuegenUndAktualisieren()
        {
            Call("AdresseEinfuegen", Adresse("1001"), false);
            AppSettings.SetKundenNr(EnumAdressgruppe.Kunde, "1001", false);

            // without a contact person the "z. Hd." line stays empty; no Name2 line, no NKZ
            Assert.StartsWith("Firma\rMüller Bedachungen\r\rHauptstr. 1\r30159 Hannover\r\r\r\r", _doc.Content.Text);
            Assert.Equal(new[] { "Adressanrede", "Name1", "Ansprech", "Straße", "PLZ", "Ort", "Briefansprech" }, _doc.FormFields.Cast<Word.FormField>().Select(f => f.Name));
            // the customer stays with the document (its variables)
            Assert.Equal("1001", AppSettings.KundenNr);
            Assert.Equal(EnumAdressgruppe.Kunde, AppSettings.AdressArt);

            // refresh: the fields already in the document take the address as it is now, no field is added
            _db.Da.DBNonQuery("SKunde", "UPDATE SKunde_Adressen SET Ort = 'Laatzen', PLZ1 = '30880' WHERE KundenNr = '1001'", null);
            Call("AdresseAktualisieren", Adresse("1001"));
            Assert.StartsWith("Firma\rMüller Bedachungen\r\rHauptstr. 1\r30880 Laatzen\r", _doc.Content.Text);
            Assert.Equal(7, _doc.FormFields.Count);
        }

        [Fact]
        public void Dokumentvariablen_MitarbeiterUndReparatur()
        {
            // an employee's number is kept without the group letter; a repair number with R
            AppSettings.SetKundenNr(EnumAdressgruppe.Manuell, "MA17", true);
            AppSettings.SetProjektNr(true, "0815");
            Assert.True(AppSettings.IstMitarbeiterAdresse);
            Assert.Equal("MA17", AppSettings.KundenNr);
            Assert.True(AppSettings.Reparatur);
            Assert.Equal("0815", AppSettings.ProjektNr);

            // a second call overwrites the variable instead of adding one
            AppSettings.SetProjektNr(false, "");
            Assert.Equal("", AppSettings.ProjektNr);
            Assert.False(AppSettings.Reparatur);
            Assert.Equal(3, _doc.Variables.Count);
        }
    }
}
