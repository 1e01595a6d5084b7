/*
 * Models one report-server data source on the client side. A new instance starts with a
 * placeholder Id and IsCreatedOnServer false. InitPropertiesWithDTO fills it from a server
 * DataSourceEntry and marks it as existing on the server. CreateOrUpdateAsync uses that flag to
 * choose between the create and update calls on the client's DataSources service. The user-group
 * and configuration members throw InvalidOperationException until the flag is set, so the object
 * must be saved or loaded from the server before they are used.
 */
using static evrilix.ReportServer.ClientApi.Services.DataSourceService;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Threading.Tasks;

namespace evrilix.ReportServer.ClientApi.Objects
{
    public class DataSource
    {
        /// <summary>
        /// Shared client whose DataSources and UserGroups services carry out every server call made
        /// by this object.
        /// </summary>
        private readonly IReportServerClientInternal _client;

        
        public string Id { get; private set; }
        public string Name { get; set; }
        public string Description { get; set; }
        public string CreatedBy { get; private set; }
        public DateTime CreatedOnUtc { get; private set; }
        /// <summary>
        /// The internal setters on these server-owned fields let code elsewhere in this assembly
        /// refresh them without exposing them to API users.
        /// </summary>
        public string ModifiedBy { get; internal set; }
        public DateTime ModifiedOnUtc { get; internal set; }
        public DataSourceTypes DataSourceType { get; internal set; }
        public bool IsCreatedOnServer { get; internal set; }
        public bool OwnerOnlyEditable { get; set; }
        public string ParentFolderId { get; set; }
        public string ConnectionId { get; set; }

        internal DataSource(IReportServerClientInternal client, DataSourceTypes type)
        {
            _client = client;
            // Globals.NULL_GUID marks an Id that the server has not assigned yet.
            Id = Globals.NULL_GUID;
            this.DataSourceType = type;
        }

        /// <summary>
        /// Copies every server-supplied field and sets IsCreatedOnServer, then returns this
        /// instance so the call can be chained onto construction; DataSourceType is not read from
        /// the DTO.
        /// </summary>
        internal DataSource InitPropertiesWithDTO(DataSourceEntry dto)
        {
            Id = dto.Id;
            Name = dto.Name;
            Description = dto.Description;
            CreatedBy = dto.CreatedBy;
            // The "s" pattern requires the sortable yyyy-MM-ddTHH:mm:ss form; any other shape
            // throws FormatException and null throws ArgumentNullException, leaving the object
            // half-initialized.
            CreatedOnUtc = DateTime.ParseExact(dto.CreatedOnUTC, "s", CultureInfo.InvariantCulture);
            ModifiedBy = dto.ModifiedBy;
            ModifiedOnUtc = DateTime.ParseExact(dto.ModifiedOnUTC, "s", CultureInfo.InvariantCulture);
            OwnerOnlyEditable = dto.OwnerOnlyEditable;
            ParentFolderId = dto.ParentFolderId;
            IsCreatedOnServer = true;
            ConnectionId = dto.ConnectionId;
            return this;
        }

        
        public async Task CreateOrUpdateAsync()
        {
            // A freshly constructed instance has the flag false and goes to CreateDataSourceAsync;
            // an instance filled by InitPropertiesWithDTO has it true and goes to
            // UpdateDataSourceAsync.
            if (!IsCreatedOnServer)
                await this._client.DataSources.CreateDataSourceAsync(this).ConfigureAwait(false);
            else
                await this._client.DataSources.UpdateDataSourceAsync(this).ConfigureAwait(false);
        }

        
        public async Task<IEnumerable<SelectableItem<UserGroup>>> GetSelectedAndAvailableUserGroupsAsync()
        {
            if (!this.IsCreatedOnServer)
                throw new InvalidOperationException($"The data source needs to be created on the server first. Please call {nameof(this.CreateOrUpdateAsync)} first.");

            return await _client.UserGroups.GetAssignedUserGroupsOfDataSourceAsync(this.Id).ConfigureAwait(false);
        }

        
        public async Task SetSelectedUserGroupsAsync(IEnumerable<UserGroup> groups)
        {
            if (!this.IsCreatedOnServer)
                throw new InvalidOperationException($"The data source needs to be created on the server first. Please call {nameof(this.CreateOrUpdateAsync)} first.");

            await _client.UserGroups.SetAssignedUserGroupsOfDataSourceAsync(this.Id, groups).ConfigureAwait(false);
        }

        
        public async Task DeleteAsync(bool ignoreRemainingReferences)
        {
            await _client.DataSources.DeleteAsync(this.Id, ignoreRemainingReferences).ConfigureAwait(false);
        }

        
        /// <summary>
        /// The method is not async, so the InvalidOperationException is thrown at the call itself
        /// rather than stored in the returned task; the result is a completed task wrapping a new
        /// configuration object.
        /// </summary>
        public Task<DataSourceConfiguration> OpenConfiguration()
        {
            if (!this.IsCreatedOnServer)
                throw new InvalidOperationException($"The data source needs to be created on the server first. Please call {nameof(this.CreateOrUpdateAsync)} first.");

            return Task.FromResult(DataSourceConfiguration.GetConfigurationObjectForDataSourceType(this));
        }

        /// <summary>
        /// Reached from DataSourceConfiguration.CreateOrUpdateAsync; it passes both this data
        /// source and its configuration to the service.
        /// </summary>
        internal async Task SetConfigurationAsync(DataSourceConfiguration config)
        {
            if (!this.IsCreatedOnServer)
                throw new InvalidOperationException($"The data source needs to be created on the server first. Please call {nameof(this.CreateOrUpdateAsync)} first.");

            await this._client.DataSources.SetConfigurationAsync(this, config).ConfigureAwait(false);
        }

        /// <summary>
        /// Returns null when Name has not been set.
        /// </summary>
        public override string ToString()
        {
            return Name;
        }
    }
}
