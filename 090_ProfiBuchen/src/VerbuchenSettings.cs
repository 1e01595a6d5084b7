namespace ProfiBuchen
{
    /// <summary>
    /// Settings of the booking, held once for the application in App.VerbuchenSettings. No member
    /// of it is read yet.
    /// </summary>
    public class VerbuchenSettings
    {
    }
}
