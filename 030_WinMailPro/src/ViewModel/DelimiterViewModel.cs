/*
 * Holds one delimiter for the list: its text, a display label, and whether it is checked.
 */
using Calvario.OutlookConnector.Contract.Models;

namespace WinMailPro.ViewModel;

public class DelimiterViewModel
{
    private string _delimiter;
    public required string DisplayName { get; set; }
    public required string Delimiter
    {
        get => _delimiter;
        set {_delimiter = value; }
    }
    public bool IsSelected { get; set; }
}
