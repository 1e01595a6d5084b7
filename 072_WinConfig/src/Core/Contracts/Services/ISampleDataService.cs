/*
 * Supplies the orders of the list/details sample page, asynchronously.
 */
using WinConfig.Core.Models;

namespace WinConfig.Core.Contracts.Services;

public interface ISampleDataService
{
    Task<IEnumerable<SampleOrder>> GetListDetailsDataAsync();
}
