namespace MailAnhangImport.Contracts.ViewModels;

/// <summary>
/// A view model that closes its window: the navigation service sets CloseWindow when it shows the view model's page.
/// </summary>
public interface ICloseWindow
{
    Action? CloseWindow { get; set; }

    bool CanCloseWindow { get; set; }
}
