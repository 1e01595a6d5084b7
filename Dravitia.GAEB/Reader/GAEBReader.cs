// Dravitia.GAEB, the GAEB file library the Dravitia parts (023, 069, 097) build on; not in the repository, written from its callers.
using System;
using System.IO;
using System.Linq;
using System.Xml;
using System.Xml.Linq;
using System.Xml.Serialization;
using Dravitia.GAEB.GAEBXML;

namespace Dravitia.GAEB.Reader
{
    /// <summary>
    /// Reads a GAEB exchange file. GAEB XML 3.2 (2012-01 and 2013-10) and 3.3 are read into their schema classes; a
    /// stream that is no XML is no GAEB XML file (null), GAEB 2000 has no reader here.
    /// </summary>
    public static class GAEBReader
    {
        private const string NamespacePrefix = "http://www.gaeb.de/GAEB_DA_XML/DA";

        public static GAEB_File ReadGaeb(Stream stream)
        {
            var content = new MemoryStream();
            stream.CopyTo(content);
            var head = System.Text.Encoding.ASCII.GetString(content.GetBuffer(), 0, (int)Math.Min(content.Length, 64));
            if (head.TrimStart().StartsWith("#begin[", StringComparison.OrdinalIgnoreCase))
            {
                throw new NotSupportedException("GAEB 2000 files can't be read, only GAEB XML 3.2 and 3.3.");
            }
            XDocument document;
            content.Position = 0;
            try
            {
                // Loaded from the bytes, so the encoding the XML declaration names (UTF-8, ISO-8859-1) is used.
                document = XDocument.Load(content);
            }
            catch (XmlException)
            {
                return null;
            }
            var root = document.Root;
            var ns = root.Name.NamespaceName;
            if (root.Name.LocalName != "GAEB" || !ns.StartsWith(NamespacePrefix, StringComparison.Ordinal))
            {
                return null;
            }
            var version = ns.Substring(ns.LastIndexOf('/') + 1);
            var versionDate = root.Element(XName.Get("GAEBInfo", ns))?.Element(XName.Get("VersDate", ns))?.Value;
            Type schemaType;
            if (version == "3.3")
            {
                schemaType = typeof(GAEBXML.Schemas.V3_3.tgGAEB);
            }
            else if (version == "3.2" && versionDate == "2012-01")
            {
                schemaType = typeof(GAEBXML.Schemas.V3_2_3.tgGAEB);
            }
            else if (version == "3.2" && versionDate != "2014-03")
            {
                schemaType = typeof(GAEBXML.Schemas.V3_2.Y2013.tgGAEB);
            }
            else
            {
                throw new NotSupportedException($"GAEB XML {version} ({versionDate}) can't be read, only 3.2 and 3.3.");
            }

            // The schema classes carry no namespace: the phase namespace of every element is dropped before reading.
            foreach (var element in root.DescendantsAndSelf().Where(e => e.Name.NamespaceName == ns))
            {
                element.Name = element.Name.LocalName;
            }
            root.Attributes().Where(a => a.IsNamespaceDeclaration).Remove();
            using (var xmlReader = document.CreateReader())
            {
                return (GAEB_File)new XmlSerializer(schemaType).Deserialize(xmlReader);
            }
        }
    }
}
