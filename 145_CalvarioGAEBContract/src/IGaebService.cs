/*
 * Conversion returns only an error slot; both REB lookups take a file path and return a row
 * address string.
 */
namespace Calvario.GAEB.Contract
{
    public interface IGaebService
    {
        GaebServiceResult ConvertGaeb(ConvertGaebOptions options);
        GaebServiceResult<string> GetFirstRebFileRowAddress(string rebFilePath);
        GaebServiceResult<string> GetLastRebFileRowAddress(string rebFilePath);
    }
}
