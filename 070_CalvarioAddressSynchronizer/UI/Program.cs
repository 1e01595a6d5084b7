using System;
using System.Globalization;
using System.IO;
using Calvario.AddressSynchronizer;
using Calvario.AddressSynchronizer.DataSource.MsSqlDb;
using Calvario.AddressSynchronizer.Target.Outlook;

namespace Codex.AddressSynchronizer.UI
{
    /// <summary>
    /// Syncs the changed Velvelor addresses (or employees) into an Outlook contact folder and keeps the day of the last
    /// successful run in a file, so the next run takes only what changed since; the day, because the address source
    /// compares its change dates (dd.MM.yyyy) by day and would miss a change made later on the day of a run.
    /// Codex.AddressSynchronizer.UI --ConnectionString "..." --Folder &lt;EntryID&gt; [--Category Velvelor]
    ///   [--Source Adressen|Mitarbeiter] [--TablePrefix SKunde_] [--OutlookPrefix Hannover] [--CompanyNumber 1] [--StateFile path]
    /// </summary>
    public static class Program
    {
        public static int Main(string[] args)
        {
            string Arg(string name, string defaultValue = null)
            {
                int i = Array.FindIndex(args, a => a.Equals("--" + name, StringComparison.OrdinalIgnoreCase));
                return i >= 0 && i + 1 < args.Length ? args[i + 1] : defaultValue;
            }

            string connectionString = Arg("ConnectionString"), folder = Arg("Folder");
            if (connectionString == null || folder == null)
            {
                Console.Error.WriteLine("Codex.AddressSynchronizer.UI --ConnectionString <cs> --Folder <Outlook folder EntryID> [--Category c] [--Source Adressen|Mitarbeiter] [--TablePrefix p] [--OutlookPrefix p] [--CompanyNumber n] [--StateFile f]");
                return 2;
            }
            string source = Arg("Source", "Adressen");
            string stateFile = Arg("StateFile", Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Codex", "AddressSynchronizer", source + ".timestamp"));
            DateTime lastTimeStamp = File.Exists(stateFile)
                ? DateTime.Parse(File.ReadAllText(stateFile).Trim(), CultureInfo.InvariantCulture, DateTimeStyles.RoundtripKind)
                : DateTime.MinValue;

            using BaseContext dataSource = source.Equals("Mitarbeiter", StringComparison.OrdinalIgnoreCase)
                ? new MitarbContext(connectionString, Arg("TablePrefix", ""), Arg("OutlookPrefix"), Arg("CompanyNumber"))
                : new AdressContext(connectionString, Arg("TablePrefix", ""), Arg("OutlookPrefix"), Arg("CompanyNumber"));
            using var target = new OutlookTarget<int>(folder);

            DateTime newTimeStamp = new Synchronizer<int, DateTime>(dataSource, target).Synchronize(lastTimeStamp, Arg("Category", ""));

            Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(stateFile)));
            File.WriteAllText(stateFile, newTimeStamp.Date.ToString("o", CultureInfo.InvariantCulture));
            Console.WriteLine($"{source}: synchronized changes since {lastTimeStamp:o} into Outlook folder {folder}; next run from {newTimeStamp.Date:o}");
            return 0;
        }
    }
}
