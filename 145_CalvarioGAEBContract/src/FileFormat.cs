/*
 * Formats with fixed integer values; None (0) is the default.
 */
namespace Calvario.GAEB.Contract
{
    public enum FileFormat
    {
        None = 0,
        Gaeb90 = 1,
        Gaeb2000 = 2,
        GaebXml = 3,
        RebDA11 = 4,
        RebX31 = 5,
        Excel = 6,
    }
}
