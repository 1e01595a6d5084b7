// Stand-in for Outlook (Microsoft.Office.Interop.Outlook): not Outlook. Items of a store folder (see Store.cs):
// each item is one file; Save writes it, Move/Copy/Delete move, copy or delete the file.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Text.RegularExpressions;

namespace Microsoft.Office.Interop.Outlook
{
    /// <summary>
    /// Filters and sorts a folder's loaded items in memory. The item classes keep their properties
    /// as strings in one case-insensitive dictionary, with dates in a fixed invariant format and an
    /// unset date read as 1 January 4501. String properties set through Set raise propertyChange.
    /// Save raises write, which can cancel the save, and then afterWrite. Delete raises
    /// beforeDelete before the file is removed.
    /// </summary>
    public class Items : IEnumerable
    {
        private List<object> list;
        private readonly MAPIFolder folder;
        internal Items(List<object> items, MAPIFolder parent) { list = items; folder = parent; }

        public int Count => list.Count;
        public object this[object index] => list[Convert.ToInt32(index) - 1];
        /// <summary>
        /// Stored but never read by Restrict, Sort or enumeration in this stub, whereas Outlook
        /// expands recurring appointments into their occurrences when it is true.
        /// </summary>
        public bool IncludeRecurrences { get; set; }
        public IEnumerator GetEnumerator() => list.GetEnumerator();

        public object Add(object type = null)
        {
            var item = (OutlookItem)new Application().CreateItem((OlItemType)Convert.ToInt32(type ?? OlItemType.olMailItem));
            item.FolderDir = folder.Dir;
            return item;
        }

        /// <summary>Filter like "[ReceivedTime] >= '05.03.2024'" on an item property or a user property; conditions joined by AND.</summary>
        public Items Restrict(string filter)
        {
            // Only AND joins are split here; OR and NOT are not treated as operators as they are
            // in Outlook, and each condition needs a bracketed property name and a quoted value.
            // Dates are read only in the three fixed formats of ParseDate, not in the user's
            // locale format as Outlook reads them.
            var conditions = Regex.Split(filter, @"\s+AND\s+", RegexOptions.IgnoreCase)
                .Select(c => Regex.Match(c, @"^\s*\[(\w+)\]\s*(>=|<=|<>|=|>|<)\s*'(.*)'\s*$"))
                .ToList();
            if (conditions.Any(m => !m.Success)) throw new ArgumentException("Cannot parse the condition: " + filter);
            return new Items(list.Where(item => conditions.All(m => Matches(item, m.Groups[1].Value, m.Groups[2].Value, m.Groups[3].Value))).ToList(), folder);
        }

        public void Sort(string property, object descending = null)
        {
            string name = property.Trim('[', ']');
            var sorted = list.OrderBy(i => i.GetType().GetProperty(name)?.GetValue(i) as IComparable);
            list = (descending is bool d && d ? sorted.Reverse() : sorted).ToList();
        }

        private static bool Matches(object item, string property, string op, string text)
        {
            var prop = item.GetType().GetProperty(property);
            object value;
            if (prop != null) value = prop.GetValue(item);
            else if (!((OutlookItem)item).Props.TryGetValue(UserProperties.Key(property), out var user)) return false;
            else value = user; // a user property of that name
            int cmp = value is DateTime date ? date.CompareTo(ParseDate(text))
                : string.Compare(Convert.ToString(value, CultureInfo.InvariantCulture), text, StringComparison.OrdinalIgnoreCase);
            switch (op)
            {
                case ">=": return cmp >= 0;
                case "<=": return cmp <= 0;
                case ">": return cmp > 0;
                case "<": return cmp < 0;
                case "<>": return cmp != 0;
                default: return cmp == 0;
            }
        }

        private static DateTime ParseDate(string text) =>
            DateTime.ParseExact(text, new[] { "dd.MM.yyyy HH:mm", "dd.MM.yyyy", "yyyy-MM-ddTHH:mm:ss" }, CultureInfo.InvariantCulture, DateTimeStyles.None);
    }

    /// <summary>Common part of the stand-in's items: a property bag kept in the item's file.</summary>
    public abstract partial class OutlookItem
    {
        internal Dictionary<string, string> Props = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        internal string File;
        internal string FolderDir;
        internal abstract OlItemType ItemType { get; }

