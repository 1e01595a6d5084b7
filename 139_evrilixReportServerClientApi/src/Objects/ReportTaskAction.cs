using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Threading;
using System.Threading.Tasks;

namespace evrilix.ReportServer.ClientApi.Objects
{
    /// <summary>
    /// Base class for all post-execution actions. It is not intended to be used by itself and is marked as internal.
    /// </summary>
    public abstract class ReportTaskAction
    {
        /// <summary>
        /// Every action is bound at construction to a parent task that is already stored on the
        /// server. The client comes from that task.
        /// </summary>
        private readonly IReportServerClientInternal _client;
        private readonly ReportTask _parentTask;

        /// <summary>
        /// Serialized although non-public, so each subclass's ACTION_TYPE string travels with the
        /// action's JSON.
        /// </summary>
        [JsonProperty]
        protected abstract string ActionType { get; }

        internal ReportTaskAction(ReportTask parentTask)
        {
            // The parent's state is checked only here. A null parentTask throws
            // NullReferenceException rather than ArgumentNullException.
            if (!parentTask.IsCreatedOnServer)
            {
                throw new InvalidOperationException("The task needs to be created on the server first. Please call CreateOrUpdateAsync first.");
            }
            _client = parentTask.Client;
            _parentTask = parentTask;
            // New actions always start unstored with NULL_GUID, whatever the parent's state.
            this.IsCreatedOnServer = false;
            this.Id = Globals.NULL_GUID;
        }

        /// <summary>
        /// Indicates whether the object is already present on the server (updates or sub tasks cannot be added if it isn't)
        /// </summary>
        [JsonIgnore]
        public bool IsCreatedOnServer { get; internal set; }

        internal ReportTask ParentTask { get { return _parentTask; } }

        internal IReportServerClientInternal Client { get { return _client; } }

        /// <summary>
        /// Read from the parent at serialization time, so the JSON holds the parent's current Id
        /// rather than a copy taken at construction.
        /// </summary>
        [JsonProperty]
        private string TaskId { get { return _parentTask.Id; } }

        /// <summary>
        /// The unique ID for this action. New actions receive an empty ID (as <see cref="Globals.NULL_GUID" />) until they are stored on the server. This happens when you call the <see cref="CreateOrUpdateAsync"/> method. The ID is in the default GUID representation as string.
        /// </summary>
        public string Id { get; set; }

        /// <summary>
        /// Name of the action. This is displayed in the management interface.
        /// </summary>
        public string Name { get; set; }

        /// <summary>
        /// Indicates whether this action should be executed even when the respective report is empty (has no pages). The parent task can override this.
        /// </summary>
        public bool IgnoreForEmptyReports { get; set; }

        /// <summary>
        /// Deletes this action.
        /// </summary>
        /// <returns>An awaitable task.</returns>
        public async Task DeleteAsync()
        {
            // Both IDs go to the server as they are. An action that was never stored sends
            // NULL_GUID as its own ID.
            await _client.ReportTasks.DeleteActionOfTaskAsync(_parentTask.Id, this.Id);
        }

        /// <summary>
        /// Stores this task on the server. Updates are also executed by this function.
        /// </summary>
        /// <returns>An awaitable task.</returns>
        public async Task CreateOrUpdateAsync()
        {
            // The whole object is handed over together with its parent. The parent's stored state
            // is not checked again here.
            await _client.ReportTasks.CreateOrUpdateActionOfTaskAsync(_parentTask, this);
        }
    }

    /// <summary>
    /// Post-execution action for sending a report via email.
    /// </summary>
    public class ReportTaskEmailAction : ReportTaskAction
    {
        /// <summary>
        /// Serialized as ActionType. Changing any of these strings changes what is sent for that
        /// kind of action.
        /// </summary>
        internal const string ACTION_TYPE = "email";

        public ReportTaskEmailAction(ReportTask parentTask)
            : base(parentTask)
        {
        }

        /// <summary>
        /// The 'email' action type.
        /// </summary>
        [JsonProperty] protected override string ActionType => ACTION_TYPE;

        /// <summary>
        /// A list of recipients, added to the 'To' field in the email, separated by semicolons.
        /// </summary>
        public string Recipients { get; set; }

        /// <summary>
        /// The subject of the email
        /// </summary>
        public string Subject { get; set; }

        /// <summary>
        /// Some informational text that goes into the body of the email.
        /// </summary>
        public string MessageText { get; set; }

