/*
 * Reads .reb data from a stream as code page 850 text and builds a REBFile, which is cached after
 * the first call. Lines are trimmed of trailing tabs and 75-character legacy lines are padded to
 * 80. Any line that is not then 80 characters long is skipped. The first two characters select the
 * line type: "00" starts a new calculation section and sets the file version, and "11" adds a row
 * to the last section.
 */
using Dravitia.REB.Formulas.Serialization;
using System;
using System.IO;
using System.Text;
using System.Threading.Tasks;

namespace Dravitia.REB.Reader
{
    public class REBFileReader : IDisposable
    {
        private readonly Stream _rebStream;
        private REBFile _rebFile;

        public REBFileReader(Stream rebStream)
        {
            _rebStream = rebStream;
        }

        public void Dispose()
        {
            _rebStream?.Dispose();
        }

        public async Task<REBFile> ReadFileAsync()
        {
            // A second call returns the cached result, because the stream has already been
            // consumed.
            if (_rebFile != null)
            {
                return _rebFile;
            }

            _rebFile = new REBFile();

            // On .NET Core, code page 850 is available only after this provider is registered.
            Encoding.RegisterProvider(CodePagesEncodingProvider.Instance);
            var encoding = Encoding.GetEncoding(850);

            // Disposing the StreamReader also disposes the wrapped stream.
            using (var rebFileReader = new StreamReader(_rebStream, encoding))
            {
                while (!rebFileReader.EndOfStream)
                {
                    var currentLine = await GetCurrentLineAsync(rebFileReader).ConfigureAwait(false);
                    if (string.IsNullOrWhiteSpace(currentLine))
                    {
                        continue;
                    }

                    // For example, a 75-character legacy line gets 5 spaces and reaches the 80
                    // characters that the column offsets used by the section and row readers
                    // require.
                    if (currentLine.Length == 75)
                    {
                        currentLine += new string(' ', 5);
                    }
                    // DO4 lines are 80 items long
                    // Legacy reb lines are only 75 items long
                    // Lines of any other length are an unknown format and are ignored
                    var isRebFileLine = currentLine.Length == 80;
                    if (!isRebFileLine)
                    {
                        continue;
                    }

                    var endOfLineNumber = currentLine.Substring(0, 2);
                    switch (endOfLineNumber)
                    {
                        case "00":
                            // Each "00" line overwrites the file version, so the last section
                            // start decides it.
                            var section = REBSectionReader.ReadCalculationSectionBeginning(currentLine, out var fileVersion);
                            _rebFile.Version = fileVersion;
                            _rebFile.CalculationSections.Add(section);
                            break;
                        case "11":
                            // Rows that appear before any "00" line get an implicit empty section,
                            // and the file is marked as the 1979 format.
                            if (_rebFile.CalculationSections.Count == 0)
                            {
                                // <= 1979 files
                                _rebFile.CalculationSections.Add(new CalculationSection());
                                _rebFile.Version = REBFileVersion.Reb1979;
                            }
                            var row = REBRowDeserializer.ReadSingleRow(currentLine);
                            _rebFile.CalculationSections[_rebFile.CalculationSections.Count - 1].Rows.Add(row);
                            break;
                        default:
                            // Unexpected line type, just ignore it
                            break;
                    }
                }
            }

            return _rebFile;
        }

        private static async Task<string> GetCurrentLineAsync(StreamReader rebFileReader)
        {
            if (rebFileReader.EndOfStream)
            {
                return null;
            }

            var line = await rebFileReader.ReadLineAsync().ConfigureAwait(false);
            // Trailing tabs are removed before the length check, so a line of 80 characters
            // followed by tabs is still accepted.
            return line?.TrimEnd('\t');
        }
    }
}