        protected string Get([CallerMemberName] string name = null) => Props.TryGetValue(name, out var v) ? v : null;
        protected void Set(string value, [CallerMemberName] string name = null)
        {
            if (value == null) Props.Remove(name); else Props[name] = value;
            propertyChange?.Invoke(name);
        }
        protected DateTime GetDate([CallerMemberName] string name = null) =>
            Props.TryGetValue(name, out var v) ? DateTime.Parse(v, CultureInfo.InvariantCulture) : new DateTime(4501, 1, 1);
        protected void SetDate(DateTime value, [CallerMemberName] string name = null) => Props[name] = value.ToString("yyyy-MM-ddTHH:mm:ss", CultureInfo.InvariantCulture);

        public string EntryID => File == null ? null : Store.EntryId(File);
        public string MessageClass { get => Get(); set => Set(value); }
        public string Subject { get => Get(); set => Set(value); }
        public string Body { get => Get(); set => Set(value); }
        public string Categories { get => Get(); set => Set(value); }
        public UserProperties UserProperties => new UserProperties(this);
        public Attachments Attachments { get; internal set; } = new Attachments(new List<Attachment>());
        public MAPIFolder Parent => new Folder(Path.GetDirectoryName(File ?? Path.Combine(DefaultFolder(), "x")));

        /// <summary>An unsaved item goes to the first folder whose default item type fits, like Outlook's default folders.</summary>
        private string DefaultFolder()
        {
            if (FolderDir != null) return FolderDir;
            var dir = Directory.GetDirectories(Store.Root, "*", SearchOption.AllDirectories).OrderBy(d => d)
                .FirstOrDefault(d => new Folder(d).DefaultItemType == ItemType && Path.GetDirectoryName(d) != Store.Root.TrimEnd(Path.DirectorySeparatorChar));
            return dir ?? throw Store.NotFound("default folder of " + ItemType);
        }

        public void Save()
        {
            bool cancel = false;
            write?.Invoke(ref cancel);
            if (cancel) return;
            if (File == null) File = Store.NewItemFile(DefaultFolder());
            Store.SaveItem(this);
            afterWrite?.Invoke();
        }

        public object Move(MAPIFolder destFldr)
        {
            var old = File;
            File = Store.NewItemFile(destFldr.Dir);
            Store.SaveItem(this);
            if (old != null) System.IO.File.Delete(old);
            return this;
        }

        public object Copy()
        {
            var copy = (OutlookItem)Activator.CreateInstance(GetType());
            copy.Props = new Dictionary<string, string>(Props, StringComparer.OrdinalIgnoreCase);
            copy.Attachments = Attachments;
            copy.FolderDir = File == null ? FolderDir : Path.GetDirectoryName(File);
            copy.Save();
            return copy;
        }

        public void Delete()
        {
            bool cancel = false;
            beforeDelete?.Invoke(this, ref cancel);
            if (!cancel && File != null) System.IO.File.Delete(File);
        }

        /// <summary>Writes the item in the stand-in's own text format (not a .msg file).</summary>
        public void SaveAs(string Path, object Type = null) => Store.SaveItem(this, Path);
    }

    public partial class MailItem : OutlookItem
    {
        public MailItem() { MessageClass = "IPM.Note"; }
        internal override OlItemType ItemType => OlItemType.olMailItem;
        public DateTime SentOn { get => GetDate(); set => SetDate(value); }
        public DateTime ReceivedTime { get => GetDate(); set => SetDate(value); }
        public string SenderEmailAddress { get => Get(); set => Set(value); }
        public AddressEntry Sender { get => new AddressEntry { Address = SenderEmailAddress }; set => SenderEmailAddress = value?.Address; }
        public string To { get => Get(); set => Set(value); }
        public Recipients Recipients => new Recipients((To ?? "").Split(';').Select(a => a.Trim()).Where(a => a.Length > 0));
    }

