using System.Collections.Generic;
using System.Threading.Tasks;
using evrilix.ReportServer.ClientApi.Objects;

namespace evrilix.ReportServer.ClientApi.Services
{
    /// <summary>
    /// Lists, reads and deletes data sources; new ones are made here and saved through the data source itself.
    /// </summary>
    public interface IDataSourceService
    {
        DataSource NewDataSource(DataSourceTypes dataSourceType);
        Task<DataSource> GetByIdAsync(string dataSourceId);
        Task<IEnumerable<DataSource>> GetAllAsync(string parentFolder = null);
        Task<IEnumerable<DataSource>> SearchAsync(string[] keywords);
        Task DeleteAsync(string dataSourceId, bool ignoreRemainingReferences);
    }

    /// <summary>
    /// The calls of DataSource and of its configuration.
    /// </summary>
    internal interface IDataSourceServiceInternal : IDataSourceService
    {
        Task CreateDataSourceAsync(DataSource dataSource);
        Task UpdateDataSourceAsync(DataSource dataSource);
        Task SetConfigurationAsync(DataSource dataSource, DataSourceConfiguration config);
    }
}
