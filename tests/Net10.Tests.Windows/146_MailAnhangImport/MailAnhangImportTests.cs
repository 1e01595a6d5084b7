// Job of MailAnhangImport (146 with 071): fetch the attachments of an Outlook stand-in folder since the last fetch,
// filtered by extension (rows "Abgerufen"), import the selected ones into ImportPath ("Importiert", Outlook category),
// discard others ("Verworfen"); the main view model with the services registered as App.ConfigureServices registers them,
// on the SQL Server stand-in (Velvelor, Velvelor001) and an Outlook stand-in store.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using Common.VB.Classes;
using CS.Tests.Shared;
using MailAnhangImport.Contracts.Services;
using MailAnhangImport.Core.Contracts.Mapping;
using MailAnhangImport.Core.Contracts.Services;
using MailAnhangImport.Core.Mapping;
using MailAnhangImport.Core.Models;
using MailAnhangImport.Core.Services;
using MailAnhangImport.Data;
using MailAnhangImport.Mapping;
using MailAnhangImport.Models;
using MailAnhangImport.Services;
using MailAnhangImport.ViewModels;
using Microsoft.Data.SqlClient;
using Microsoft.EntityFrameworkCore;
using Microsoft.Extensions.DependencyInjection;
using Xunit;

namespace Net10.Tests.Windows.Part146
{
    [Collection("Outlook stand-in")]
    public sealed class MailAnhangImportTests : IDisposable
    {
        const string Postfach = "buchhaltung@firma.de/Posteingang";
        readonly SqlServerStandIn _sql = new SqlServerStandIn("Velvelor=db/Velvelor.sql", "Velvelor001=db/VelvelorFirma.sql");
        readonly string _folder = Path.Combine(Path.GetTempPath(), "mailanhang-" + Guid.NewGuid().ToString("N"));
        readonly ServiceProvider _services;

        public MailAnhangImportTests()
        {
            Directory.CreateDirectory(Path.Combine(_folder, "outlook", Postfach));
            Environment.SetEnvironmentVariable("OUTLOOK_STANDIN_STORE", Path.Combine(_folder, "outlook"));
            OutlookHelper.IsOutlookInstalled = true;

            // as App.ConfigureServices, with the settings of the command line and calsavex.ini
            var services = new ServiceCollection();
            services.AddLogging();
            services.AddSingleton(new AppConfig
            {
                FirmenNr = 1, OutlookFolderEntryID = Postfach, ImportPath = Path.Combine(_folder, "import"), AttachmentFileExtensions = "pdf,xml",
                Benutzer = "tester", TempPath = Path.Combine(_folder, "temp")
            });
            string constr = $"Server={_sql.DataSource};User ID={SqlServerStandIn.User};Password={SqlServerStandIn.Password};TrustServerCertificate=True;";
            services.AddDbContext<VelvelorGlobalDbContext>(o => o.UseSqlServer(constr + "Database=Velvelor;"), ServiceLifetime.Transient, ServiceLifetime.Scoped);
            services.AddTransient<VelvelorGlobalUnitOfWork>();
            services.AddKeyedSingleton<Codex.Data.Contract.IUnitOfWorkFactory, VelvelorGlobalUnitOfWorkFactory>("global");
            services.AddDbContext<VelvelorFirmaDbContext>(o => o.UseSqlServer(constr + "Database=Velvelor001;"), ServiceLifetime.Transient, ServiceLifetime.Scoped);
            services.AddTransient<VelvelorFirmaUnitOfWork>();
            services.AddKeyedSingleton<Codex.Data.Contract.IUnitOfWorkFactory, VelvelorFirmaUnitOfWorkFactory>("firma");
            services.AddSingleton<IMailAnhangService, MailAnhangService>();
            services.AddSingleton<IDirectoryService, DirectoryService>();
            services.AddSingleton<IFileService, FileService>();
            services.AddSingleton<IMailService, MailService>();
            services.AddSingleton<IProjektService, ProjektService>();
            services.AddTransient<OutlookHelper>();
            services.AddTransient<IOutlookService, OutlookService>();
            services.AddSingleton<IMapper<Microsoft.Office.Interop.Outlook.MailItem, Mail>, MailItemToMailMapper>();
            services.AddSingleton<IMapper<Mail, List<MailAnhang>>, MailToMailAnhangMapper>();
            services.AddSingleton<ISfPdfDocService, SfPdfDocService>();
            services.AddTransient<MainViewModel>();
            _services = services.BuildServiceProvider();
        }

        /// <summary>A mail in the folder, received the given days ago, with attachments (name, content).</summary>
        string Mail(string subject, double daysAgo, params string[] attachments)
        {
            var when = DateTime.Now.AddDays(-daysAgo).ToString("yyyy-MM-ddTHH:mm:ss");
            var file = Path.Combine(_folder, "outlook", Postfach, Guid.NewGuid().ToString("N") + ".item");
            File.WriteAllLines(file, new[] { "MessageClass: IPM.Note", "Subject: " + subject, "ReceivedTime: " + when, "SenderEmailAddress: lieferant@example.org" }
                .Concat(attachments.Select(a => "Attachment: " + a + "|" + Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes("Inhalt " + a))))
                .Concat(new[] { "", "Text" }));
            return file;
        }

