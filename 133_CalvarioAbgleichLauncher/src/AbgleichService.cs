/*
 * Starts the external AbgleichVelvelor console program with arguments built from LauncherSettings
 * and completes with the program's exit code. RunAbgleich locates the executable and quotes each
 * text value through EscapeArg. It sets window visibility from ShowConsole and turns the process
 * Exited event into an awaitable task.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Text;
using System.Threading.Tasks;
using Calvario.AbgleichLauncher.Contract;


namespace Calvario.AbgleichLauncher
{
  public class AbgleichService
  {
    // wird im Konstruktor initialisiert
    private readonly LauncherSettings _launcherSettings;


    public AbgleichService(LauncherSettings launcherSettings)
    {
      _launcherSettings = launcherSettings;
    }


    public async Task<int> RunAbgleich()
    {
      // Aufrufpfad ermitteln
      const string fileStr = "AbgleichVelvelor.Console.exe";
      var commonAppDir = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData);
      var progDir = Path.Combine(commonAppDir, @"Calvario\Client\Velvelor\AbgleichVelvelor.Console");
      var programOrgPath = Path.Combine(progDir, fileStr);

      // sicherstellen, daß Programm vorhanden ist
      if (!File.Exists(programOrgPath))
      {
        // A missing executable surfaces here as FileNotFoundException before any process is
        // started.
        throw new FileNotFoundException("Die Programm-Datei " + programOrgPath + " wurde nicht gefunden.");
      }
      // Text values are wrapped in double quotes and escaped. FirmenNr and the Perform flags are
      // appended unquoted, with booleans rendered as True or False.
      string argStr = @"--KundenNummer=""" + EscapeArg(_launcherSettings.CalvarioKundenNr) +
                      @""" --SqlServer=""" + EscapeArg(_launcherSettings.SqlServer) +
                      @""" --SqlUser=""" + EscapeArg(_launcherSettings.SqlUser) +
                      @""" --SqlPassword=""" + EscapeArg(_launcherSettings.SqlPassword) + @"""" +
                      $@" --FirmenNr={_launcherSettings.FirmenNr}" +
                      $@" --DokuPath=""{EscapeArg(_launcherSettings.DokuPath)}""" +
                      $@" --VelvelorServerPath=""{EscapeArg(_launcherSettings.VelvelorServerPath)}""" +
                      $@" --PerformDbUpdate={_launcherSettings.PerformDbUpdate}" +
                      $@" --PerformAbgleich={_launcherSettings.PerformAbgleich}" +
                      $@" --PerformWebSync={_launcherSettings.PerformWebSync}";

      string kennungServices = "";
      string passwordServices = "";

      // The console closes on error exactly when it is hidden.
      bool closeConsoleOnError = !_launcherSettings.ShowConsole;
      argStr += $@" --KennungServices=""{kennungServices}"" --PasswordServices=""{passwordServices}"" --CloseConsoleOnError={closeConsoleOnError}";

      var tcs = new TaskCompletionSource<int>();
      var proc = new Process();
      proc.StartInfo.FileName = programOrgPath;
      proc.StartInfo.Arguments = argStr;

      if (!_launcherSettings.ShowConsole)
      {
        proc.StartInfo.UseShellExecute = false;
        proc.StartInfo.CreateNoWindow = true;
      }

      // Exited is raised only if EnableRaisingEvents is set before Start. The handler completes
      // tcs with the exit code, which the awaited task then returns.
      proc.EnableRaisingEvents = true;
      proc.Exited += (sender, e) =>
      {
        var prc = (Process)sender;
        tcs.SetResult(prc.ExitCode);
      };
      proc.Start();

      return await tcs.Task;
    }


    // maskiert einen Wert für die Verwendung innerhalb eines in Anführungszeichen gesetzten Arguments
    private static string EscapeArg(object value)
    {
      var text = value?.ToString();
      if (string.IsNullOrEmpty(text))
      {
        return "";
      }

      var sb = new StringBuilder();
      // Backslashes are counted instead of copied because their escaping depends on what follows:
      // they are doubled before a quote and kept literal before any other character.
      int backslashes = 0;
      foreach (var c in text)
      {
        if (c == '\\')
        {
          backslashes++;
          continue;
        }
        if (c == '"')
        {
          // Example: a\"b has one pending backslash, so three backslashes plus the quote are
          // written, giving a\\\"b, which the Windows argument parser reads back as a\"b.
          sb.Append('\\', backslashes * 2 + 1);
          sb.Append('"');
        }
        else
        {
          sb.Append('\\', backslashes);
          sb.Append(c);
        }
        backslashes = 0;
      }
      // Trailing backslashes are doubled so they do not escape the closing quote: C:\dir\ becomes
      // C:\dir\\.
      sb.Append('\\', backslashes * 2);
      return sb.ToString();
    }
  }
}
