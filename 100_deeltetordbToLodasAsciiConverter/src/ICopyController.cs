/*
 * Wraps a single file copy so callers can be given another implementation in its place.
 */
namespace de.eltetor.dbToLodasAsciiConverter.controller
{
    public interface ICopyController
    {
        void CopyWrapper( string source, string target);
    }
}
