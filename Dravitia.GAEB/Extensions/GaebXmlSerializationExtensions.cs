// Dravitia.GAEB, the GAEB file library the Dravitia parts (023, 069, 097) build on; not in the repository, written from its callers.
using System.IO;
using System.Xml.Serialization;

namespace Dravitia.GAEB.Extensions
{
    public static class GaebXmlSerializationExtensions
    {
        /// <summary>
        /// A part of a GAEB XML file as XML text, under the given element name and without namespace.
        /// </summary>
        public static string SerializeToXml<T>(this T element, string elementName)
        {
            var namespaces = new XmlSerializerNamespaces();
            namespaces.Add(string.Empty, string.Empty);
            using (var writer = new StringWriter())
            {
                new XmlSerializer(typeof(T), new XmlRootAttribute(elementName)).Serialize(writer, element, namespaces);
                return writer.ToString();
            }
        }
    }
}
