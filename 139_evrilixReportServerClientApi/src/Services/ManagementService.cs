/*
 * Wraps the server's management endpoints: it reads the template and datasource folder trees,
 * lists messages by type, and exports or imports server content. Every call follows the same
 * order: build the request through the shared client, send it, throw on an HTTP error status, and
 * only then read the body. Folder calls turn the JSON into a self-nested item tree and wrap its
 * root in a public folder object. Export returns the raw response stream, while import uploads a
 * stream as multipart form data.
 */
using System.Collections.Generic;
using System.Net.Http;
using System.Threading.Tasks;
using evrilix.ReportServer.ClientApi.Objects;
using Newtonsoft.Json;
using System.IO;

// ReSharper disable once CheckNamespace

namespace evrilix.ReportServer.ClientApi.Services
{
    /// <summary>
    /// Service for managing the server.
    /// </summary>
    internal class ManagementService : IManagementServiceInternal, IManagementService
    {
        /// <summary>
        /// Shared by all methods to build and send requests; it is set once in the constructor.
        /// </summary>
        private readonly IReportServerClientInternal _client;

        internal ManagementService(IReportServerClientInternal client)
        {
            _client = client;
        }

        /// <summary>
        /// The report template folders.
        /// </summary>
        public async Task<TemplateFolder> GetReportTemplateFoldersAsync()
        {
            var response = await _client.CreateRequest(HttpMethod.Get, "api/v1/management/templatefolders", null)
                .RequireJsonResponse()
                .SendAsync();

            // The status check comes before deserialization, so an error body is never parsed as
            // folder data.
            await response.ThrowForHttpErrorAsync();

            // The server returns a single root item whose SubItems hold the nested folders.
            return new TemplateFolder(await response.DeserializeTo<TemplateFolderItem>());
        }

        public async Task<DatasourceFolder> GetDatasourceFoldersAsync()
        {
            var response = await _client.CreateRequest(HttpMethod.Get, "api/v1/management/datasourcefolders", null)
                .RequireJsonResponse()
                .SendAsync();

            await response.ThrowForHttpErrorAsync();

            return new DatasourceFolder(await response.DeserializeTo<DatasourceFolderItem>());
        }

        public async Task<IEnumerable<Message>> GetMessages(MessageType messageType)
        {
            // The enum value is put into the path by its string form, so the member name appears
            // in the URL.
            var response = await _client.CreateRequest(HttpMethod.Get, $"api/v1/messages/{messageType}", null)
                .RequireJsonResponse()
                .SendAsync();

            await response.ThrowForHttpErrorAsync();

            return await response.DeserializeTo<IEnumerable<Message>>();
        }

        public Task<Stream> Export(string password = "")
        {
            // ExportAll is set and SelectedTemplates stays null, so the whole server content is
            // asked for.
            var request = new ExportRequest() { ExportAll = true,  Password = password };

            return ExportInternal(request);
        }

        public Task<Stream> Export(List<string> templates, string password = "")
        {
            // ExportAll stays false here, so only the listed templates are exported.
            var request = new ExportRequest() { SelectedTemplates = templates, Password = password };

            return ExportInternal(request);
        }

        public async Task<Stream> ExportInternal(ExportRequest request)
        {
            // No JSON response is required because the body is a binary export file, not JSON.
            var response = await _client.CreateRequest(HttpMethod.Post, $"api/v1/management/export", null)
                .SetJsonContent(request)
                .SendAsync();

            await response.ThrowForHttpErrorAsync();

            // The caller gets the unread content stream and is responsible for reading and
            // disposing it.
            return await response.Content.ReadAsStreamAsync();
        }

        public Task<ImportResult> Import(Stream stream, string password = "")
        {
            return Import(stream, new ImportRequest() { Password = password });
        }

        public async Task<ImportResult> Import(Stream stream, ImportRequest request)
        {
            var httpRequest = _client.CreateRequest(HttpMethod.Post, $"api/v1/management/import", null);

            // Disposing the multipart content also disposes its parts, including the StreamContent
            // and with it the caller's stream.
            using (var multipartContent = new MultipartFormDataContent())
             {
                multipartContent.Add(new StreamContent(stream), "file", "export.rsfxer");
                // Null fields are sent as empty strings so that every form field is present in the
                // upload.
                multipartContent.Add(new StringContent(request.Password ?? ""), "Password");
                multipartContent.Add(new StringContent(request.DatabaseUsername ?? ""), "DatabaseUsername");
                multipartContent.Add(new StringContent(request.DatabasePassword ?? ""), "DatabasePassword");

                httpRequest.Content = multipartContent;

                var response = await httpRequest.RequireJsonResponse().SendAsync();
                await response.ThrowForHttpErrorAsync();

                return await response.DeserializeTo<ImportResult>();
            }
        }

        internal class TemplateFolderItem : FolderItemBase<TemplateFolderItem>
        {
            public TemplateFolderItem() { }
        }

        internal class DatasourceFolderItem : FolderItemBase<DatasourceFolderItem>
        {
            public DatasourceFolderItem() { }
        }

        /// <summary>
        /// The self-referencing constraint gives SubItems the concrete item type, so each folder
        /// tree holds only one item kind.
        /// </summary>
        internal abstract class FolderItemBase<T> where T : FolderItemBase<T>
        {
            /// <summary>
            /// Newtonsoft.Json fills public fields as well as properties, so this field is
            /// deserialized like the others.
            /// </summary>
            public List<T> SubItems;
            public string Id { get; set; }
            public string Name { get; set; }
        }

        internal class ExportRequest
        {
            public bool ExportAll { get; set; }
            public string Password { get; set; }
            public List<string> SelectedTemplates { get; set; }
        }
    }
}
