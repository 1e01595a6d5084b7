/*
 * Wraps the server's api/v1/tasks REST endpoints: it reads, saves, deletes and runs report tasks,
 * and lists and manages each task's parameters, triggers and actions. Every method builds a
 * request through the shared client, sends it, raises on HTTP errors via ThrowForHttpErrorAsync,
 * and then maps any JSON body onto client-side objects. Task data travels through the nested
 * TaskEntry class. Triggers and actions are read as raw JSON: a type field picks the concrete
 * subclass, which the serializer then populates using the client's default settings. For triggers
 * and actions, the IsCreatedOnServer flag chooses between POST to the collection and PUT to the
 * item URL, and a successful load or save sets it to true.
 */
using evrilix.ReportServer.ClientApi.Objects;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Net.Http;
using System.Threading;
using System.Threading.Tasks;

namespace evrilix.ReportServer.ClientApi.Services
{
    internal class ReportTaskService : IReportTaskServiceInternal
    {
        /// <summary>
        /// Used to build every request and to supply the serializer settings. The same instance is
        /// handed to each ReportTask created here.
        /// </summary>
        private readonly IReportServerClientInternal _client;

        internal ReportTaskService(IReportServerClientInternal client)
        {
            _client = client;
        }

        /// <summary>
        /// Only builds a local object and sends no request. IsCreatedOnServer starts false and Id
        /// is not assigned here, but CreateOrUpdateTaskAsync escapes task.Id into its URL.
        /// </summary>
        public ReportTask NewTask(ReportTemplate reportTemplate, ExportProfileBase exportOrPrinterProfile)
        {
            return new ReportTask(_client)
            {
                ReportTemplateId = reportTemplate.Id,
                ExportProfileId = exportOrPrinterProfile.Id,

                IsCreatedOnServer = false
            };
        }

        public async Task<ReportTask> GetByIdAsync(string taskId)
        {
            // The id is escaped so that characters such as '/' or '?' stay inside one path
            // segment; for example "a/b" becomes "a%2Fb".
            var response = await _client.CreateRequest(HttpMethod.Get, $"api/v1/tasks/{Uri.EscapeDataString(taskId)}")
                                .RequireJsonResponse()
                                .SendAsync()
                                .ConfigureAwait(false);

            using (response)
            {
                await response.ThrowForHttpErrorAsync().ConfigureAwait(false);

                ReportTask result = new ReportTask(_client);
                var taskEntry = await response.DeserializeTo<TaskEntry>().ConfigureAwait(false);
                // InitPropertiesFromDto returns the task it filled, so its result is returned
                // directly.
                return result.InitPropertiesFromDto(taskEntry);
            }
        }

        public async Task CreateOrUpdateTaskAsync(ReportTask task)
        {
            // Tasks are always saved with PUT to the item URL. IsCreatedOnServer is not consulted
            // here, unlike the trigger and action save methods.
            var httpMethod = HttpMethod.Put;

            var response = await _client.CreateRequest(httpMethod, $"api/v1/tasks/{Uri.EscapeDataString(task.Id)}")
                               .SetJsonContent(new TaskEntry(task))
                               .RequireJsonResponse()
                               .SendAsync()
                               .ConfigureAwait(false);

            using (response)
            {
                await response.ThrowForHttpErrorAsync().ConfigureAwait(false);

                // The server's reply is copied back onto the caller's object, so it ends up
                // holding whatever the server returned rather than only what was sent.
                task.InitPropertiesFromDto(await response.DeserializeTo<TaskEntry>().ConfigureAwait(false));
            }
        }

        public async Task DeleteTaskAsync(string taskId)
        {
            // No JSON response is required because only the status is checked.
            using (var response = await _client.CreateRequest(HttpMethod.Delete, $"api/v1/tasks/{Uri.EscapeDataString(taskId)}")
                                      .SendAsync()
                                      .ConfigureAwait(false))
            {
                await response.ThrowForHttpErrorAsync().ConfigureAwait(false);
            }
        }

