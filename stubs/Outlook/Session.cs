// Stand-in for Outlook (Microsoft.Office.Interop.Outlook): not Outlook. Application, NameSpace, folders and categories
// over the store folder described in Store.cs.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;

namespace Microsoft.Office.Interop.Outlook
{
    /// <summary>
    /// Maps Outlook's application, namespace, folder, category and recipient objects onto
    /// directories and files under Store.Root. A folder is a directory, and its default item type
    /// comes from its .defaultitemtype file or is mail when that file is absent.
    /// </summary>
    public enum OlItemType { olMailItem = 0, olAppointmentItem = 1, olContactItem = 2, olTaskItem = 3, olJournalItem = 4, olNoteItem = 5, olPostItem = 6, olDistributionListItem = 7 }
    public enum OlDefaultFolders { olFolderDeletedItems = 3, olFolderOutbox = 4, olFolderSentMail = 5, olFolderInbox = 6, olFolderCalendar = 9, olFolderContacts = 10, olFolderTasks = 13, olFolderDrafts = 16 }
    public enum OlCategoryColor { olCategoryColorNone = 0, olCategoryColorRed = 1, olCategoryColorOrange = 2, olCategoryColorPeach = 3, olCategoryColorYellow = 4, olCategoryColorGreen = 5, olCategoryColorTeal = 6, olCategoryColorOlive = 7, olCategoryColorBlue = 8, olCategoryColorPurple = 9, olCategoryColorGray = 13 }

    [ComVisible(true), ProgId("Outlook.Application"), Guid("0006F03A-0000-0000-C000-000000000046")]
    public class Application
    {
        /// <summary>
        /// A fixed value, not the version of an installed Outlook.
        /// </summary>
        public string Version => "16.0.0.0";
        public NameSpace Session { get; } = new NameSpace();
        /// <summary>
        /// The type argument is ignored, whereas Outlook accepts only "MAPI".
        /// </summary>
        public NameSpace GetNamespace(string type) => Session;

        /// <summary>The explorer window: there is none here, so nothing is ever selected in it.</summary>
        public Explorer ActiveExplorer() => new Explorer();

        /// <summary>
        /// Task, journal, note, post and distribution list types all give a MailItem here, whereas
        /// Outlook creates an item of the requested type.
        /// </summary>
        public object CreateItem(OlItemType itemType)
        {
            switch (itemType)
            {
                case OlItemType.olContactItem: return new ContactItem();
                case OlItemType.olAppointmentItem: return new AppointmentItem();
                default: return new MailItem();
            }
        }
    }

    public class Explorer
    {
        public Selection Selection { get; } = new Selection();
    }

    public class Selection : IEnumerable
    {
        private readonly List<object> list = new List<object>();
        public int Count => list.Count;
        public object this[object index] => list[Convert.ToInt32(index) - 1];
        public IEnumerator GetEnumerator() => list.GetEnumerator();
    }

    public class NameSpace
    {
        public Folders Folders => new Folders(Store.Root);
        public Categories Categories { get; } = new Categories();
        /// <summary>
        /// Built from the operating system user name, not taken from the Outlook profile as Outlook
        /// does.
        /// </summary>
        public Recipient CurrentUser => new Recipient(Environment.UserName + "@localhost");

        public MAPIFolder GetFolderFromID(string entryIDFolder, object entryIDStore = null)
        {
            var dir = Store.FullPath(entryIDFolder ?? "");
            if (string.IsNullOrEmpty(entryIDFolder) || !Directory.Exists(dir)) throw Store.NotFound(entryIDFolder);
            return new Folder(dir);
        }

        public dynamic GetItemFromID(string entryIDItem, object entryIDStore = null)
        {
            var file = Store.FullPath(entryIDItem ?? "");
            if (string.IsNullOrEmpty(entryIDItem) || !File.Exists(file)) throw Store.NotFound(entryIDItem);
            return Store.LoadItem(file);
        }

        public Recipient CreateRecipient(string recipientName) => new Recipient(recipientName);

        /// <summary>
        /// A mail folder is the folder of the first store named after its kind ("Inbox", "SentMail", …), created on first use;
        /// the calendar, contacts and tasks are the first folder of the store (depth first) that holds their item type.
        /// </summary>
        public MAPIFolder GetDefaultFolder(OlDefaultFolders folderType)
        {
            var itemType = folderType == OlDefaultFolders.olFolderCalendar ? OlItemType.olAppointmentItem
                : folderType == OlDefaultFolders.olFolderContacts ? OlItemType.olContactItem
                : folderType == OlDefaultFolders.olFolderTasks ? OlItemType.olTaskItem : OlItemType.olMailItem;
            if (itemType == OlItemType.olMailItem)
            {
                var store = Directory.GetDirectories(Store.Root).OrderBy(d => d).FirstOrDefault() ?? Path.Combine(Store.Root, "Postfach");
                var mailDir = Path.Combine(store, folderType.ToString().Substring("olFolder".Length));
                Directory.CreateDirectory(mailDir);
                return new Folder(mailDir);
            }
            var dir = Directory.Exists(Store.Root) ? Directory.GetDirectories(Store.Root, "*", SearchOption.AllDirectories).OrderBy(d => d)
                .FirstOrDefault(d => new Folder(d).DefaultItemType == itemType) : null;
            return dir != null ? new Folder(dir) : throw Store.NotFound(folderType.ToString());
        }

