using System;
using System.Threading.Tasks;
using Microsoft.Extensions.Logging;
using Calvario.AbgleichLauncher.Events;
using Calvario.AbgleichLauncher.Utils;
using Calvario.AbgleichLauncher.Workflow;
using Calvario.Configuration.Contract;


namespace Calvario.AbgleichLauncher
{
  /// <summary>
  /// Mit dieser Klasse wird der Workflow implementiert, der durch die
  /// Abgleich-Start-Zeit gesteuert wird.
  /// </summary>
  internal class LauncherWorker
  {
    // Sobald der Windows-Dienst gestartet wird, soll zyklisch
    // folgender Abgleich-Ablauf im Hintergrund stattfinden:
    //  - solange noch nicht die korrekte(n) "Abgleich-Start-Zeit(en)" vorliegt/vorliegen,
    //    darf kein Abgleich gestartet werden und der Thread wird solange "geparkt"
    //  - sobald die korrekte(n) "Abgleich-Start-Zeit(en)" vorliegt/vorliegen, wird der Velvelor-
    //    Datenabgleich gestartet

    // Identifiziert die aktuelle Workflow-Instanz für die interne Fehlerbehandlung
    private readonly string _guid;

    // wird im Konstruktor initialisiert
    private readonly ILogger _logger;
    private readonly Workflow.LauncherWorkflow _workflow;
    private readonly ISettings _velvelorGlobalSettings;
    private readonly AbgleichService _abgleichService;



    /// <summary>
    /// All workflow event handlers are attached here; they catch and log every exception so a
    /// failure never stops the cycle.
    /// </summary>
    public LauncherWorker(ILogger logger, Workflow.LauncherWorkflow workflow,
                          ISettings velvelorGlobalSettings, AbgleichService abgleichService)
    {
      _guid = Guid.NewGuid().ToString();

      _logger = logger;
      _workflow = workflow;
      _workflow.StateTransitioned += OnStateTransitioned;
      _workflow.CheckSyncStartTime += OnCheckSyncStartTime;
      _workflow.WaitUntilSyncStart += OnWaitUntilSyncStart;
      _workflow.StartSync += OnStartSync;
      _workflow.Pause += OnPause;
      _velvelorGlobalSettings = velvelorGlobalSettings;
      _abgleichService = abgleichService;
    }


    private void OnStateTransitioned(object sender, StateTransitionEventArgs e)
    {
      var message = $"Zustandsübergang: Auslöser: {e.TriggerName}, vorheriger Zustand: {e.SourceState}, neuer Zustand: {e.DestState}";
      _logger.LogDebug(message);
    }


    // überprüft, ob der nächste AbgleichStart ausgeführt werden soll
    private void OnCheckSyncStartTime(object sender, CheckSyncStartTimeEventArgs e)
    {
		try
		{
		  // die bisher für den nächsten Abgleich vorgesehene Uhrzeit aus der DB lesen
		  bool naechsterAbgleichExists = _velvelorGlobalSettings.TryReadSetting<DateTime>("AbgleichVelvelor", "NaechsterAbgleich", out var naechsterAbgleich);
		  // A missing entry counts as due, so a sync starts at once.
		  if (!naechsterAbgleichExists)
		  {
			// gibt noch keinen gültigen Eintrag als nächsten Abgleich. Es wird deshalb sofort mit dem Abgleich begonnen.
			e.StartTimeReached = true;
			return;
		  }

		  e.StartTimeReached = DateTime.Now >= naechsterAbgleich;
		}
		catch (Exception ex)
		{
		  // On error StartTimeReached stays false, so the workflow goes on to waiting instead of
		  // syncing.
		  _logger.LogError(ex, "Fehler in LauncherWorker.OnCheckSyncStartTime");
		}
    }


    private async Task OnWaitUntilSyncStart(object sender, EventArgs e)
    {
		try
		{
		  // Zeitdifferenz (in Millisekunden) bis zur Abgleich-Start-Zeit ermitteln
		  bool naechsterAbgleichExists = _velvelorGlobalSettings.TryReadSetting<DateTime>("AbgleichVelvelor", "NaechsterAbgleich", out var naechsterAbgleich);
		  // With no entry it returns at once and the workflow checks again immediately.
		  if (!naechsterAbgleichExists)
		  {
            // für den nächsten Abgleich liegt derzeit keine DateTime (eine definierte Abgleichszeit) vor
			return;
		  }
		  if (DateTime.Now >= naechsterAbgleich)
		  {
			// die angeforderte Abgleichszeit wurde erreicht
			return;
		  }
		  // The wait is computed from the stored time, e.g. 90 s left gives a delay of 90000 ms.
		  await Task.Delay((int)Math.Min((naechsterAbgleich - DateTime.Now).TotalMilliseconds, int.MaxValue));
		}
		catch (Exception ex)
		{
		  _logger.LogError(ex, "Fehler in LauncherWorker.OnWaitUntilSyncStart");
		  await Task.Delay(30 * 1000);
		}
    }


    private async Task OnStartSync(object sender, StartSyncEventArgs e)
    {
		try
		{
		  var exitCode = await _abgleichService.RunAbgleich();
		  // Only exit code 1 counts as cancelled and leads to the pause; any other code, or an
		  // exception, counts as done.
		  e.SyncCancelled = exitCode == 1;
		}
		catch (Exception ex)
		{
		  _logger.LogError(ex, "Fehler in LauncherWorker.OnStartSync");
		  await Task.Delay(30 * 1000);
		}
    }
    
    
    private async Task OnPause(object sender, EventArgs e)
    {
      try
      {
        // bis zum nächsten Abgleich-Check etwas warten
        await Task.Delay(30 * 1000);
      }
      catch (Exception ex)
      {
        _logger.LogError(ex, "Fehler in LauncherWorker.OnPause");
      }
    }
  }
}
