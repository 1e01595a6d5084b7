/*
 * Drives WinMailPro's services inside a WinMailProWorld, which holds the mailbox folders, the
 * monitored projects and the service container. A shared WinMailHostStub records each import call
 * as firm, customer key, project key and a flag, and answers each call through a replaceable
 * function. The detection tests save the mailbox and delimiter settings, run one detection cycle,
 * and then compare the subjects in the project folders and the inbox, the recorded imports and the
 * log. The sync tests call SyncAllOLUeberwachungsOrdner directly. The settings test drives
 * MainPageViewModel's commands and reads back what SettingsService and MailDetectionService hold.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using Calvario.WinMail.Contract;
using Microsoft.Extensions.DependencyInjection;
using WinMailPro;
using WinMailPro.Contracts.Services;
using WinMailPro.Service;
using Xunit;

namespace Net10.Tests.Windows.Part030
{
    /// <summary>
    /// WinMailPro's jobs on the Outlook and SQL Server stand-ins: the detection cycle that the main page starts
    /// (MailDetectionService), the DMS sync of the monitored project folders (DMSSyncService over the "WinMail" pipe)
    /// and the settings page (MainPageViewModel). One run at a time: the pipe name and the Outlook store are per process.
    /// </summary>
    [Collection("Outlook stand-in")] // both set OUTLOOK_STANDIN_STORE: one after the other with 146's tests
    public class WinMailProTests : IClassFixture<WinMailHostStub>
    {
        /// <summary>
        /// The stub lives as long as the class. Each test's constructor empties its call list and
        /// resets the answer to success, so calls and failures from one test don't leak into the
        /// next.
        /// </summary>
        private readonly WinMailHostStub _dms;

        public WinMailProTests(WinMailHostStub dms)
        {
            _dms = dms;
            _dms.Calls.Clear();
            _dms.Answer = _ => new MailImportResult { ErrorCode = EnumErrorCode.Success };
        }

        /// <summary>
        /// Saves the inbox as the monitored mailbox, every known delimiter, and the selected
        /// subset. Only the selected delimiters take part in detection.
        /// </summary>
        private static void Watch(WinMailProWorld world, List<string> delimiters, List<string> selected)
        {
            var settings = world.Services.GetRequiredService<SettingsService>();
            settings.SafeOLMailBoxSelection(new List<string> { WinMailProWorld.Inbox });
            settings.SaveAllDelimiters(delimiters);
            settings.SaveSelectedDelimiters(selected);
        }

        [Fact]
        public async Task DetectionCycle_CopiesTheProjectMailIntoTheProjectFolder_AndImportsIt()
        {
            using var world = new WinMailProWorld();
            world.MonitorProject(1, "24017");
            world.MonitorProject(2, "31005");
            world.Mail(WinMailProWorld.Inbox, "AW: Projekt 24017 Dachsanierung", 2);
            world.Mail(WinMailProWorld.Inbox, "Projekt P31005 Angebot", 1);
            world.Mail(WinMailProWorld.Inbox, "Newsletter", 1);
            Watch(world, new() { "Velvelor" }, new() { "Velvelor" });

            await world.RunDetectionCycle();

            // Each project mail is copied into the folder of its project number. The newsletter
            // matches no project and stays only in the inbox.
            Assert.Equal(new[] { "AW: Projekt 24017 Dachsanierung" }, world.Subjects(world.ProjectFolder("24017")));
            Assert.Equal(new[] { "Projekt P31005 Angebot" }, world.Subjects(world.ProjectFolder("31005")));
            // The inbox still holds all three mails: detection copies mails and does not move
            // them.
            Assert.Equal(3, world.Subjects(WinMailProWorld.Inbox).Count);
            // The import flag is false for projects that were not monitored per user. The message
            // lists the calls and the log if the assertion fails.
            Assert.True(_dms.Calls.Contains((1, "K1001", "P24017", false)) && _dms.Calls.Contains((2, "K2001", "P31005", false)),
                "Imports: " + string.Join(", ", _dms.Calls) + "\nLog:\n" + string.Join("\n", world.Logs.Messages));
        }

        [Fact]
        public async Task Detection_UsesOnlyTheSelectedDelimiters()
        {
            using var world = new WinMailProWorld();
            world.MonitorProject(1, "24017");
            world.MonitorProject(1, "24018");
            world.Mail(WinMailProWorld.Inbox, "Bestellung AB-24017 Fenster", 1);
            world.Mail(WinMailProWorld.Inbox, "Projekt 24018 Rechnung", 1);
            // Both delimiters are known, but only "AB-" is selected. "AB-24017" is therefore
            // matched, while "Projekt 24018" gets no copy.
            Watch(world, new() { "Velvelor", "AB-" }, new() { "AB-" });

            await world.RunDetectionCycle();

            Assert.Equal(new[] { "Bestellung AB-24017 Fenster" }, world.Subjects(world.ProjectFolder("24017")));
            Assert.Empty(world.Subjects(world.ProjectFolder("24018")));
        }

        [Fact]
        public async Task Detection_LooksBackOnlyTheSelectedWeeks()
        {
            using var world = new WinMailProWorld();
            world.MonitorProject(1, "24017");
            world.Mail(WinMailProWorld.Inbox, "Projekt 24017 Aufmass", 10);
            Watch(world, new() { "Velvelor" }, new() { "Velvelor" });

            // A mail whose number is 10 lies outside the cycle's default look-back, so nothing is
            // copied. Rerunning with 14 days on the same service copies it.
            var service = await world.RunDetectionCycle();
            Assert.Empty(world.Subjects(world.ProjectFolder("24017")));

            await service.DetectAndHandleEmails(TimeSpan.FromDays(14), service.SelectedDelimiters);
            Assert.Equal(new[] { "Projekt 24017 Aufmass" }, world.Subjects(world.ProjectFolder("24017")));
        }

        [Fact]
        public async Task Detection_DoesNotCopyAMailThatIsAlreadyInTheProjectFolder()
        {
            using var world = new WinMailProWorld();
            world.MonitorProject(1, "24017");
            world.Mail(WinMailProWorld.Inbox, "Projekt 24017 Termin", 3);
            // The same subject already sits in the project folder, so the cycle skips the copy and
            // logs that it already exists there.
            world.Mail(world.ProjectFolder("24017"), "Projekt 24017 Termin", 3);
            Watch(world, new() { "Velvelor" }, new() { "Velvelor" });

            await world.RunDetectionCycle();

            Assert.Single(world.Subjects(world.ProjectFolder("24017")));
            Assert.Single(world.Subjects(WinMailProWorld.Inbox));
            Assert.Contains(world.Logs.Messages, m => m.Contains("already exists in the target folder"));
        }

        [Fact]
        public async Task Detection_LeavesMailsOfUnknownProjectNumbersAlone()
        {
            using var world = new WinMailProWorld();
            world.MonitorProject(1, "24017");
            // 99999 is not a monitored project number, so the mail stays in the inbox, the failed
            // lookup is logged and no import call for P99999 is made.
            world.Mail(WinMailProWorld.Inbox, "Projekt 99999 Anfrage", 1);
            Watch(world, new() { "Velvelor" }, new() { "Velvelor" });

            await world.RunDetectionCycle();

            Assert.Empty(world.Subjects(world.ProjectFolder("24017")));
            Assert.Single(world.Subjects(WinMailProWorld.Inbox));
            Assert.Contains(world.Logs.Messages, m => m.Contains("No Project number found for partial PrjNJr 99999"));
            Assert.DoesNotContain(_dms.Calls, c => c.PrjRepNr == "P99999");
        }

        [Fact]
        public async Task DmsSync_ImportsEveryMonitoredProjectOfEveryCompany()
        {
            // Company 2 keeps its monitored folders per user. Its import therefore carries the
            // flag true, while company 1's carries false.
            using var world = new WinMailProWorld(perUserCompany2: true);
            world.MonitorProject(1, "24017");
            world.MonitorProject(2, "31005", perUser: true);

            var errors = await world.Services.GetRequiredService<IDMSSyncService>().SyncAllOLUeberwachungsOrdner();

            Assert.Empty(errors);
            // The calls are sorted by firm before comparing, so the test does not depend on the
            // order in which companies are synced.
            Assert.Equal(new[] { (1, "K1001", "P24017", false), (2, "K2001", "P31005", true) }, _dms.Calls.OrderBy(c => c.FirmenNr));
        }

        [Fact]
        public async Task DmsSync_ReportsAFailedImportAndGoesOnWithTheOtherProjects()
        {
            using var world = new WinMailProWorld();
            world.MonitorProject(1, "24017");
            world.MonitorProject(1, "24018");
            // Only P24017 fails. Its error message is joined from Message and Details with " | ",
            // and P24018 is still imported after the failure.
            _dms.Answer = prj => prj == "P24017"
                ? new MailImportResult { ErrorCode = EnumErrorCode.ProjectFolderNotFound, Message = "Projektordner fehlt", Details = "P24017" }
                : new MailImportResult { ErrorCode = EnumErrorCode.Success };

            var errors = await world.Services.GetRequiredService<IDMSSyncService>().SyncAllOLUeberwachungsOrdner();

            Assert.Equal("Projektordner fehlt | P24017", Assert.Single(errors).Message);
            Assert.Contains(_dms.Calls, c => c.PrjRepNr == "P24018");
        }

        [Fact]
        public async Task SettingsPage_SavesTheChosenMailboxAndANewDelimiter_ForTheDetection()
        {
            using var world = new WinMailProWorld();
            var page = world.Services.GetRequiredService<MainPageViewModel>();
            var detection = world.Services.GetRequiredService<MailDetectionService>();
            detection.EmailDetectionRunning = false;

            // Selecting "Posteingang" and running the checkbox command saves that folder as the
            // monitored mailbox, which is checked through GetMonitoredOLFolderIds.
            page.FolderNodeViewModels.Single().FolderNodes.Single(n => n.Folder.Name == "Posteingang").IsSelected = true;
            page.ICCheckBoxMailBox.Execute(null);
            page.CustomDelimiterInput = "AB-";
            // The added delimiter is stored with the existing ones and also becomes selected in
            // the detection service, as do the three look-back weeks.
            page.ICButtonAddCustomDelimiter.Execute(null);
            page.SelectedLookBackWeeks = 3;

            var settings = world.Services.GetRequiredService<SettingsService>();
            Assert.Equal(new[] { WinMailProWorld.Inbox }, settings.GetMonitoredOLFolderIds().mailFolderEntryIds);
            Assert.Equal(new[] { "Velvelor", "AB-" }, settings.GetAllDelimitersFromDB());
            Assert.Equal(new[] { "Velvelor", "AB-" }, detection.SelectedDelimiters);
            Assert.Equal(3, detection.LookBackWeeksSelected);
        }
    }
}
