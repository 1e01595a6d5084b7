/*
 * Returns a fixed list of two sample orders; nothing is read or stored.
 */
using WinConfig.Core.Contracts.Services;
using WinConfig.Core.Models;

namespace WinConfig.Core.Services;

/// <summary>The orders shown on the list/details sample page.</summary>
public class SampleDataService : ISampleDataService
{
    /// <summary>
    /// Task.FromResult gives an already completed task, so awaiting callers continue at once and
    /// get the same two orders on each call.
    /// </summary>
    public Task<IEnumerable<SampleOrder>> GetListDetailsDataAsync() =>
        Task.FromResult<IEnumerable<SampleOrder>>(
        [
            new SampleOrder { OrderID = 10643, OrderDate = new DateTime(2017, 8, 25), Company = "Muster GmbH", Status = "Geliefert", OrderTotal = 814.5 },
            new SampleOrder { OrderID = 10692, OrderDate = new DateTime(2017, 10, 3), Company = "Beispiel AG", Status = "Offen", OrderTotal = 878.0 },
        ]);
}
