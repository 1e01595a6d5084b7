/*
 * Resolves schema references by loading them from resources embedded in this assembly instead of
 * from disk or network.
 */
using System;
using System.IO;
using System.Net;
using System.Reflection;
using System.Xml;

namespace Dravitia.GAEB.Validation.GAEBXML
{
    public class SchemasResolver : XmlResolver
    {
        private string FolderName { get; set; }

        public SchemasResolver(string folderName)
        {
            FolderName = folderName;
        }

        public override object GetEntity(Uri absoluteUri, string role, Type ofObjectToReturn)
        {
            var fileName = Path.GetFileName(absoluteUri.ToString());
            // Only the file name survives, so "../xsd/b.xsd" with folder "F" becomes resource
            // "F.b.xsd".
            var resourceName = FolderName + "." + fileName;
            // Yields null when no resource has that name.
            return Assembly.GetExecutingAssembly().GetManifestResourceStream(resourceName);
        }

        public override ICredentials Credentials
        {
            // Credentials are discarded because resolution never touches the network.
            set { }
        }
    }
}