        public async Task<IEnumerable<ReportTask>> GetAllAsync()
        {
            using (var response = await _client.CreateRequest(HttpMethod.Get, $"api/v1/tasks")
                                      .RequireJsonResponse()
                                      .SendAsync()
                                      .ConfigureAwait(false))
            {
                await response.ThrowForHttpErrorAsync().ConfigureAwait(false);

                var taskEntries = await response.DeserializeTo<List<TaskEntry>>().ConfigureAwait(false);

                // Select is deferred, so ReportTask objects are built when the result is
                // enumerated, and each enumeration builds new ones. This still works after the
                // response is disposed because taskEntries has already been deserialized.
                return taskEntries.Select(entry => new ReportTask(_client).InitPropertiesFromDto(entry));
            }
        }

        public async Task RunTaskAsync(string taskId, IDictionary<string, object> parameters = null)
        {
            // Runs with CancellationToken.None, so this overload cannot be cancelled.
            await RunTaskAsync(taskId, CancellationToken.None, parameters).ConfigureAwait(false);
        }

        public async Task RunTaskAsync(string taskId, CancellationToken cancellationToken, IDictionary<string, object> parameters = null)
        {
            string parametersString = string.Empty;
            // A null or empty dictionary adds no query string, which leaves the URL as
            // api/v1/tasks/{id}/run.
            if (parameters != null && parameters.Count > 0)
            {
                parametersString = "?" + Parameters.GetUrlParamsForReportParameters(parameters);
            }

            using (var response = await _client.CreateRequest(HttpMethod.Post, $"api/v1/tasks/{Uri.EscapeDataString(taskId)}/run{parametersString}")
                                      .SetCancellationToken(cancellationToken)
                                      .SendAsync()
                                      .ConfigureAwait(false))
            {
                // This check runs before the generic error handling, so a run that the server
                // reports as failed surfaces as TaskFailedException. Other error statuses fall
                // through to ThrowForHttpErrorAsync.
                if (response.StatusCode == (HttpStatusCode)520 && response.ReasonPhrase == "ERR_TASK_FAILED")
                {
                    var rawErrorDetails = await response.Content.ReadAsStringAsync().ConfigureAwait(false);
                    // The body is split at its first newline only. For example, "X\nline1\nline2"
                    // gives errorParts[0] = "X" and errorParts[1] = "line1\nline2", and these go
                    // to the exception in reverse order.
                    var errorParts = rawErrorDetails.Split(new[] { '\n' }, 2);

                    throw new TaskFailedException(errorParts[1], errorParts[0]);
                }

                await response.ThrowForHttpErrorAsync().ConfigureAwait(false);
            }
        }

        public async Task<IEnumerable<ReportDataParameter>> GetParametersOfTaskAsync(ReportTask reportTask)
        {
            var response = await _client.CreateRequest(HttpMethod.Get, $"api/v1/tasks/{Uri.EscapeDataString(reportTask.Id)}/parameters")
                                .RequireJsonResponse()
                                .SendAsync()
                                .ConfigureAwait(false);

            await response.ThrowForHttpErrorAsync().ConfigureAwait(false);

            // The parameter list is returned as deserialized, without wrapping or extra
            // processing.
            return await response.DeserializeTo<IEnumerable<ReportDataParameter>>().ConfigureAwait(false);
        }

