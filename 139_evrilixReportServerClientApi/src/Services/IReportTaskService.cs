using System.Collections.Generic;
using System.Threading;
using System.Threading.Tasks;
using evrilix.ReportServer.ClientApi.Objects;

namespace evrilix.ReportServer.ClientApi.Services
{
    /// <summary>
    /// Lists, reads, runs and deletes report tasks; new tasks are made here and saved through the task itself.
    /// </summary>
    public interface IReportTaskService
    {
        ReportTask NewTask(ReportTemplate reportTemplate, ExportProfileBase exportOrPrinterProfile);
        Task<ReportTask> GetByIdAsync(string taskId);
        Task<IEnumerable<ReportTask>> GetAllAsync();
        Task DeleteTaskAsync(string taskId);
        Task RunTaskAsync(string taskId, IDictionary<string, object> parameters = null);
        Task RunTaskAsync(string taskId, CancellationToken cancellationToken, IDictionary<string, object> parameters = null);
    }

    /// <summary>
    /// The calls of ReportTask and of its triggers and actions.
    /// </summary>
    internal interface IReportTaskServiceInternal : IReportTaskService
    {
        Task CreateOrUpdateTaskAsync(ReportTask task);
        Task<IEnumerable<ReportDataParameter>> GetParametersOfTaskAsync(ReportTask reportTask);
        Task<IEnumerable<ReportTaskTrigger>> GetTriggersOfTaskAsync(ReportTask task);
        Task CreateOrUpdateTriggerOfTaskAsync(ReportTask task, ReportTaskTrigger trigger);
        Task DeleteTriggerOfTaskAsync(string taskId, string triggerId);
        Task<IEnumerable<ReportTaskAction>> GetActionsOfTaskAsync(ReportTask task);
        Task CreateOrUpdateActionOfTaskAsync(ReportTask task, ReportTaskAction action);
        Task DeleteActionOfTaskAsync(string taskId, string actionId);
    }
}
