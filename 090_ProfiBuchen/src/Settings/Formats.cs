namespace Codex.Utils;

/// <summary>
/// Formats of values read from invoices (Settings.json "Formats"); defaults in Settings.FillWithDefaults.
/// </summary>
public class Formats
{
    /// <summary>
    /// Format of dates, e.g. "dd.MM.yyyy".
    /// </summary>
    public string DateFormat { get; set; }
}