        // A local store has no Exchange mailboxes of other users.
        public MAPIFolder GetSharedDefaultFolder(Recipient recipient, OlDefaultFolders folderType) => throw Store.NotFound(recipient.Address);
    }

    public class MAPIFolder
    {
        internal readonly string Dir;
        internal MAPIFolder(string dir) { Dir = dir; }

        public string EntryID => Store.EntryId(Dir);
        public string Name => Path.GetFileName(Dir);
        public string StoreID => EntryID.Split('/')[0];
        public string FolderPath => "\\\\" + EntryID.Replace('/', '\\');
        public Folders Folders => new Folders(Dir);
        public Items Items => new Items(Directory.GetFiles(Dir, "*.item").OrderBy(f => f).Select(Store.LoadItem).ToList(), this);

        public OlItemType DefaultItemType
        {
            get
            {
                var file = Path.Combine(Dir, ".defaultitemtype");
                return File.Exists(file) ? (OlItemType)int.Parse(File.ReadAllText(file).Trim()) : OlItemType.olMailItem;
            }
        }
    }

    public class Folder : MAPIFolder
    {
        internal Folder(string dir) : base(dir) { }
    }

    public class Folders : IEnumerable
    {
        private readonly List<Folder> list;
        internal Folders(string dir) { list = Directory.GetDirectories(dir).OrderBy(d => d).Select(d => new Folder(d)).ToList(); }

        public int Count => list.Count;

        /// <summary>1-based position or folder name, as in Outlook.</summary>
        public MAPIFolder this[object index]
        {
            get
            {
                if (index is string name)
                    return list.FirstOrDefault(f => f.Name.Equals(name, StringComparison.OrdinalIgnoreCase)) ?? throw Store.NotFound(name);
                return list[Convert.ToInt32(index) - 1];
            }
        }

        public IEnumerator GetEnumerator() => list.GetEnumerator();
    }

    public class Category
    {
        public string Name { get; internal set; }
        public OlCategoryColor Color { get; internal set; }
    }

    /// <summary>The category list of the store, in the file ".categories" (lines "name|color").</summary>
    public class Categories : IEnumerable
    {
        private static string FileName => Path.Combine(Store.Root, ".categories");

        private List<Category> Read() => File.Exists(FileName)
            ? File.ReadAllLines(FileName).Where(l => l.Contains("|")).Select(l => new Category { Name = l.Split('|')[0], Color = (OlCategoryColor)int.Parse(l.Split('|')[1]) }).ToList()
            : new List<Category>();

        public int Count => Read().Count;

        public Category this[object index] =>
            index is string name ? Read().FirstOrDefault(c => c.Name.Equals(name, StringComparison.OrdinalIgnoreCase)) ?? throw Store.NotFound(name)
                                 : Read()[Convert.ToInt32(index) - 1];

        public Category Add(string name, object color = null, object shortcutKey = null)
        {
            if (Read().Any(c => c.Name.Equals(name, StringComparison.OrdinalIgnoreCase)))
                throw new COMException("A category with this name already exists: " + name);
            var category = new Category { Name = name, Color = (OlCategoryColor)Convert.ToInt32(color ?? 0) };
            File.AppendAllLines(FileName, new[] { name + "|" + (int)category.Color });
            return category;
        }

        public IEnumerator GetEnumerator() => Read().GetEnumerator();
    }

    public class ExchangeUser { }

    public class AddressEntry
    {
        public string Address { get; internal set; }
        /// <summary>"SMTP": the stand-in's store is a local one, not an Exchange mailbox.</summary>
        public string Type => "SMTP";
        public ExchangeUser GetExchangeUser() => null;
    }

    public class Recipient
    {
        internal Recipient(string address) { Address = address; AddressEntry = new AddressEntry { Address = address }; }
        public string Address { get; }
        public string Name => Address;
        public AddressEntry AddressEntry { get; }
        public bool Resolved { get; private set; }
        /// <summary>The stand-in has no address book: nothing resolves.</summary>
        public bool Resolve() => Resolved = false;
    }

    public class Recipients : IEnumerable
    {
        private readonly List<Recipient> list;
        internal Recipients(IEnumerable<string> addresses) { list = addresses.Select(a => new Recipient(a)).ToList(); }
        public int Count => list.Count;
        public Recipient this[object index] => list[Convert.ToInt32(index) - 1];
        public IEnumerator GetEnumerator() => list.GetEnumerator();
    }
}
