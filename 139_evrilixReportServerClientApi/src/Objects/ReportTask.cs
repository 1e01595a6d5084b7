using static evrilix.ReportServer.ClientApi.Services.ReportTaskService;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Threading.Tasks;

namespace evrilix.ReportServer.ClientApi.Objects
{
    /// <summary>
    /// A reporting task.
    /// </summary>
    public class ReportTask
    {
        /// <summary>
        /// Shared with every action and trigger built from this task; they reach the server through
        /// the Client property.
        /// </summary>
        private readonly IReportServerClientInternal _client;

        /// <summary>
        /// The unique ID for this task. New tasks receive an empty ID (as <see cref="Globals.NULL_GUID" />) until they are stored on the server. This happens when you call the <see cref="CreateOrUpdateAsync"/> method.
        /// The ID is stored as a GUID as a string.
        /// </summary>
        public string Id { get; private set; }

        /// <summary>
        /// Indicates whether the object is already present on the server (updates or sub tasks cannot be added if it isn't)
        /// </summary>
        public bool IsCreatedOnServer { get; internal set; }

        /// <summary>
        /// The name of the task. This name is displayed in the management interface.
        /// </summary>
        public string Name { get; set; }

        /// <summary>
        /// The template is identified by its ID.
        /// </summary>
        public string ReportTemplateId { get; set; }

        /// <summary>
        /// The associated export profile is identified by its ID.
        /// </summary>
        public string ExportProfileId { get; set; }

        /// <summary>
        /// The date when this task has been last modified.
        /// </summary>
        public DateTime ModifiedOnUtc { get; private set; }

        /// <summary>
        /// The name of the user who has last modified this task.
        /// </summary>
        public string ModifiedBy { get; private set; }

        /// <summary>
        /// The date when this task has been created.
        /// </summary>
        public DateTime CreatedOnUtc { get; private set; }

        /// <summary>
        /// The name of the user who has created this task.
        /// </summary>
        public string Owner { get; private set; }

        /// <summary>
        /// Bypass the cache for scheduled task execution to create more up-to-date reports.
        /// </summary>
        public bool DisableReportCache { get; set; }

        /// <summary>
        /// Do not print the report when it is empty (no pages).
        /// </summary>
        public bool SkipPrintOnServerWhenReportIsEmpty { get; set; }

        /// <summary>
        /// The parameters for the report. Override the set that is present on the template.
        /// </summary>
        internal List<ReportParameter> ReportParamtersOverride { get; set; }

        /// <summary>
        /// Allows for overriding the set of parameters that are defined on the report template itself.
        /// </summary>
        public void SetReportParameters(IEnumerable<ReportParameter> parameterList)
        {
            // Copies the sequence, so later changes to the caller's collection do not reach the
            // task. A null argument throws ArgumentNullException, and an empty one stores an empty
            // list.
            this.ReportParamtersOverride = new List<ReportParameter>(parameterList);
        }

        internal IReportServerClientInternal Client { get { return _client; } }

        internal ReportTask(IReportServerClientInternal client)
        {
            _client = client;
            // A new task keeps NULL_GUID and IsCreatedOnServer false until it is loaded from a
            // DTO. Until then the Get...Async methods and the action and trigger constructors
            // refuse it.
            this.Id = Globals.NULL_GUID;
        }

        /// <summary>
        /// Marks the task as stored on the server. The override parameters are not taken from the
        /// DTO, so they stay as they were.
        /// </summary>
        internal ReportTask InitPropertiesFromDto(TaskEntry dto)
        {
            this.Id = dto.Id;
            this.IsCreatedOnServer = true;
            this.Name = dto.Name;
            this.ReportTemplateId = dto.ReportTemplateId;
            this.ExportProfileId = dto.ExportProfileId;
            // Both timestamps must match the sortable pattern yyyy-MM-ddTHH:mm:ss exactly.
            // Fractional seconds or a trailing offset throw FormatException, and null throws
            // ArgumentNullException. The result has DateTimeKind.Unspecified.
            this.ModifiedOnUtc = DateTime.ParseExact(dto.ModifiedOnUtc, "s", CultureInfo.InvariantCulture);
            this.ModifiedBy = dto.ModifiedBy;
            this.CreatedOnUtc = DateTime.ParseExact(dto.CreatedOnUtc, "s", CultureInfo.InvariantCulture);
            this.Owner = dto.Owner;
            this.DisableReportCache = dto.DisableReportCache;
            this.SkipPrintOnServerWhenReportIsEmpty = dto.SkipPrintOnServerWhenReportIsEmpty;
            return this;
        }

