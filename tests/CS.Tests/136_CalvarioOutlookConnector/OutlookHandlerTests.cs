using System;
using System.IO;
using System.Linq;
using Calvario.OutlookConnector;
using Calvario.OutlookConnector.Contract.Models;
using Microsoft.Extensions.Logging.Abstractions;
using Xunit;

namespace CS.Tests.Part136
{
    /// <summary>
    /// The Outlook connector (136) on the Outlook stand-in: a store folder with a mailbox "Postfach", its inbox and
    /// a project folder, filled with mail files as a run does.
    /// </summary>
    [Collection("Outlook stand-in")]
    public class OutlookHandlerTests : IDisposable
    {
        private readonly string _store = Path.Combine(Path.GetTempPath(), "olstore-" + Guid.NewGuid().ToString("N"));
        /// <summary>
        /// NullLogger discards everything the handler logs.
        /// </summary>
        private readonly OutlookHandler _handler = new OutlookHandler(NullLogger<OutlookHandler>.Instance);

        public OutlookHandlerTests()
        {
            // Field initializers, _handler among them, run before this constructor body, so the
            // variable is set only after the handler already exists.
            Environment.SetEnvironmentVariable("OUTLOOK_STANDIN_STORE", _store);
            // IsOutlookInstalled is static, so setting it applies to every handler in the test
            // process.
            OutlookHandler.IsOutlookInstalled = true;
            Directory.CreateDirectory(Path.Combine(_store, "Postfach", "Posteingang"));
            Directory.CreateDirectory(Path.Combine(_store, "Postfach", "Projekte", "P4711 Neubau"));
            Directory.CreateDirectory(Path.Combine(_store, "Postfach", "Kalender"));
            // The Kalender folder gets a .defaultitemtype file; GetAllMailFolders leaves that
            // folder out, and CreateAppointment writes its items there.
            File.WriteAllText(Path.Combine(_store, "Postfach", "Kalender", ".defaultitemtype"), "1");
        }

        public void Dispose() => Directory.Delete(_store, true);

        /// <summary>
        /// Joins the segments with "/": Id("Postfach", "Posteingang", "a.item") gives
        /// "Postfach/Posteingang/a.item", the id of the mail file a; a folder id leaves out the
        /// file name.
        /// </summary>
        private static string Id(params string[] path) => string.Join("/", path);

        /// <summary>
        /// Writes a mail into Posteingang as name + ".item". SentOn lies five minutes before
        /// ReceivedTime, both in sortable "s" format; recipients are separated by "; " and
        /// categories by ", ", and the attachment is a file name, "|" and its bytes in Base64.
        /// </summary>
        private void WriteMail(string name, string subject, DateTime received, string categories = "")
        {
            File.WriteAllLines(Path.Combine(_store, "Postfach", "Posteingang", name + ".item"), new[]
            {
                "MessageClass: IPM.Note", "Subject: " + subject, "SenderEmailAddress: bauleiter@kunde.de", "To: info@firma.de; chef@firma.de",
                "SentOn: " + received.AddMinutes(-5).ToString("s"), "ReceivedTime: " + received.ToString("s"), "Categories: " + categories,
                "Attachment: plan.pdf|" + Convert.ToBase64String(new byte[] { 1, 2, 3 }), "", "Anbei der Plan.",
            });
        }

        [Fact]
        public void GetAllMailFolders_ListsTheMailFolderTreeOfEachStore()
        {
            (var folders, var error) = _handler.GetAllMailFolders();

            Assert.Null(error);
            var postfach = Assert.Single(folders);
            Assert.Equal("Postfach", postfach.Name);
            // The calendar is no mail folder and is left out.
            Assert.Equal(new[] { "Posteingang", "Projekte" }, postfach.SubFolders.Select(f => f.Name));
            Assert.Equal("P4711 Neubau", postfach.SubFolders[1].SubFolders.Single().Name);
            Assert.Equal(Id("Postfach", "Projekte", "P4711 Neubau"), postfach.SubFolders[1].SubFolders.Single().EntryID);
        }

        [Fact]
        public void GetFilteredMailsFromFolder_TakesMailsWithinTheLookBackWhoseSubjectMatches()
        {
            // Only mail a both matches the pattern and lies inside the 14-day window. Mail b has
            // no #number#, and mail c matches but is 30 days old.
            WriteMail("a", "AW: Projekt #4711# Fenster", DateTime.Today.AddDays(-3), "Rot, Blau");
            WriteMail("b", "Newsletter", DateTime.Today.AddDays(-2));
            WriteMail("c", "Projekt #4712# alt", DateTime.Today.AddDays(-30));

            (var mails, var errors) = _handler.GetFilteredMailsFromFolder(Id("Postfach", "Posteingang"), TimeSpan.FromDays(14), @"#(\d+)#");

            Assert.Empty(errors);
            var mail = Assert.Single(mails);
            Assert.Equal("AW: Projekt #4711# Fenster", mail.Subject);
            Assert.Equal("bauleiter@kunde.de", mail.Sender);
            // The "To" line is split at "; " into the two recipients, and the categories are split
            // at ", " in the same way.
            Assert.Equal(new[] { "info@firma.de", "chef@firma.de" }, mail.Recipients);
            Assert.Equal(new[] { "Rot", "Blau" }, mail.Categories);
            // The attachment bytes come back decoded from the Base64 text that WriteMail stored.
            Assert.Equal(new byte[] { 1, 2, 3 }, Assert.Single(mail.Attachments).Data);
            Assert.Equal("Anbei der Plan.", mail.Body);

            // Without a pattern every mail of the look-back window is taken.
            Assert.Equal(2, _handler.GetFilteredMailsFromFolder(Id("Postfach", "Posteingang"), TimeSpan.FromDays(14), null).Item1.Count);
        }

