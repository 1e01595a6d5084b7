using CommunityToolkit.Mvvm.ComponentModel;

namespace MailAnhangImport.ViewModels;

/// <summary>
/// Binding source of the shell window; the pages carry the logic.
/// </summary>
public class ShellViewModel : ObservableObject
{
}