        public async Task<IEnumerable<ReportTaskTrigger>> GetTriggersOfTaskAsync(ReportTask task)
        {
            using (var response = await _client.CreateRequest(HttpMethod.Get, $"api/v1/tasks/{Uri.EscapeDataString(task.Id)}/triggers")
                                      .RequireJsonResponse()
                                      .SendAsync()
                                      .ConfigureAwait(false))
            {
                await response.ThrowForHttpErrorAsync().ConfigureAwait(false);

                var triggerList = new List<ReportTaskTrigger>();

                var rawResponse = await response.Content.ReadAsStringAsync().ConfigureAwait(false);
                // The response must be a JSON array whose elements are objects, because each
                // element is cast to JObject.
                var jsonArray = JArray.Parse(rawResponse);
                for (int i = 0; i < jsonArray.Count; i++)
                {
                    var actionModel = (JObject)jsonArray[i];
                    // The type is compared case-insensitively. Only "timetrigger" is handled, and
                    // any other value throws NotImplementedException, which aborts the whole list.
                    var typeAsString = actionModel.GetValue("TriggerType").ToString();
                    if (typeAsString.ToLowerInvariant() == "timetrigger")
                    {
                        triggerList.Add(GetTimeTriggerFromJObject(actionModel, task));
                    }
                    else
                    {
                        throw new NotImplementedException("Tried to deserialize a task trigger of an unexpected type: " + typeAsString);
                    }
                }

                return triggerList;
            }
        }

        private ReportTaskTimedTrigger GetTimeTriggerFromJObject(JObject jsonTriggerModel, ReportTask parentTask)
        {
            // IntervalType is read as an integer and cast to the enum. A value with no matching
            // case reaches the default branch, which reports the number.
            var typeAsNumeric = (TimeIntervalType)((int)jsonTriggerModel.GetValue("IntervalType"));

            ReportTaskTimedTrigger triggerResultObject;
            switch (typeAsNumeric)
            {
                case TimeIntervalType.Once:
                    triggerResultObject = new OneTimeTrigger(parentTask);
                    break;
                case TimeIntervalType.ByMinute:
                    triggerResultObject = new MinuteByMinuteTrigger(parentTask);
                    break;
                case TimeIntervalType.Hourly:
                    triggerResultObject = new HourlyTrigger(parentTask);
                    break;
                case TimeIntervalType.Daily:
                    triggerResultObject = new DailyTrigger(parentTask);
                    break;
                case TimeIntervalType.Weekly:
                    triggerResultObject = new WeeklyTrigger(parentTask);
                    break;
                case TimeIntervalType.Monthly:
                    {
                        // For monthly triggers, the EnableMonthlyDoW flag picks the class: true
                        // gives weeks-and-weekdays, false gives days of the month.
                        if ((bool)jsonTriggerModel.GetValue("EnableMonthlyDoW"))
                        {
                            triggerResultObject = new MonthlyWeeksAndWeekDaysTrigger(parentTask);
                        }
                        else
                        {
                            triggerResultObject = new MonthlyDaysTrigger(parentTask);
                        }
                        break;
                    }
                case TimeIntervalType.Quarterly:
                    triggerResultObject = new QuarterlyTrigger(parentTask);
                    break;
                default:
                    throw new NotImplementedException("Tried to deserialize a time trigger of an unexpected interval type: " + (int)typeAsNumeric);
            }

            // The object is first constructed with its parent task, then Populate fills in the
            // properties present in the JSON. Anything the JSON does not mention keeps its
            // constructor value.
            using (var reader = jsonTriggerModel.CreateReader())
            {
                var serializer = JsonSerializer.Create(_client.DefaultJsonSerializerSettings);
                serializer.Populate(reader, triggerResultObject);
            }

            // if populating the trigger object was successful, we know that it was created on server
            triggerResultObject.IsCreatedOnServer = true;

            return triggerResultObject;
        }