    public partial class AppointmentItem : OutlookItem, _AppointmentItem
    {
        public AppointmentItem() { MessageClass = "IPM.Appointment"; }
        internal override OlItemType ItemType => OlItemType.olAppointmentItem;
        public bool AllDayEvent { get => Get() == "True"; set => Set(value.ToString()); }
        public DateTime Start { get => GetDate(); set => SetDate(value); }
        public DateTime End { get => GetDate(); set => SetDate(value); }
        public string Location { get => Get(); set => Set(value); }
        public string GlobalAppointmentID => Get() ?? (Props["GlobalAppointmentID"] = Guid.NewGuid().ToString("N"));
    }

    public partial class ContactItem : OutlookItem
    {
        public ContactItem() { MessageClass = "IPM.Contact"; }
        internal override OlItemType ItemType => OlItemType.olContactItem;
        public string CustomerID { get => Get(); set => Set(value); }
        public string FirstName { get => Get(); set => Set(value); }
        public string LastName { get => Get(); set => Set(value); }
        public string FullName
        {
            get => string.Join(" ", new[] { FirstName, LastName }.Where(n => !string.IsNullOrEmpty(n)));
            set { int i = (value ?? "").LastIndexOf(' '); FirstName = i < 0 ? null : value.Substring(0, i); LastName = i < 0 ? value : value.Substring(i + 1); }
        }
        public string Title { get => Get(); set => Set(value); }
        public string CompanyName { get => Get(); set => Set(value); }
        public string AssistantName { get => Get(); set => Set(value); }
        public string Email1Address { get => Get(); set => Set(value); }
        public string Email2Address { get => Get(); set => Set(value); }
        public string BusinessAddressStreet { get => Get(); set => Set(value); }
        public string BusinessAddressState { get => Get(); set => Set(value); }
        public string BusinessAddressCity { get => Get(); set => Set(value); }
        public string BusinessAddressPostOfficeBox { get => Get(); set => Set(value); }
        public string BusinessAddressPostalCode { get => Get(); set => Set(value); }
        public string BusinessTelephoneNumber { get => Get(); set => Set(value); }
        public string Business2TelephoneNumber { get => Get(); set => Set(value); }
        public string MobileTelephoneNumber { get => Get(); set => Set(value); }
        public string BusinessFaxNumber { get => Get(); set => Set(value); }
        public string BillingInformation { get => Get(); set => Set(value); }
        public string OrganizationalIDNumber { get => Get(); set => Set(value); }
        public string WebPage { get => Get(); set => Set(value); }
        public string User1 { get => Get(); set => Set(value); }
        public string User2 { get => Get(); set => Set(value); }
        public string User3 { get => Get(); set => Set(value); }
        public string User4 { get => Get(); set => Set(value); }
        public string PagerNumber { get => Get(); set => Set(value); }
        public DateTime Birthday { get => GetDate(); set => SetDate(value); }
        public string RadioTelephoneNumber { get => Get(); set => Set(value); }
        public string HomeAddressStreet { get => Get(); set => Set(value); }
        public string HomeAddressState { get => Get(); set => Set(value); }
        public string HomeTelephoneNumber { get => Get(); set => Set(value); }
        public string HomeFaxNumber { get => Get(); set => Set(value); }
        public string Department { get => Get(); set => Set(value); }
        public string Children { get => Get(); set => Set(value); }
    }

    public class Attachment
    {
        internal readonly byte[] Data;
        internal Attachment(int index, string fileName, byte[] data) { Index = index; FileName = fileName; Data = data; }
        public int Index { get; }
        public string FileName { get; }
        public string DisplayName => FileName;
        public void SaveAsFile(string path) => System.IO.File.WriteAllBytes(path, Data);
    }

    public class Attachments : IEnumerable
    {
        private readonly List<Attachment> list;
        internal Attachments(List<Attachment> attachments) { list = attachments; }
        public int Count => list.Count;
        public Attachment this[object index] => list[Convert.ToInt32(index) - 1];
        public IEnumerator GetEnumerator() => list.GetEnumerator();

        /// <summary>Attaches a file (Source is its path); the attachment is named after the file unless DisplayName is given.</summary>
        public Attachment Add(object Source, object Type = null, object Position = null, object DisplayName = null)
        {
            var path = Convert.ToString(Source);
            var name = DisplayName as string ?? System.IO.Path.GetFileName(path);
            var attachment = new Attachment(list.Count + 1, name, System.IO.File.ReadAllBytes(path));
            list.Add(attachment);
            return attachment;
        }
    }
}
