using Calvario.AdminServiceClient.Contract;
using CommunityToolkit.Mvvm.ComponentModel;

namespace WinConfig.Core.Models;

/// <summary>One app licence of the customer on the licence page: the licence, its pending approval, the requested
/// count (negative: trial) and the number of employees released for the app.</summary>
public partial class LizenzContainer : ObservableObject
{
    [ObservableProperty]
    private AppLizenzen appLizenzen = new();

    [ObservableProperty]
    private AppLizenzenApproval? approval;

    [ObservableProperty]
    private string lizenzCode = "";

    [ObservableProperty]
    private string lizenzName = "";

    [ObservableProperty]
    private int anzahlAntrag;

    [ObservableProperty]
    private int anzahlFreigabe;
}
