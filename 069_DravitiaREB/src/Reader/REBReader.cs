using System.IO;
using System.Threading.Tasks;

namespace Dravitia.REB.Reader
{
    /// <summary>
    /// Convenience entry point; the given stream is disposed after reading.
    /// </summary>
    public static class REBReader
    {
        /// <summary>
        /// Reads an incoming <see cref="Stream" /> with .reb data and returns a <see cref="REBFile" />
        /// </summary>
        public static async Task<REBFile> ReadStreamAsync(Stream rebStream)
        {
            using (var fileReader = new REBFileReader(rebStream))
            {
                return await fileReader.ReadFileAsync().ConfigureAwait(false);
            }
        }
    }
}
