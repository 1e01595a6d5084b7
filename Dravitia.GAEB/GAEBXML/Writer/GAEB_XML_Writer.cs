// Dravitia.GAEB, the GAEB file library the Dravitia parts (023, 069, 097) build on; not in the repository, written from its callers.
using System;
using System.IO;
using System.Linq;
using System.Text;
using System.Xml;
using System.Xml.Linq;
using System.Xml.Serialization;

namespace Dravitia.GAEB.GAEBXML.Writer
{
    /// <summary>
    /// Writes a GAEB XML file: the schema classes in the namespace of their version and phase
    /// (http://www.gaeb.de/GAEB_DA_XML/DA{phase}/{version}), UTF-8.
    /// </summary>
    public static class GAEB_XML_Writer
    {
        /// <param name="brandingText">Written as a comment at the top of the file when <paramref name="withBranding"/> is set.</param>
        /// <param name="programName">The calling program, written to GAEBInfo/ProgName when given.</param>
        public static Stream GetStream(GAEB_File_XML gaebFile, string brandingText = null, bool withBranding = true, string programName = null)
        {
            if (gaebFile == null)
            {
                throw new ArgumentNullException(nameof(gaebFile));
            }
            var document = new XDocument();
            using (var writer = document.CreateWriter())
            {
                var namespaces = new XmlSerializerNamespaces();
                namespaces.Add(string.Empty, string.Empty);
                new XmlSerializer(gaebFile.GetType()).Serialize(writer, gaebFile, namespaces);
            }
            var root = document.Root;
            root.Attributes().Where(a => a.IsNamespaceDeclaration).Remove();
            var gaebInfo = root.Element("GAEBInfo");
            if (gaebInfo != null && !string.IsNullOrWhiteSpace(programName))
            {
                gaebInfo.SetElementValue("ProgName", programName);
            }
            XNamespace ns = $"http://www.gaeb.de/GAEB_DA_XML/DA{gaebFile.DataPhase}/{gaebFile.NamespaceVersion}";
            foreach (var element in root.DescendantsAndSelf())
            {
                element.Name = ns + element.Name.LocalName;
            }
            if (withBranding && !string.IsNullOrWhiteSpace(brandingText))
            {
                document.AddFirst(new XComment(" " + brandingText + " "));
            }

            var stream = new MemoryStream();
            using (var xmlWriter = XmlWriter.Create(stream, new XmlWriterSettings { Encoding = new UTF8Encoding(false), Indent = true, CloseOutput = false }))
            {
                document.Save(xmlWriter);
            }
            stream.Position = 0;
            return stream;
        }
    }
}