        [Fact]
        public void GetFilteredMailsFromFolder_ReportsAnInvalidPatternPerMailAndAnUnknownFolder()
        {
            WriteMail("a", "Projekt 4711", DateTime.Today);

            (var mails, var errors) = _handler.GetFilteredMailsFromFolder(Id("Postfach", "Posteingang"), TimeSpan.FromDays(7), "(");
            Assert.Empty(mails);
            Assert.Equal(OCErrorType.Standart, Assert.Single(errors).ErrorType);

            (mails, errors) = _handler.GetFilteredMailsFromFolder(Id("Postfach", "Gibtsnicht"), TimeSpan.FromDays(7), null);
            Assert.Equal(OCErrorType.NoValidFolderId, Assert.Single(errors).ErrorType);
        }

        [Fact]
        public void CopyMailToOLFolder_CopiesOnceAndRefusesTheSameMailAgain()
        {
            WriteMail("a", "Projekt #4711#", DateTime.Today);
            string project = Id("Postfach", "Projekte", "P4711 Neubau");

            // A null result means success; the original stays in Posteingang and one copy lands in
            // the project folder.
            Assert.Null(_handler.CopyMailToOLFolder(Id("Postfach", "Posteingang", "a.item"), project, TimeSpan.FromDays(7)));
            Assert.Single(Directory.GetFiles(Path.Combine(_store, "Postfach", "Posteingang")));
            Assert.Single(Directory.GetFiles(Path.Combine(_store, "Postfach", "Projekte", "P4711 Neubau")));

            // Copying the same mail into the same folder again is refused instead of creating a
            // second file.
            var again = _handler.CopyMailToOLFolder(Id("Postfach", "Posteingang", "a.item"), project, TimeSpan.FromDays(7));
            Assert.Equal(OCErrorType.MailAlreadyExists, again.ErrorType);
            Assert.Equal(OCErrorType.NoValidMailEntryId, _handler.CopyMailToOLFolder(Id("Postfach", "Posteingang", "x.item"), project, TimeSpan.FromDays(7)).ErrorType);
        }

        [Fact]
        public void MoveMailToOLFolder_MovesTheMail()
        {
            WriteMail("a", "Projekt #4711#", DateTime.Today);

            // After a move, the inbox is empty and the only file in the project folder carries the
            // mail's subject line.
            Assert.Null(_handler.MoveMailToOLFolder(Id("Postfach", "Posteingang", "a.item"), Id("Postfach", "Projekte", "P4711 Neubau"), TimeSpan.FromDays(7)));

            Assert.Empty(Directory.GetFiles(Path.Combine(_store, "Postfach", "Posteingang")));
            Assert.Contains("Subject: Projekt #4711#", File.ReadAllText(Directory.GetFiles(Path.Combine(_store, "Postfach", "Projekte", "P4711 Neubau")).Single()));
        }

        [Fact]
        public void CreateAppointment_AllDayEventEndsAtMidnightAfterTheLastDay()
        {
            // The start is given at 14:00 and the end at midnight of the same day; for an all-day
            // event the stored start drops to that midnight and the end moves to midnight of the
            // following day.
            Assert.Null(_handler.CreateAppointment("Abnahme", "Bauabnahme", true, new DateTime(2026, 5, 3, 14, 0, 0), new DateTime(2026, 5, 3), "Baustelle"));

            // The filter on ".item" skips the .defaultitemtype file that also lies in Kalender.
            var text = File.ReadAllText(Directory.GetFiles(Path.Combine(_store, "Postfach", "Kalender")).Single(f => f.EndsWith(".item")));
            Assert.Contains("Start: 2026-05-03T00:00:00", text);
            Assert.Contains("End: 2026-05-04T00:00:00", text);
            Assert.Contains("Location: Baustelle", text);
        }

        [Fact]
        public void Categories_AddTwiceAndCheckCaseSensitively()
        {
            Assert.Null(_handler.AddCategory("WinMail", CategoryColor.categoryColorGreen));
            // An existing category is swallowed by design.
            Assert.Null(_handler.AddCategory("winmail", CategoryColor.categoryColorRed));
            Assert.Equal(new[] { "WinMail|5" }, File.ReadAllLines(Path.Combine(_store, ".categories")));

            // Only Categories matters for the check, but the other properties are filled so that
            // none of them is null.
            var mail = new Mail { EntryId = "1", Sender = "", Body = "", Subject = "", Attachments = new(), Recipients = new(), Categories = new() { "WinMail" }, SentOn = DateTime.Today };
            Assert.True(_handler.IsCategoryAssigned(mail, "WinMail"));
            // Assigned categories are compared case-sensitively, unlike AddCategory, which treats
            // "winmail" as the same category.
            Assert.False(_handler.IsCategoryAssigned(mail, "winmail"));
        }
    }
}