        List<(string Datei, string Status)> Zeilen()
        {
            using var c = new SqlConnection(_sql.ConnectionString("Velvelor") + ";TrustServerCertificate=true");
            c.Open();
            using var r = new SqlCommand("SELECT AttachmentFileName, Status FROM Velvelor_ImportMailAnhang ORDER BY AttachmentFileName", c).ExecuteReader();
            var list = new List<(string, string)>();
            while (r.Read()) list.Add((r.GetString(0), r.GetString(1)));
            return list;
        }

        static string Categories(string itemFile) => File.ReadAllLines(itemFile).FirstOrDefault(l => l.StartsWith("Categories: "))?.Substring(12) ?? "";

        [Fact]
        public async Task Abrufen_Importieren_Verwerfen()
        {
            var rechnung = Mail("Rechnung 4711", 1, "Rechnung.pdf", "Logo.png");
            var angebot = Mail("Angebot", 2, "Angebot.PDF");
            Mail("Alt", 10, "Alt.pdf");
            var vm = _services.GetRequiredService<MainViewModel>();

            await vm.MailsAbrufenCommand.ExecuteAsync(null);
            Assert.Equal(new[] { "Angebot.PDF", "Rechnung.pdf" }, vm.MailAnhaenge.Select(x => x.AttachmentFileName).OrderBy(x => x));
            Assert.Equal(new[] { ("Angebot.PDF", "Abgerufen"), ("Rechnung.pdf", "Abgerufen") }, Zeilen());
            Assert.All(vm.MailAnhaenge, x => Assert.True(x.RecordNr > 0));

            vm.SelectedItems.Add(vm.MailAnhaenge.Single(x => x.AttachmentFileName == "Rechnung.pdf"));
            await vm.ImportierenCommand.ExecuteAsync(null);
            var importPath = Path.Combine(_folder, "import");
            Assert.Equal("Inhalt Rechnung.pdf", File.ReadAllText(importPath + "\\Rechnung.pdf"));
            Assert.Equal("Importiert", Categories(rechnung));

            vm.SelectedItems.Clear();
            vm.SelectedItems.Add(vm.MailAnhaenge.Single());
            await vm.VerwerfenCommand.ExecuteAsync(null);
            Assert.Equal("Verworfen", Categories(angebot));
            Assert.Equal(new[] { ("Angebot.PDF", "Verworfen"), ("Rechnung.pdf", "Importiert") }, Zeilen());
            Assert.Empty(vm.MailAnhaenge);

            // a second import of the same name gets a free name; a new fetch lists nothing handled before
            Mail("Rechnung 4712", 0.5, "Rechnung.pdf");
            await vm.MailsAbrufenCommand.ExecuteAsync(null);
            vm.SelectedItems.Clear();
            vm.SelectedItems.Add(vm.MailAnhaenge.Single());
            await vm.ImportierenCommand.ExecuteAsync(null);
            Assert.True(File.Exists(importPath + "\\Rechnung (1).pdf"));
            Assert.Equal(3, Zeilen().Count);
        }

        [Fact]
        public async Task Abruf_BeginntBeimAeltestenNochAbgerufenenAnhang_FehlenderAnhangBleibtAbgerufen()
        {
            var alt = Mail("Alt", 10, "Alt.pdf");
            var vm = _services.GetRequiredService<MainViewModel>();
            await vm.MailsAbrufenCommand.ExecuteAsync(null);
            Assert.Empty(vm.MailAnhaenge);

            // a row still "Abgerufen" from 10 days ago moves the start of the next fetch back to it
            using (var c = new SqlConnection(_sql.ConnectionString("Velvelor") + ";TrustServerCertificate=true"))
            {
                c.Open();
                var cmd = new SqlCommand("INSERT INTO Velvelor_ImportMailAnhang (MailEntryIDNeu, AttachmentIndex, AttachmentFileName, ReceivedTime, Status) VALUES ('weg', 1, 'Weg.pdf', @t, 'Abgerufen')", c);
                cmd.Parameters.AddWithValue("@t", DateTime.Now.AddDays(-10.5));
                cmd.ExecuteNonQuery();
            }
            await vm.MailsAbrufenCommand.ExecuteAsync(null);
            Assert.Equal("Alt.pdf", vm.MailAnhaenge.Single().AttachmentFileName);

            // the mail is gone from Outlook before the import: the attachment stays "Abgerufen"
            File.Delete(alt);
            vm.SelectedItems.Add(vm.MailAnhaenge.Single());
            await vm.ImportierenCommand.ExecuteAsync(null);
            Assert.Equal(new[] { ("Alt.pdf", "Abgerufen"), ("Weg.pdf", "Abgerufen") }, Zeilen());
            Assert.Single(vm.MailAnhaenge);
        }

        public void Dispose()
        {
            _services.Dispose();
            _sql.Dispose();
            try { Directory.Delete(_folder, true); } catch (IOException) { }
        }
    }
}
