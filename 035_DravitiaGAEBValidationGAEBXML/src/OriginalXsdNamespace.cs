namespace Dravitia.GAEB.Validation.GAEBXML
{
    /// <summary>
    /// One bundled schema file: its name, target namespace, the library schema it includes and its folder.
    /// </summary>
    public class OriginalXsdNamespace
    {
        public OriginalXsdNamespace(string xsdSchemaName, string namespaceName, string libSchemaName, string folderName)
        {
            XsdSchemaName = xsdSchemaName;
            NamespaceName = namespaceName;
            LibSchemaName = libSchemaName;
            FolderName = folderName;
        }

        public string XsdSchemaName { get; }

        public string NamespaceName { get; }

        public string LibSchemaName { get; }

        public string FolderName { get; }
    }
}
