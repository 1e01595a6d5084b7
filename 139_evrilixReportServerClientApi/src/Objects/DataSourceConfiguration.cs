/*
 * Abstract base for type-specific settings of a saved data source. DataSource.OpenConfiguration
 * builds an instance through the static factory here. CreateOrUpdateAsync saves the instance by
 * routing it back through the parent's SetConfigurationAsync. The constructor rejects any parent
 * that has not yet been created on the server.
 */
using System;
using System.Threading.Tasks;

namespace evrilix.ReportServer.ClientApi.Objects
{
    public abstract class DataSourceConfiguration
    {
        /// <summary>
        /// Set once by the constructor, it is the only route back to the server for saving.
        /// </summary>
        private readonly DataSource _parentDataSource;

        
        public async Task CreateOrUpdateAsync()
        {
            if (this._parentDataSource == null)
                throw new InvalidOperationException("This object has no parent data source. If you encounter this exception, you've found a bug in the ClientApi.");
            await _parentDataSource.SetConfigurationAsync(this).ConfigureAwait(false);
        }

        protected DataSourceConfiguration(DataSource parentDataSource)
        {
            // A null parent fails here with NullReferenceException before the created-on-server
            // check is reached.
            if (!parentDataSource.IsCreatedOnServer)
                throw new InvalidOperationException($"The data source needs to be created on the server first. Please call {nameof(parentDataSource.CreateOrUpdateAsync)} first.");

            this._parentDataSource = parentDataSource;
        }

        /// <summary>
        /// Only SerializedDataProvider is mapped to a class; any other DataSourceTypes value throws
        /// NotImplementedException.
        /// </summary>
        internal static DataSourceConfiguration GetConfigurationObjectForDataSourceType(DataSource parentDataSource)
        {
            if (parentDataSource.DataSourceType == DataSourceTypes.SerializedDataProvider)
                return new SerializedDataProviderConfiguration(parentDataSource);

            throw new NotImplementedException($"No configuration class is known for the data source type '{parentDataSource.DataSourceType}'. This is probably a bug in the ClientApi library.");
        }
    }
}
