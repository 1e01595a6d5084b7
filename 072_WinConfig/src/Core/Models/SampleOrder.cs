namespace WinConfig.Core.Models;

/// <summary>An order of the list/details sample page.</summary>
public class SampleOrder
{
    public long OrderID { get; set; }
    public DateTime OrderDate { get; set; }
    public string Company { get; set; } = "";
    public string Status { get; set; } = "";
    public double OrderTotal { get; set; }
}