        public async Task CreateOrUpdateTriggerOfTaskAsync(ReportTask task, ReportTaskTrigger trigger)
        {
            // A trigger not yet on the server is POSTed to the collection; an existing one is PUT
            // to its own URL using trigger.Id.
            var httpMethod = trigger.IsCreatedOnServer ? HttpMethod.Put : HttpMethod.Post;

            var triggerUri = trigger.IsCreatedOnServer
                    ? $"api/v1/tasks/{Uri.EscapeDataString(task.Id)}/triggers/{Uri.EscapeDataString(trigger.Id)}" // Update existing trigger
                    : $"api/v1/tasks/{Uri.EscapeDataString(task.Id)}/triggers";                                  // Create new trigger

            // The trigger object itself is serialized as the request body, with no intermediate
            // DTO.
            var response = await _client.CreateRequest(httpMethod, triggerUri)
                                .SetJsonContent(trigger)
                                .RequireJsonResponse()
                                .SendAsync()
                                .ConfigureAwait(false);

            using (response)
            {
                await response.ThrowForHttpErrorAsync().ConfigureAwait(false);

                // The flag is set as soon as the status is successful, before the body is parsed,
                // so a later save of the same object sends a PUT instead of creating a duplicate.
                trigger.IsCreatedOnServer = true;

                var rawResponse = await response.Content.ReadAsStringAsync().ConfigureAwait(false);
                var jsonObject = JObject.Parse(rawResponse);

                using (var reader = jsonObject.CreateReader())
                {
                    var serializer = JsonSerializer.Create(_client.DefaultJsonSerializerSettings);
                    // The server's reply overwrites the trigger in place, which lets values the
                    // server assigns, such as the Id of a newly POSTed trigger, reach the caller's
                    // object.
                    serializer.Populate(reader, trigger);
                }
            }
        }

        public async Task DeleteTriggerOfTaskAsync(string taskId, string triggerId)
        {
            using (var response = await _client.CreateRequest(HttpMethod.Delete, $"api/v1/tasks/{Uri.EscapeDataString(taskId)}/triggers/{Uri.EscapeDataString(triggerId)}")
                                      .SendAsync()
                                      .ConfigureAwait(false))
            {
                // Only the status is checked; no body is read.
                await response.ThrowForHttpErrorAsync().ConfigureAwait(false);
            }
        }

        public async Task<IEnumerable<ReportTaskAction>> GetActionsOfTaskAsync(ReportTask task)
        {
            using (var response = await _client.CreateRequest(HttpMethod.Get, $"api/v1/tasks/{Uri.EscapeDataString(task.Id)}/actions")
                                      .RequireJsonResponse()
                                      .SendAsync()
                                      .ConfigureAwait(false))
            {
                await response.ThrowForHttpErrorAsync().ConfigureAwait(false);

                var actionList = new List<ReportTaskAction>();

                var rawResponse = await response.Content.ReadAsStringAsync().ConfigureAwait(false);
                var jsonArray = JArray.Parse(rawResponse);
                for (int i = 0; i < jsonArray.Count; i++)
                {
                    var actionModel = (JObject)jsonArray[i];
                    // Selection works like the trigger listing: the ActionType value is lowercased
                    // and matched against five known kinds, and an unknown kind throws
                    // NotImplementedException, which ends the whole listing.
                    var typeAsString = actionModel.GetValue("ActionType").ToString();
                    ReportTaskAction newAction;
                    switch (typeAsString.ToLowerInvariant())
                    {
                        case "email":
                            newAction = new ReportTaskEmailAction(task);
                            break;

                        case "filecopy":
                            newAction = new ReportTaskFileCopyAction(task);
                            break;
                        case "ftpupload":
                            newAction = new ReportTaskFtpUploadAction(task);
                            break;
                        case "sharepoint":
                            newAction = new ReportTaskSharepointUploadAction(task);
                            break;
                        case "webhook":
                            newAction = new ReportTaskWebhookAction(task);
                            break;

                        default:
                            throw new NotImplementedException("Tried to deserialize a task action of an unexpected type: " + typeAsString);
                    }

                    // Each action is constructed with its parent task first and then populated
                    // from the same JSON element, using a new serializer built from the client's
                    // default settings.
                    using (var reader = actionModel.CreateReader())
                    {
                        var serializer = JsonSerializer.Create(_client.DefaultJsonSerializerSettings);
                        serializer.Populate(reader, newAction);
                    }
                    // The flag is set only after Populate succeeds, so an action that fails to
                    // deserialize is never marked as existing on the server.
                    newAction.IsCreatedOnServer = true;
                    actionList.Add(newAction);
                }

                return actionList;
            }
        }

