using Newtonsoft.Json;
using System;
using System.Threading.Tasks;

namespace evrilix.ReportServer.ClientApi.Objects
{
    /// <summary>
    /// Base class for report task triggers. (Not intended to be used directly.)
    /// </summary>
    public abstract class ReportTaskTrigger
    {
        private readonly IReportServerClientInternal _client;
        private readonly ReportTask _parentTask;

        /// <summary>
        /// Serialized although non-public. All timed triggers send "TimeTrigger" and differ only by
        /// IntervalType.
        /// </summary>
        [JsonProperty]
        protected abstract string TriggerType { get; }

        internal ReportTaskTrigger(ReportTask parentTask)
        {
            if (!parentTask.IsCreatedOnServer)
            {
                throw new InvalidOperationException("The task needs to be created on the server first. Please call CreateOrUpdateAsync first.");
            }
            _client = parentTask.Client;
            _parentTask = parentTask;   // The ID of this task will be fetched when this object is stored (through CreateOrUpdateAsync)
            this.Id = Globals.NULL_GUID;
        }

        /// <summary>
        /// Skips the stored-parent check and keeps Id and Name. IsCreatedOnServer is not copied, so
        /// it starts false.
        /// </summary>
        internal ReportTaskTrigger(ReportTaskTrigger templateForTrigger)   // Copy all values from the template
        {
            _client = templateForTrigger._client;
            _parentTask = templateForTrigger._parentTask;
            this.Id = templateForTrigger.Id;
            this.Name = templateForTrigger.Name;
        }

        /// <summary>
        /// Indicates whether the object is already present on the server (updates or sub tasks cannot be added if it isn't)
        /// </summary>
        [JsonIgnore]
        public bool IsCreatedOnServer { get; internal set; }

        internal ReportTask ParentTask { get { return _parentTask; } }

        internal IReportServerClientInternal Client { get { return _client; } }

        [JsonProperty]
        private string TaskId { get { return _parentTask.Id; } }

        /// <summary>
        /// The unique ID for this trigger. New triggers receive an empty ID (as <see cref="Globals.NULL_GUID" />) until they are stored on the server. This happens when you call the <see cref="CreateOrUpdateAsync"/> method. The ID is the default GUID representation as a string.
        /// </summary>
        public string Id { get; set; }

        /// <summary>
        /// The name of the trigger. This is displayed in the management interface.
        /// </summary>
        public string Name { get; set; }

        /// <summary>
        /// Deletes this trigger.
        /// </summary>
        /// <returns>An awaitable task.</returns>
        public async Task DeleteAsync()
        {
            await _client.ReportTasks.DeleteTriggerOfTaskAsync(_parentTask.Id, this.Id);
        }

        /// <summary>
        /// Stores this trigger on the server. Updates are also executed by this function.
        /// </summary>
        /// <returns>An awaitable task.</returns>
        public async Task CreateOrUpdateAsync()
        {
            await _client.ReportTasks.CreateOrUpdateTriggerOfTaskAsync(_parentTask, this);
        }
    }


    /// <summary>
    /// Base class for time triggers. (Not intended to be used directly.)
    /// </summary>
    public abstract class ReportTaskTimedTrigger : ReportTaskTrigger
    {
        internal ReportTaskTimedTrigger(ReportTask parentTask, TimeIntervalType intervalType)
            : base(parentTask)
        {
            this.IntervalType = intervalType;
            // Defaults to the construction time in UTC, so a new trigger always has a start.
            // EndBoundary stays null.
            StartBoundary = DateTime.UtcNow; // Some default
        }

        internal ReportTaskTimedTrigger(ReportTaskTimedTrigger templateForTrigger, TimeIntervalType intervalType)
            : base(templateForTrigger)
        {
            this.IntervalType = intervalType;
            // The boundaries come from the template, but IntervalType is the one passed in, not
            // the template's.
            StartBoundary = templateForTrigger.StartBoundary;
            EndBoundary = templateForTrigger.EndBoundary;
        }

        /// <summary>
        /// The 'TimeTrigger' type, a special kind of trigger that is derived from other classes.
        /// </summary>
        [JsonProperty] protected override string TriggerType => "TimeTrigger";

        /// <summary>
        /// Internal but serialized, so the interval kind reaches the JSON while callers set it only
        /// by choosing the subclass.
        /// </summary>
        [JsonProperty]
        internal TimeIntervalType IntervalType { get; private set; }

        /// <summary>
        /// The exact time and date to run this task.
        /// </summary>
        public DateTime StartBoundary { get; set; }

        /// <summary>
        /// The last possible time this task should run.
        /// </summary>
        public DateTime? EndBoundary { get; set; }
    }

    /// <summary>
    /// A trigger for one-time execution.
    /// </summary>
    public class OneTimeTrigger : ReportTaskTimedTrigger
    {
        public OneTimeTrigger(ReportTask parentTask)
            : base(parentTask, TimeIntervalType.Once)
        {
        }
        
        /// <summary>
        /// Builds a one-time trigger from any timed trigger. It keeps the Id, Name, parent and
        /// boundaries but forces the interval to Once.
        /// </summary>
        public OneTimeTrigger(ReportTaskTimedTrigger templateForTrigger)
            : base(templateForTrigger, TimeIntervalType.Once)
        {
        }
    }
}
