using System.Collections.Generic;
using System.Linq;
using System.Net.Http;
using System.Threading.Tasks;
using evrilix.ReportServer.ClientApi.Objects;

namespace evrilix.ReportServer.ClientApi.Services
{
    /// <summary>
    /// The user groups that may use a data source, as DataSource reads and sets them.
    /// </summary>
    internal interface IUserGroupServiceInternal
    {
        Task<IEnumerable<SelectableItem<UserGroup>>> GetAssignedUserGroupsOfDataSourceAsync(string dataSourceId);
        Task SetAssignedUserGroupsOfDataSourceAsync(string dataSourceId, IEnumerable<UserGroup> groups);
    }

    internal class UserGroupService : IUserGroupServiceInternal
    {
        private readonly IReportServerClientInternal _client;

        internal UserGroupService(IReportServerClientInternal client)
        {
            _client = client;
        }

        /// <summary>
        /// All user groups, each marked whether it is assigned to the data source.
        /// </summary>
        public async Task<IEnumerable<SelectableItem<UserGroup>>> GetAssignedUserGroupsOfDataSourceAsync(string dataSourceId)
        {
            var response = await _client.CreateRequest(HttpMethod.Get, $"api/v1/datasources/{System.Uri.EscapeDataString(dataSourceId)}/usergroups")
                .RequireJsonResponse()
                .SendAsync();
            await response.ThrowForHttpErrorAsync();

            var entries = await response.DeserializeTo<List<UserGroupEntry>>();
            return entries.Select(entry => new SelectableItem<UserGroup>(new UserGroup(entry), entry.IsSelected));
        }

        /// <summary>
        /// Like the data sources of a template, the endpoint takes all assigned groups at once.
        /// </summary>
        public async Task SetAssignedUserGroupsOfDataSourceAsync(string dataSourceId, IEnumerable<UserGroup> groups)
        {
            var response = await _client.CreateRequest(HttpMethod.Put, $"api/v1/datasources/{System.Uri.EscapeDataString(dataSourceId)}/usergroups")
                .SetJsonContent(new List<string>(groups.Select(g => g.Id)))
                .RequireJsonResponse()
                .SendAsync();
            await response.ThrowForHttpErrorAsync();
        }

        internal class UserGroupEntry
        {
            public string GroupId { get; set; }
            public string Name { get; set; }
            public bool IsSelected { get; set; }
        }
    }
}