        public async Task DeleteActionOfTaskAsync(string taskId, string actionId)
        {
            using (var response = await _client.CreateRequest(HttpMethod.Delete, $"api/v1/tasks/{Uri.EscapeDataString(taskId)}/actions/{Uri.EscapeDataString(actionId)}")
                                      .SendAsync()
                                      .ConfigureAwait(false))
            {
                // Only the status is checked; no body is read.
                await response.ThrowForHttpErrorAsync().ConfigureAwait(false);
            }
        }

        public async Task CreateOrUpdateActionOfTaskAsync(ReportTask task, ReportTaskAction action)
        {
            // The flag works as for triggers: false means POST to the actions collection, true
            // means PUT to the URL built from action.Id.
            var httpMethod = action.IsCreatedOnServer ? HttpMethod.Put : HttpMethod.Post;

            var actionUri = action.IsCreatedOnServer
                    ? $"api/v1/tasks/{Uri.EscapeDataString(task.Id)}/actions/{Uri.EscapeDataString(action.Id)}" // Update existing action
                    : $"api/v1/tasks/{Uri.EscapeDataString(task.Id)}/actions";                                  // Create new action

            var response = await _client.CreateRequest(httpMethod, actionUri)
                                .SetJsonContent(action)
                                .RequireJsonResponse()
                                .SendAsync()
                                .ConfigureAwait(false);

            using (response)
            {
                await response.ThrowForHttpErrorAsync().ConfigureAwait(false);

                // The flag is set before the reply is parsed, so later saves of this object use
                // PUT.
                action.IsCreatedOnServer = true;

                var rawResponse = await response.Content.ReadAsStringAsync().ConfigureAwait(false);
                var jsonObject = JObject.Parse(rawResponse);

                using (var reader = jsonObject.CreateReader())
                {
                    var serializer = JsonSerializer.Create(_client.DefaultJsonSerializerSettings);
                    // Populating from the reply copies server-assigned values, such as a new Id,
                    // back into the caller's action.
                    serializer.Populate(reader, action);
                }
            }
        }

        /// <summary>
        /// The JSON shape of a task, used both to send a ReportTask in CreateOrUpdateTaskAsync and
        /// to receive task data from the server.
        /// </summary>
        internal class TaskEntry
        {
            public string Id { get; set; }
            public string Name { get; set; }
            public string ReportTemplateId { get; set; }
            public string ExportProfileId { get; set; }
            public string ModifiedOnUtc { get; set; }
            public string ModifiedBy { get; set; }
            public string CreatedOnUtc { get; set; }
            public string Owner { get; set; }

            public List<ReportParameter> ReportParameters { get; set; }

            public bool DisableReportCache { get; set; }

            public bool SkipPrintOnServerWhenReportIsEmpty { get; set; }

            /// <summary>
            /// The parameterless constructor lets the JSON deserializer create instances.
            /// </summary>
            public TaskEntry() { }

            /// <summary>
            /// Copies only the fields the client sets. ModifiedOnUtc, ModifiedBy, CreatedOnUtc and
            /// Owner stay null when a task is sent.
            /// </summary>
            public TaskEntry(ReportTask model)
            {
                Id = model.Id;
                Name = model.Name;
                ReportTemplateId = model.ReportTemplateId;
                ExportProfileId = model.ExportProfileId;
                DisableReportCache = model.DisableReportCache;
                SkipPrintOnServerWhenReportIsEmpty = model.SkipPrintOnServerWhenReportIsEmpty;
                // Request parameters are taken from ReportParamtersOverride on the model.
                ReportParameters = model.ReportParamtersOverride;
            }
        }

    }
}
