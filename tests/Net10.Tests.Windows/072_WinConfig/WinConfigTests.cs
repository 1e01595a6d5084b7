/*
 * Exercises WinConfig's setup wizard, licence, device, staff and company-sync view models,
 * resolved from the shared WinConfigWorld, against services that refuse most requests. The
 * constructor of each test points standard error at a private buffer, and Dispose restores the
 * previous writer. Tests poll that buffer for the message texts they expect. Database rows and the
 * sync console's exitcode and aufrufe.txt files belong to the shared world, so what one test
 * writes is still there for later tests.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using Calvario.AdminServiceClient.Contract;
using Common.VB.Data.Entities;
using WinConfig.Core.Contracts.Repositories;
using WinConfig.Core.Models;
using WinConfig.Helpers;
using WinConfig.ViewModels;
using Xunit;

namespace Net10.Tests.Windows.Part072
{
    /// <summary>
    /// Parallel runs are disabled because the tests swap the process-wide Console.Error and share
    /// one database and one console folder.
    /// </summary>
    [CollectionDefinition("WinConfig", DisableParallelization = true)]
    public class WinConfigCollection : ICollectionFixture<WinConfigWorld> { }

    /// <summary>WinConfig's jobs (setup wizard, licences, devices, mandant sync) through its view models and services
    /// on the stand-ins; message boxes (the WPF stand-in) go to standard error, which the tests read.</summary>
    [Collection("WinConfig")]
    public class WinConfigTests : IDisposable
    {
        private readonly WinConfigWorld _world;
        /// <summary>
        /// xUnit creates a new instance for each test, so each test starts with an empty message
        /// buffer.
        /// </summary>
        private readonly StringWriter _messages = new StringWriter();
        private readonly TextWriter _stderr = Console.Error;

        public WinConfigTests(WinConfigWorld world)
        {
            _world = world;
            // A synchronized wrapper, because messages may be written from other threads while the
            // test reads the buffer.
            Console.SetError(TextWriter.Synchronized(_messages));
        }

        public void Dispose() => Console.SetError(_stderr);

        /// <summary>
        /// Polls for up to 20 seconds and returns false on timeout instead of throwing; messages
        /// printed earlier in the same test also match.
        /// </summary>
        private bool MessageShown(string text) => SpinWait.SpinUntil(() => _messages.ToString().Contains(text), 20000);

        /// <summary>
        /// Reads the company 1 row again on each call, so assertions see what was saved; Single
        /// throws if that row is missing or duplicated.
        /// </summary>
        private XVelvelorGlobalSicht Mandant() => _world.Get<IVelvelorXVelvelorGlobalSichtRepository>().GetList().Single(s => s.FirmenNr == 1);

        [Fact]
        public void SetupWizard_ChecksTheDataThenStopsWhereTheAdminServerRefusesTheLoginTables()
        {
            // These wage types go into the shared database and remain there for the tests that
            // follow.
            _world.Get<IVelvelorLohnartRepository>().Insert(new Lohnart { Nummer = "100", Bezeichnung = "Stundenlohn", IsDefault = true, LohnartTyp = 1 });
            _world.Get<IVelvelorLohnartRepository>().Insert(new Lohnart { Nummer = "200", Bezeichnung = "Pause", LohnartTyp = 2 });
            var mandant = Mandant();
            // Starting from false lets the later assertion show that the upload stored true even
            // though the login step failed.
            mandant.AbgleichCloud = false;
            _world.Get<IVelvelorXVelvelorGlobalSichtRepository>().Update(mandant);

            var wizard = _world.Get<InitWizardViewModel>();

            Assert.Equal("Schlechtwetter, Fahrtzeit", wizard.MissingLohnartsCaption);
            Assert.False(wizard.DataCorrect);
            Assert.Equal(1, wizard.SelectedMandant.FirmenNr);

            wizard.HochladenCommand.Execute(null);

            Assert.True(MessageShown("Fehler beim Anlegen der Login-Daten für den Abgleich"));
            Assert.True(Mandant().AbgleichCloud);
            Assert.False(wizard.DatenHochladenLoading);
        }

        [Fact]
        public async Task SetupWizard_RegistrationCodeIsRefusedByTheAdminServer()
        {
            var wizard = _world.Get<InitWizardViewModel>();

            Assert.False(await wizard.CreateRegCode());
            Assert.True(MessageShown("Fehler beim Einlesen der Registrierungsdaten"));
            // A refused registration is expected to leave RegCode as the empty string, not null.
            Assert.Equal("", wizard.RegCode);
        }

        [Fact]
        public void Licences_TheAdminServerHoldsNoneAndRefusesTheRequests()
        {
            var lizenzPage = _world.Get<LizenzPageViewModel>();

            // Both values come from the transmit row that the world seeds.
            Assert.Equal(("4711", "k-4711"), (lizenzPage.KundeNr, lizenzPage.KundeGUID));
            Assert.True(MessageShown("Kunde nicht registriert"));
            Assert.Empty(lizenzPage.LizenzContainers);
            Assert.True(lizenzPage.PhotoAppDemoAvailable);

            lizenzPage.StartDemoForLicenseCommand.Execute("F");
            Assert.True(MessageShown("Fehler beim Senden des Lizenzantrags! (E0005)"));
        }

        /// <summary>
        /// Builds one container for app code "F" from held licences, requested count and released
        /// count; the trial cases below pass -1.
        /// </summary>
        private static LizenzContainer Container(int anzahlLizenzen, int anzahlAntrag, int anzahlFreigabe) => new LizenzContainer
        {
            AppLizenzen = new AppLizenzen { AppCode = "F", AppLizenzenGuid = "l-1", AnzahlLizenzen = anzahlLizenzen },
            LizenzCode = "F", AnzahlAntrag = anzahlAntrag, AnzahlFreigabe = anzahlFreigabe,
        };

        [Fact]
        public void Licences_RequestRulesForCustomers()
        {
            var lizenzPage = _world.Get<LizenzPageViewModel>();

            // a trial becomes a request for the employees already released
            lizenzPage.LizenzContainers = [Container(-1, -1, 3)];
            lizenzPage.AddLizenzCommand.Execute("F");
            Assert.Equal(3, lizenzPage.LizenzContainers[0].AnzahlAntrag);

            // no reduction during the trial
            lizenzPage.LizenzContainers = [Container(-1, -1, 0)];
            lizenzPage.RemoveLizenzCommand.Execute("F");
            Assert.True(MessageShown("Während der Testlaufzeit können keine Lizenzen reduziert werden."));
            Assert.Equal(-1, lizenzPage.LizenzContainers[0].AnzahlAntrag);

            // not below the licences held, nor below the employees released
            lizenzPage.LizenzContainers = [Container(5, 5, 0)];
            // Held 5 and requested 5: removing would go below the licences held, so the request
            // stays at 5.
            lizenzPage.RemoveLizenzCommand.Execute("F");
            Assert.Equal(5, lizenzPage.LizenzContainers[0].AnzahlAntrag);
            // Released 6 with request 6: the removal is refused, and the message names 5 as the
            // target for the released licences.
            lizenzPage.LizenzContainers = [Container(2, 6, 6)];
            lizenzPage.RemoveLizenzCommand.Execute("F");
            Assert.True(MessageShown("Reduzieren Sie die Ihren Mitarbeitern freigegebenen Lizenzen für diese App auf 5."));
            Assert.Equal(6, lizenzPage.LizenzContainers[0].AnzahlAntrag);

            // Released 4: the request can drop from 6 to 5, and that change sets AntraegeChanged.
            lizenzPage.LizenzContainers = [Container(2, 6, 4)];
            lizenzPage.RemoveLizenzCommand.Execute("F");
            Assert.Equal(5, lizenzPage.LizenzContainers[0].AnzahlAntrag);
            Assert.True(lizenzPage.AntraegeChanged);
        }

        [Fact]
        public void AppReleases_NeedALicenceWithRoom()
        {
            // F and O are both released; F holds one licence, O has -1, and T appears only among
            // the candidate codes passed below.
            var released = new List<AppFreigabe> { new() { AppCode = "F" }, new() { AppCode = "O" } };
            var lizenzen = new List<AppLizenzen> { new() { AppCode = "F", AppLizenzenGuid = "l-f", AnzahlLizenzen = 1 }, new() { AppCode = "O", AnzahlLizenzen = -1 } };

            // Without approvals the check fails and reports two app names, in the order asserted.
            Assert.False(AppFreigabeChecker.CheckAppFreigabe(released, ["F", "O", "T"], lizenzen, [], out var invalid));
            Assert.Equal(["Photo-App", "Zeit-App"], invalid);

            // An approval raising licence l-f to 2, with only F and O as candidates, makes the
            // same releases pass.
            Assert.True(AppFreigabeChecker.CheckAppFreigabe(released, ["F", "O"], lizenzen, [new AppLizenzenApproval { AppLizenzenGuid = "l-f", NeueAnzahl = 2 }], out invalid));
            Assert.Empty(invalid);
        }

        [Fact]
        public async Task Devices_TheAdminServerRefusesListAndDelete()
        {
            var geraetePage = _world.Get<GeraetePageViewModel>();

            await geraetePage.GeraeteCtlVM.GeraeteLaden();
            Assert.Empty(geraetePage.GeraeteCtlVM.GeraetExts);
            Assert.True(MessageShown("Kunde nicht registriert"));

            var geraet = new MobilGeraet { MobilGeraetGuid = "g-1", Bezeichnung = "Tablet" };
            geraetePage.GeraeteSetVM.SelectedMobilGeraet = geraet;
            Assert.True(geraetePage.GeraeteSetVM.SelectedMobilGeraetAvailable);
            geraetePage.GeraeteSetVM.DeleteDeviceCommand.Execute(null);
            // Counts matching lines instead of calling MessageShown, because loading already
            // printed one refusal and the delete must add a second.
            Assert.True(SpinWait.SpinUntil(() => _messages.ToString().Split('\n').Count(l => l.Contains("Kunde nicht registriert")) >= 2, 20000));
            // Same reference: the failed delete leaves the selected object in place.
            Assert.Same(geraet, geraetePage.GeraeteSetVM.SelectedMobilGeraet);
        }

        [Fact]
        public void StaffPage_ASwitchOfCustomerRefusedByTheAdminServerKeepsTheOwnCustomer()
        {
            var staffPage = _world.Get<CodexImpersonationPageViewModel>();
            Assert.Equal("Sie sind ein Kunde!", staffPage.GodModeText);

            staffPage.SelectedCodexKunde = new CalvarioKunde { KundenNr = "0815" };

            var customer = _world.Get<WinConfig.Contracts.Services.ICustomerService>();
            // ICustomerService is a singleton in the world, so this reads the same customer state
            // the page works with.
            Assert.Equal(("4711", "k-4711"), (customer.GetKundeNr(), customer.GetKundeGUID()));
        }

        /// <summary>
        /// Writes the exit code the console script returns and deletes the previous call log, which
        /// the script appends to; File.Delete does not throw when the file is absent. Returns the
        /// log path.
        /// </summary>
        private static string RunConsole(int exitCode)
        {
            File.WriteAllText(Path.Combine(WinConfigWorld.ProgDir, "exitcode"), exitCode.ToString());
            File.Delete(Path.Combine(WinConfigWorld.ProgDir, "aufrufe.txt"));
            return Path.Combine(WinConfigWorld.ProgDir, "aufrufe.txt");
        }

        [Fact]
        public async Task MandantSync_SwitchOnRunsTheSyncConsoleForTheCompany()
        {
            var aufrufe = RunConsole(0);
            var mandantenPage = _world.Get<MandantenPageViewModel>();
            var mandant = mandantenPage.XVelvelorGlobalSichts.Single(s => s.FirmenNr == 1);
            mandant.AbgleichCloud = true;

            await mandantenPage.ToggleAbgleichCloudCommand.ExecuteAsync(mandant);

            Assert.True(Mandant().AbgleichCloud);
            var aufruf = File.ReadAllText(aufrufe);
            // DataSource and the paths /srv/velvelor and /srv/velvelor/Dokumente come from the
            // world's AppConfig and SQL settings.
            Assert.Contains("--KundenNummer=4711 --SqlServer=" + _world.DataSource, aufruf);
            Assert.Contains("--FirmenNr=1 --DokuPath=/srv/velvelor/Dokumente --VelvelorServerPath=/srv/velvelor --PerformDbUpdate=True --PerformAbgleich=False", aufruf);
            Assert.Contains("--CloseConsoleOnError=True", aufruf);
        }

        [Fact]
        public async Task MandantSync_AFailedSyncSwitchesTheCompanyOffAgain()
        {
            // Exit code 1 makes the console script end with a failure.
            RunConsole(1);
            var mandantenPage = _world.Get<MandantenPageViewModel>();
            var mandant = mandantenPage.XVelvelorGlobalSichts.Single(s => s.FirmenNr == 1);
            mandant.AbgleichCloud = true;

            await mandantenPage.ToggleAbgleichCloudCommand.ExecuteAsync(mandant);

            Assert.True(MessageShown("Es ist ein Fehler im Abgleich aufgetreten."));
            // Read back from the database: after the failure the stored flag is false, although
            // the item was switched on.
            Assert.False(Mandant().AbgleichCloud);
        }
    }
}
