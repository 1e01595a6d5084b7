/*
 * Lists the GAEB XML target versions for X31 output, currently only 3.2.
 */
namespace Dravitia.REB.X31
{
    public enum X31DestinationVersion
    {
        GaebXml_V3_2 = 1
    }
}