        /// <summary>
        /// Deletes this task.
        /// </summary>
        /// <returns>An awaitable task.</returns>
        public async Task DeleteAsync()
        {
            // Sends the current Id as it is. For a task never stored this is NULL_GUID, since
            // there is no IsCreatedOnServer check here.
            await _client.ReportTasks.DeleteTaskAsync(this.Id);
        }

        /// <summary>
        /// Stores this task on the server. Updates are also executed by this function.
        /// </summary>
        /// <returns>An awaitable task.</returns>
        public async Task CreateOrUpdateAsync()
        {
            await _client.ReportTasks.CreateOrUpdateTaskAsync(this);
        }

        /// <summary>
        /// Retrieves the trigger objects for this task.
        /// </summary>
        /// <returns></returns>
        /// <exception cref="InvalidOperationException">Tasks need to be stored on the server before triggers can be retrieved. Call <see cref="CreateOrUpdateAsync"/> first.</exception>
        public async Task<IEnumerable<ReportTaskTrigger>> GetTriggersAsync()
        {
            if (!this.IsCreatedOnServer)
            {
                throw new InvalidOperationException("The task needs to be created on the server first. Please call CreateOrUpdateAsync first.");
            }
            return await _client.ReportTasks.GetTriggersOfTaskAsync(this);
        }

        /// <summary>
        /// Retrieves the action objects for this task.
        /// </summary>
        /// <returns></returns>
        /// <exception cref="InvalidOperationException">Tasks need to be stored on the server before actions can be retrieved. Call <see cref="CreateOrUpdateAsync"/> first.</exception>
        public async Task<IEnumerable<ReportTaskAction>> GetActionsAsync()
        {
            if (!this.IsCreatedOnServer)
            {
                throw new InvalidOperationException("The task needs to be created on the server first. Please call CreateOrUpdateAsync first.");
            }
            return await _client.ReportTasks.GetActionsOfTaskAsync(this);
        }

        /// <summary>
        /// Retrieves the parameters of the template used in this task together with their values.
        /// </summary>
        /// <returns></returns>
        /// <exception cref="InvalidOperationException">Tasks need to be stored on the server before parameters can be retrieved. Call <see cref="CreateOrUpdateAsync"/> first.</exception>
        public async Task<IEnumerable<ReportDataParameter>> GetParametersAsync()
        {
            if (!this.IsCreatedOnServer)
            {
                throw new InvalidOperationException("The task needs to be created on the server first. Please call CreateOrUpdateAsync first.");
            }
            return await _client.ReportTasks.GetParametersOfTaskAsync(this);
        }
    }

    /// <summary>
    /// Parameter for a report call.
    /// </summary>
    public class ReportParameter
    {
        /// <summary>
        /// Name of the parameter. This is the data source parameter name defined by the report template.
        /// </summary>
        public string Name { get; set; }

        /// <summary>
        /// The value of the parameter. Use the <see cref="SetValue(object)"/> member to properly serialize the value.
        /// </summary>
        public string Value { get; private set; }

        /// <summary>
        /// Report parameters with this indicator set to true will use the default and ignore what is stored in the Value property.
        /// </summary>
        public bool UseDefault { get; set; }

        /// <summary>
        /// Sets the value of the parameter.
        /// </summary>
        /// <param name="value">The value to set. This parameter can be null, a string, a date or anything else (usually a string representation is created for it).</param>
        public void SetValue(object value)
        {
            if (value == null)
            {
                this.Value = null;
                return;
            }
            // A DateTime uses the same sortable pattern the task's timestamps are parsed with.
            // Milliseconds and Kind are dropped, so UTC and local times with the same clock
            // reading give the same text.
            if (value is DateTime)
            {
                this.Value = ((DateTime)value).ToString("s", CultureInfo.InvariantCulture);
                return;
            }
            // Everything else, including DateTimeOffset, uses its own ToString(). For numbers this
            // follows the current culture, so 1.5 may become "1,5".
            this.Value = value.ToString();
        }
    }
}
