// Dravitia.GAEB, the GAEB file library the Dravitia parts (023, 069, 097) build on; not in the repository, written from its callers.
using System;
using System.IO;
using Dravitia.GAEB.GAEBXML;
using Dravitia.GAEB.GAEBXML.Writer;

namespace Dravitia.GAEB.Writer
{
    /// <summary>
    /// Writes a GAEB file in its own format; only GAEB XML has a writer.
    /// </summary>
    public static class GAEBWriter
    {
        public static Stream GetStream(GAEB_File gaebFile, string brandingText = null, bool withBranding = true, string programName = null)
        {
            if (gaebFile is GAEB_File_XML gaebXmlFile)
            {
                return GAEB_XML_Writer.GetStream(gaebXmlFile, brandingText, withBranding, programName);
            }
            throw new NotSupportedException($"{gaebFile?.GetType().Name ?? "null"} has no writer, only GAEB XML files are written.");
        }
    }
}
