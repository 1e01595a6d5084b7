/*
 * Wires the launcher together by building the workflow, SQL Server settings taken from
 * LauncherSettings, and an AbgleichService, then passing them to a LauncherWorker. Start only
 * fires the first trigger, and GetDotGraph exposes the state machine's structure as DOT text.
 */
using Calvario.AbgleichLauncher.Contract;
using Microsoft.Extensions.Logging;


namespace Calvario.AbgleichLauncher
{
  public class LauncherService : ILauncherService
  {
    private readonly LauncherWorker _worker;
    private readonly Workflow.LauncherWorkflow _workflow;
    private readonly ILogger _logger;
    


    public LauncherService(ILogger logger, LauncherSettings settings)
    {
      _logger = logger;
      _workflow = new Workflow.LauncherWorkflow();

      // SqlServer-Einstellungen zusammensetzen
      Configuration.UserDbSettings sqlServerSettings = new Configuration.UserDbSettings(
        new Configuration.DbConnectionSettings
        {
          DbProvider = Configuration.DbProvider.SqlServer,
          Server = settings.SqlServer,
          UserId = settings.SqlUser,
          Password = settings.SqlPassword,
        },
        0,
        Configuration.Contract.SettingsDb.Velvelor,
        Configuration.Contract.UserScope.BusinessLogic);

      var abgleichService = new AbgleichService(settings);
      // The worker subscribes to the workflow events in its constructor, so creating it here means
      // its handlers are attached before Start can run.
      _worker = new LauncherWorker(_logger, _workflow, sqlServerSettings, abgleichService);
    }
    
    
    public void Start()
    {
      _workflow.Start();
    }


    public string GetDotGraph()
    {
      return _workflow.GetDotGraph();
    }
  }
}
