/*
 * Holds the list-and-detail page state. On navigation it empties SampleItems, refills it from
 * ISampleDataService and selects the first item. Selected raises change notifications through
 * SetProperty, so the bound view follows the selection.
 */
using System.Collections.ObjectModel;

using CommunityToolkit.Mvvm.ComponentModel;

using WinConfig.Contracts.ViewModels;
using WinConfig.Core.Contracts.Services;
using WinConfig.Core.Models;

namespace WinConfig.ViewModels;

public class ListDetailsViewModel : ObservableObject, INavigationAware
{
    private readonly ISampleDataService _sampleDataService;
    private SampleOrder? _selected;

    public SampleOrder? Selected
    {
        get
        {
            return _selected;
        }

        set
        {
            SetProperty(ref _selected, value);
        }
    }

    public ObservableCollection<SampleOrder> SampleItems { get; private set; } = new ObservableCollection<SampleOrder>();

    public ListDetailsViewModel(ISampleDataService sampleDataService)
    {
        _sampleDataService = sampleDataService;
    }

    public async void OnNavigatedTo(object parameter)
    {
        SampleItems.Clear();

        var data = await _sampleDataService.GetListDetailsDataAsync();

        foreach (var item in data)
        {
            SampleItems.Add(item);
        }

        // First() throws InvalidOperationException when the service returned no items, so this
        // step needs at least one order.
        Selected = SampleItems.First();
    }

    public void OnNavigatedFrom()
    {
    }
}