        /// <summary>
        /// Put the attachment into a zip archive, even though it is only one small PDF.
        /// </summary>
        public bool ForceZipArchive { get; set; }
        
        /// <summary>
        /// A list of recipient groups the email should be delivered to in the form 'group1; group2; group3'.
        /// </summary>
        public string[] RecipientGroups { get; set; }

        /// <summary>
        /// File name for attachment, for example: 'My report.pdf'
        /// </summary>
        public string AttachmentFileName { get; set; }
    }

    /// <summary>
    /// Post-execution action for uploading the report through FTP.
    /// </summary>
    public class ReportTaskFtpUploadAction : ReportTaskAction
    {
        internal const string ACTION_TYPE = "ftpupload";

        public ReportTaskFtpUploadAction(ReportTask parentTask)
            : base(parentTask)
        {
        }

        [JsonProperty] protected override string ActionType => ACTION_TYPE;

        public string FtpUrl { get; set; }

        public string RelativePath { get; set; }

        public string UserName { get; set; }

        public string Password { get; set; }
    }

    /// <summary>
    /// Post-execution action for copying the report to a shared folder.
    /// </summary>
    public class ReportTaskFileCopyAction : ReportTaskAction
    {
        internal const string ACTION_TYPE = "filecopy";

        public ReportTaskFileCopyAction(ReportTask parentTask)
            : base(parentTask)
        {
        }

        [JsonProperty] protected override string ActionType => ACTION_TYPE;

        public string Location { get; set; }

        public string UserName { get; set; }

        public string Password { get; set; }
        
        public bool AllowOverride { get; set; }
    }

    /// <summary>
    /// Post-execution action for copying the report to a SharePoint document library.
    /// </summary>
    public class ReportTaskSharepointUploadAction : ReportTaskAction
    {
        internal const string ACTION_TYPE = "sharepoint";

        public ReportTaskSharepointUploadAction(ReportTask parentTask)
            : base(parentTask)
        {
        }

        [JsonProperty] protected override string ActionType => ACTION_TYPE;

        public string ServerUrl { get; set; }

        public string LibraryName { get; set; }

        public string UserName { get; set; }

        public string Password { get; set; }

        public string FolderInLibrary { get; set; }
    }

    /// <summary>
    /// Actions that runs a HTTP POST request.
    /// </summary>
    public class ReportTaskWebhookAction : ReportTaskAction
    {
        internal const string ACTION_TYPE = "webhook";

        /// <summary>
        /// The timeout for the request
        /// </summary>
        public int Timeout { get; set; } = 100;

        /// <summary>
        /// Should the server validate tls certificates?
        /// </summary>
        public bool ValidateCertificates { get; set; } = true;

        /// <summary>
        /// Custom headers. You can use subtitution parameters in the value builder. For example: "x-my-task-run-id: [report_task_run_id]"
        /// </summary>
        public List<CustomHTTPHeader> HTTPHeaders { get; set; } = new List<CustomHTTPHeader>();

        public ReportTaskWebhookAction(ReportTask parentTask)
            : base(parentTask)
        {
        }

        [JsonProperty] protected override string ActionType => ACTION_TYPE;

        /// <summary>
        /// The url to request
        /// </summary>
        public string RequestUrl { get; set; }

        /// <summary>
        /// The secret for signing the request
        /// </summary>
        public string Secret { get; set; }

        /// <summary>
        /// Put the file into a zip archive
        /// </summary>
        public bool ForceZipArchive { get; set; }

        /// <summary>
        /// A json object that will be parsed as request body. You can use subtitution parameters in the value builder. For example: '"RunTime":"[report_task_run_time],"TaskName":"[report_task_name]"'
        /// </summary>
        public string CustomFields { get; set; }
    }

    /// <summary>
    /// Custom header for HTTP request
    /// </summary>
    public class CustomHTTPHeader
    {
        /// <summary>
        /// Sets both parts as given; neither is checked for null or empty.
        /// </summary>
        public CustomHTTPHeader(string key, string value)
        {
            Key = key;
            Value = value;
        }

        /// <summary>
        /// Parameterless form for object initializers, and for Newtonsoft.Json when it creates
        /// headers while reading an action.
        /// </summary>
        public CustomHTTPHeader()
        {
        }

        public string Key { get; set; }

        public string Value { get; set; }
    }
}
