/*
 * Tests the Outlook item wrappers against a file-based Outlook store. Each test's constructor
 * points OUTLOOK_STANDIN_STORE at a fresh temp folder holding one mail item file, a.item, in
 * Postfach/Posteingang. Item fetches an item through Application.Session.GetItemFromID, using its
 * path in the store as the entry ID. The tests check four things: the factory returns a mail
 * wrapper that forwards members, Save raises PropertyChange, Write and AfterWrite in that order, a
 * Write handler can cancel the save, and anything that is not an Outlook item gives null.
 */
using System;
using System.Collections.Generic;
using System.IO;
using OutlookMessageWrapper;
using Xunit;
using Outlook = Microsoft.Office.Interop.Outlook;

namespace CS.Tests.Part051
{
    /// <summary>
    /// The item wrappers (051) around items of the Outlook stand-in's store: the factory picks the wrapper, which
    /// forwards the item's members and relays its events.
    /// </summary>
    [Collection("Outlook stand-in")]
    public class OutlookMessageItemFactoryTests : IDisposable
    {
        /// <summary>
        /// xUnit creates a new instance for each test, so each test gets its own folder and does
        /// not see another test's saves.
        /// </summary>
        private readonly string _store = Path.Combine(Path.GetTempPath(), "olstore-" + Guid.NewGuid().ToString("N"));
        private string Inbox => Path.Combine(_store, "Postfach", "Posteingang");

        public OutlookMessageItemFactoryTests()
        {
            Environment.SetEnvironmentVariable("OUTLOOK_STANDIN_STORE", _store);
            Directory.CreateDirectory(Inbox);
            // Item file layout: header lines, then a blank line, then the body.
            File.WriteAllLines(Path.Combine(Inbox, "a.item"), new[] { "Subject: Angebot", "SenderEmailAddress: kunde@bau.de", "", "Bitte um Angebot." });
        }

        public void Dispose() => Directory.Delete(_store, true);

        private static object Item(string entryId) => new Outlook.Application().Session.GetItemFromID(entryId);

        [Fact]
        public void MailWrapper_ForwardsMembersAndRelaysTheWriteEvents()
        {
            var wrapper = Assert.IsType<OutlookMailItem>(OutlookMessageItemFactory.GetMessageItem(Item("Postfach/Posteingang/a.item")));
            var events = new List<string>();
            wrapper.PropertyChange += name => events.Add("PropertyChange " + name);
            // Write passes cancel by reference, hence the ref lambda.
            wrapper.Write += (ref bool cancel) => events.Add("Write");
            wrapper.AfterWrite += () => events.Add("AfterWrite");

            Assert.Equal("Angebot", wrapper.Subject);
            Assert.Equal("Postfach/Posteingang/a.item", wrapper.EntryID);
            wrapper.Subject = "Angebot 4711";
            wrapper.Save();

            Assert.Equal(new[] { "PropertyChange Subject", "Write", "AfterWrite" }, events);
            Assert.Contains("Subject: Angebot 4711", File.ReadAllText(Path.Combine(Inbox, "a.item")));

            var reply = wrapper.Reply();
            // Reply puts "RE: " in front of the changed subject.
            Assert.Equal("RE: Angebot 4711", reply.Subject);
        }

        [Fact]
        public void WriteHandler_CancellingStopsTheSave()
        {
            var wrapper = OutlookMessageItemFactory.GetMessageItem(Item("Postfach/Posteingang/a.item"));
            wrapper.Write += (ref bool cancel) => cancel = true;

            wrapper.Subject = "geändert";
            wrapper.Save();

            Assert.Contains("Subject: Angebot", File.ReadAllText(Path.Combine(Inbox, "a.item")));
            Assert.DoesNotContain("geändert", File.ReadAllText(Path.Combine(Inbox, "a.item")));
        }

        [Fact]
        public void Factory_PicksTheWrapperByItemKind()
        {
            Assert.Equal("OutlookContactItem", OutlookMessageItemFactory.GetMessageItem(new Outlook.ContactItem()).GetType().Name);
            Assert.Equal("OutlookAppointmentItem", OutlookMessageItemFactory.GetMessageItem(new Outlook.AppointmentItem()).GetType().Name);
            Assert.Null(OutlookMessageItemFactory.GetMessageItem("kein Outlook-Element"));
            Assert.Null(OutlookMessageItemFactory.GetMessageItem(null));
        }
    }
}
