// Stand-in for Outlook (Microsoft.Office.Interop.Outlook): not Outlook. The message store is a folder on disk:
// environment variable OUTLOOK_STANDIN_STORE (default: <LocalApplicationData>/OutlookStandIn). Each directory below
// it is a store, each directory below a store is a folder; a file ".defaultitemtype" in a folder holds its
// OlItemType number (none: mail). Each item is a file "*.item": lines "Name: value" (MessageClass IPM.Note /
// IPM.Contact / IPM.Appointment, Subject, SentOn, ReceivedTime as yyyy-MM-ddTHH:mm:ss, SenderEmailAddress,
// To "a@x; b@y", Categories, Attachment "file|base64", any other property by its name, user properties as
// User.<name>), a blank line, then the body. EntryIDs are the paths relative to the store folder.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;

namespace Microsoft.Office.Interop.Outlook
{
    internal static class Store
    {
        public static string Root
        {
            get
            {
                var dir = Environment.GetEnvironmentVariable("OUTLOOK_STANDIN_STORE");
                if (string.IsNullOrEmpty(dir))
                    dir = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "OutlookStandIn");
                Directory.CreateDirectory(dir);
                return dir;
            }
        }

        public static string FullPath(string entryId) => Path.Combine(Root, entryId.Replace('/', Path.DirectorySeparatorChar));

        public static string EntryId(string fullPath) =>
            fullPath.Substring(Root.TrimEnd(Path.DirectorySeparatorChar).Length + 1).Replace(Path.DirectorySeparatorChar, '/');

        // MAPI_E_NOT_FOUND, as Outlook reports an unknown EntryID.
        public static COMException NotFound(string what) =>
            new COMException("The object could not be found: " + what, unchecked((int)0x8004010F));

        public static object LoadItem(string file)
        {
            var props = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
            var attachments = new List<KeyValuePair<string, byte[]>>();
            var lines = File.ReadAllLines(file);
            int i = 0;
            for (; i < lines.Length && lines[i].Length > 0; i++)
            {
                int colon = lines[i].IndexOf(':');
                if (colon <= 0) continue;
                string name = lines[i].Substring(0, colon).Trim(), value = lines[i].Substring(colon + 1).Trim();
                if (name.Equals("Attachment", StringComparison.OrdinalIgnoreCase))
                {
                    var parts = value.Split('|');
                    attachments.Add(new KeyValuePair<string, byte[]>(parts[0], Convert.FromBase64String(parts.Length > 1 ? parts[1] : "")));
                }
                else props[name] = value.Replace("\\n", "\n");
            }
            props["Body"] = string.Join(Environment.NewLine, lines.Skip(i + 1));
            string cls = props.TryGetValue("MessageClass", out var c) ? c : "IPM.Note";
            OutlookItem item = cls.StartsWith("IPM.Contact") ? new ContactItem()
                : cls.StartsWith("IPM.Appointment") ? new AppointmentItem()
                : (OutlookItem)new MailItem();
            item.Props = props;
            item.File = file;
            item.Attachments = new Attachments(attachments.Select((a, n) => new Attachment(n + 1, a.Key, a.Value)).ToList());
            return item;
        }

        public static void SaveItem(OutlookItem item, string path = null)
        {
            var lines = item.Props.Where(p => p.Key != "Body").Select(p => p.Key + ": " + (p.Value ?? "").Replace("\r", "").Replace("\n", "\\n")).ToList();
            lines.AddRange(item.Attachments.Cast<Attachment>().Select(a => "Attachment: " + a.FileName + "|" + Convert.ToBase64String(a.Data)));
            lines.Add("");
            lines.Add(item.Props.TryGetValue("Body", out var body) ? body : "");
            File.WriteAllLines(path ?? item.File, lines);
        }

        public static string NewItemFile(string folderDir) => Path.Combine(folderDir, Guid.NewGuid().ToString("N") + ".item");
    }
}
