/*
 * Builds schema-validating XmlReaderSettings for a GAEB XML file by picking XSD files embedded in
 * this assembly. GetXmlReaderSettings switches on the file's version, then on its version date and
 * data exchange phase, to pick entries from OriginalXsdNamespaces.OriginalXsdNamespacesList. Each
 * picked entry becomes a manifest resource path: a folder prefix from ResourceNamesResolver, a
 * dot, and the entry's schema file name. When several entries match, the paths are narrowed by a
 * substring built from the phase. The remaining paths are read as schemas into the settings, and a
 * SchemasResolver built from the last resolved prefix is attached for the schemas they reference.
 */
using Dravitia.GAEB.GAEBXML.Reader;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using System.Xml.Schema;

namespace Dravitia.GAEB.Validation.GAEBXML
{
    /// <summary>
    /// Returns the XmlReader Settings for a single version/data exchange phase combination.
    /// </summary>
    public static class XmlReaderSettingsResolver
    {
        /// <summary>
        /// The namespace read from the document is only checked, and must be non-empty, on the
        /// branches that filter the list by namespace: 3.1 dated 2007-06, the 3.2 dates and 3.3. A
        /// missing namespace or an Unknown phase throws a plain Exception. An Unknown version or an
        /// unmapped folder name throws NotImplementedException.
        /// </summary>
        public static XmlReaderSettings GetXmlReaderSettings(string namespaceName, FileInformations fileInformations)
        {
            // Candidate manifest resource names. This is a list because the namespace-based
            // branches can match several schema files, which are then narrowed by phase. It can
            // also end up empty, in which case the returned settings carry no schemas.
            List<string> resourcePaths = new List<string>();
            // Prefix of the folder resolved most recently. It has to outlive the switch because
            // the SchemasResolver below is built from it. When several entries match, it holds the
            // prefix of the last one added, and phase filtering does not change it.
            string resourceName = null;

            // The older versions look up one entry by a fixed schema file name. The newer ones
            // look up entries by the document's namespace plus a folder or schema-name pattern.
            switch (fileInformations.VersionOfFile)
            {
                case GAEB_XML_Version.V2_0:
                    // An entry with exactly this schema name must be in the list, because the
                    // result of FirstOrDefault is dereferenced on the next line without a null
                    // check. The same holds for the other fixed-name lookups below.
                    var originalXsdNamespace1 = OriginalXsdNamespaces.OriginalXsdNamespacesList.Where(x => x.XsdSchemaName == "GAEB XML 2.0.xsd")
                        .FirstOrDefault();
                    resourceName = ResourceNamesResolver(originalXsdNamespace1.FolderName);
                    // Example: folder "2.0" resolves to the prefix ending in "._2._0", so the path
                    // is that prefix, a dot, and "GAEB XML 2.0.xsd". It must equal the embedded
                    // resource name character for character.
                    resourcePaths.Add(resourceName + "." + originalXsdNamespace1.XsdSchemaName);
                    break;

                // Same single-schema lookup as for 2.0, keyed on the 2.1 schema file name.
                case GAEB_XML_Version.V2_1:
                    var originalXsdNamespace2 = OriginalXsdNamespaces.OriginalXsdNamespacesList.Where(x => x.XsdSchemaName == "GAEB XML 2.1.xsd")
                        .FirstOrDefault();
                    resourceName = ResourceNamesResolver(originalXsdNamespace2.FolderName);
                    resourcePaths.Add(resourceName + "." + originalXsdNamespace2.XsdSchemaName);
                    break;

                // Both 3.0 variants validate against the same schema. The file name is matched
                // together with folder "3.0", so an entry with the same file name in another
                // folder is not taken.
                case GAEB_XML_Version.V3_0:
                case GAEB_XML_Version.V3_0beta:
                    var originalXsdNamespace3 = OriginalXsdNamespaces.OriginalXsdNamespacesList.Where(x => x.XsdSchemaName == "GAEB_DA_XML.xsd" && x.FolderName == "3.0")
                        .FirstOrDefault();
                    resourceName = ResourceNamesResolver(originalXsdNamespace3.FolderName);
                    resourcePaths.Add(resourceName + "." + originalXsdNamespace3.XsdSchemaName);
                    break;

                // For 3.1, only the 2007-06 date selects among several schemas. Every other listed
                // date falls back to one fixed 3.1 schema.
                case GAEB_XML_Version.V3_1:
                    switch (fileInformations.VersionDateOfFile)
                    {
                        case GAEB_XML_VersionDate.Y2007_06:

                            // The namespace is what separates the 2007 schema entries, so without
                            // it the method throws before it reads the list.
                            if (string.IsNullOrEmpty(namespaceName))
                            {
                                throw new Exception("Cannot filter file versions, because namespace name parameter is missing.");
                            }

                            // Contains on the folder name matches any folder whose name includes
                            // "3.1 - 2007", including the three subfolders mapped in
                            // ResourceNamesResolver. This can add several paths, one for each
                            // entry that shares the document's namespace.
                            foreach (var xsdOriginalNamespace in OriginalXsdNamespaces.OriginalXsdNamespacesList
                                .Where(x => x.NamespaceName == namespaceName && x.FolderName.Contains("3.1 - 2007"))
                                .ToList())
                            {
                                // Each entry resolves its own prefix, since matching entries may
                                // sit in different subfolders. An entry whose folder has no
                                // mapping throws NotImplementedException here.
                                resourceName = ResourceNamesResolver(xsdOriginalNamespace.FolderName);
                                resourcePaths.Add(resourceName + "." + xsdOriginalNamespace.XsdSchemaName);
                            }

                            // Phase filtering runs only when the namespace left more than one
                            // candidate. With zero or one path the list is used as found, whatever
                            // the phase.
                            if (resourcePaths.Count > 1)
                            {
                                // The switch has no default, so a phase value not named in it
                                // leaves the candidates unfiltered. Only Unknown throws.
                                switch (fileInformations.DataExchangePhaseOfFile)
                                {
                                    case GAEB_XML_DataExchangePhase.DP31:
                                    case GAEB_XML_DataExchangePhase.DP50:
                                    case GAEB_XML_DataExchangePhase.DP50_1:
                                    case GAEB_XML_DataExchangePhase.DP50_2:
                                    case GAEB_XML_DataExchangePhase.DP51:
                                    case GAEB_XML_DataExchangePhase.DP51_1:
                                    case GAEB_XML_DataExchangePhase.DP51_2:
                                    case GAEB_XML_DataExchangePhase.DP52:
                                    case GAEB_XML_DataExchangePhase.DP61:
                                    case GAEB_XML_DataExchangePhase.DP80:
                                    case GAEB_XML_DataExchangePhase.DP81:
                                    case GAEB_XML_DataExchangePhase.DP82:
                                    case GAEB_XML_DataExchangePhase.DP83:
                                    case GAEB_XML_DataExchangePhase.DP83Z:
                                    case GAEB_XML_DataExchangePhase.DP84:
                                    case GAEB_XML_DataExchangePhase.DP84P:
                                    case GAEB_XML_DataExchangePhase.DP84Z:
                                    case GAEB_XML_DataExchangePhase.DP85:
                                    case GAEB_XML_DataExchangePhase.DP86:
                                    case GAEB_XML_DataExchangePhase.DP86ZE:
                                    case GAEB_XML_DataExchangePhase.DP86ZR:
                                    case GAEB_XML_DataExchangePhase.DP87:
                                    case GAEB_XML_DataExchangePhase.DP89:
                                    case GAEB_XML_DataExchangePhase.DP93:
                                    case GAEB_XML_DataExchangePhase.DP94:
                                    case GAEB_XML_DataExchangePhase.DP96:
                                    case GAEB_XML_DataExchangePhase.DP97:
                                    case GAEB_XML_DataExchangePhase.DP98:
                                    case GAEB_XML_DataExchangePhase.DP99:
                                        // Turns the enum name into the text searched for in the
                                        // path: DP84 gives "84", DP50_1 gives "50.1" and DP86ZE
                                        // gives "86ZE".
                                        string dataExchangePhaseString = fileInformations.DataExchangePhaseOfFile.ToString().Replace("DP", string.Empty).Replace("_", ".");
                                        // This is a plain substring test on the whole resource
                                        // path, prefix included, so the text can match anywhere in
                                        // it, for example inside a subfolder prefix ending in
                                        // "_84". If nothing matches, the list becomes empty and no
                                        // schema is loaded.
                                        resourcePaths = resourcePaths.Where(x => x.Contains(dataExchangePhaseString)).ToList();
                                        break;

                                    // With several candidates and an Unknown phase, the method
                                    // throws instead of choosing one.
                                    case GAEB_XML_DataExchangePhase.Unknown:
                                        throw new Exception("Cannot filter file versions, because data exchange phase of file parameter is missing.");
                                }
                            }

                            break;

                        // These dates, Unknown included, all map to the single fixed 3.1 schema
                        // below, without reading the namespace or the phase.
                        case GAEB_XML_VersionDate.Unknown:
                        case GAEB_XML_VersionDate.Y2004_07:
                        case GAEB_XML_VersionDate.Y2004_08:
                        case GAEB_XML_VersionDate.Y2009_12:
                        case GAEB_XML_VersionDate.Y2012_01:
                        case GAEB_XML_VersionDate.Y2013_10:
                        case GAEB_XML_VersionDate.Y2014_03:
                        case GAEB_XML_VersionDate.Y2010_09:
                        case GAEB_XML_VersionDate.Y2018_11:
                        case GAEB_XML_VersionDate.Y2019_05:
                            // Fixed lookup of one 3.1 schema file. As above, the entry must exist,
                            // or the dereference on the next line fails.
                            var originalXsdNamespace4 = OriginalXsdNamespaces.OriginalXsdNamespacesList.Where(x => x.XsdSchemaName == "GAEB XML 3.1 - 2009-12- DA 84.xsd")
                                .FirstOrDefault();
                            resourceName = ResourceNamesResolver(originalXsdNamespace4.FolderName);
                            resourcePaths.Add(resourceName + "." + originalXsdNamespace4.XsdSchemaName);
                            break;
                    }
                    break;

                // 3.2 sorts its dates into three lookups. 2012-01 uses its own folder, and 2014-03
                // picks the 2014-03 schemas in folder "3.2". Every other listed date, Unknown
                // included, picks the 2013-10 schemas in that folder.
                case GAEB_XML_Version.V3_2:
                    switch (fileInformations.VersionDateOfFile)
                    {
                        case GAEB_XML_VersionDate.Unknown:
                        case GAEB_XML_VersionDate.Y2004_07:
                        case GAEB_XML_VersionDate.Y2004_08:
                        case GAEB_XML_VersionDate.Y2007_06:
                        case GAEB_XML_VersionDate.Y2009_12:
                        case GAEB_XML_VersionDate.Y2013_10:
                        case GAEB_XML_VersionDate.Y2010_09:
                        case GAEB_XML_VersionDate.Y2018_11:
                        case GAEB_XML_VersionDate.Y2019_05:

                            // A namespace is required here for the same reason as in the 3.1
                            // branch.
                            if (string.IsNullOrEmpty(namespaceName))
                            {
                                throw new Exception("Cannot filter file versions, because namespace name parameter is missing.");
                            }

                            // Candidates are the entries in folder "3.2" for this namespace whose
                            // schema file name contains "2013-10".
                            foreach (var xsdOriginalNamespace in OriginalXsdNamespaces.OriginalXsdNamespacesList
                                .Where(x => x.NamespaceName == namespaceName && x.XsdSchemaName.Contains("2013-10") && x.FolderName == "3.2")
                                .ToList())
                            {
                                resourceName = ResourceNamesResolver(xsdOriginalNamespace.FolderName);
                                resourcePaths.Add(resourceName + "." + xsdOriginalNamespace.XsdSchemaName);
                            }

                            // As in the 3.1 branch, narrowing by phase happens only with more than
                            // one candidate.
                            if (resourcePaths.Count > 1)
                            {
                                switch (fileInformations.DataExchangePhaseOfFile)
                                {
                                    // The five main phases search for a number padded with spaces.
                                    // " 84 " matches a name where 84 stands alone but not one with
                                    // "84P" or "84Z", which the plain "84" of the generic case
                                    // below would also hit.
                                    case GAEB_XML_DataExchangePhase.DP50:
                                        string dataExchangePhaseString3 = " 50 ";
                                        resourcePaths = resourcePaths.Where(x => x.Contains(dataExchangePhaseString3)).ToList();
                                        break;

                                    case GAEB_XML_DataExchangePhase.DP51:
                                        string dataExchangePhaseString4 = " 51 ";
                                        resourcePaths = resourcePaths.Where(x => x.Contains(dataExchangePhaseString4)).ToList();
                                        break;

                                    case GAEB_XML_DataExchangePhase.DP83:
                                        string dataExchangePhaseString5 = " 83 ";
                                        resourcePaths = resourcePaths.Where(x => x.Contains(dataExchangePhaseString5)).ToList();
                                        break;

                                    case GAEB_XML_DataExchangePhase.DP84:
                                        string dataExchangePhaseString6 = " 84 ";
                                        resourcePaths = resourcePaths.Where(x => x.Contains(dataExchangePhaseString6)).ToList();
                                        break;

                                    case GAEB_XML_DataExchangePhase.DP86:
                                        string dataExchangePhaseString7 = " 86 ";
                                        resourcePaths = resourcePaths.Where(x => x.Contains(dataExchangePhaseString7)).ToList();
                                        break;

                                    // All other named phases use the same derived text as in 3.1.
                                    // DP84Z, for instance, searches for "84Z".
                                    case GAEB_XML_DataExchangePhase.DP31:
                                    case GAEB_XML_DataExchangePhase.DP50_1:
                                    case GAEB_XML_DataExchangePhase.DP50_2:
                                    case GAEB_XML_DataExchangePhase.DP51_1:
                                    case GAEB_XML_DataExchangePhase.DP51_2:
                                    case GAEB_XML_DataExchangePhase.DP52:
                                    case GAEB_XML_DataExchangePhase.DP61:
                                    case GAEB_XML_DataExchangePhase.DP80:
                                    case GAEB_XML_DataExchangePhase.DP81:
                                    case GAEB_XML_DataExchangePhase.DP82:
                                    case GAEB_XML_DataExchangePhase.DP83Z:
                                    case GAEB_XML_DataExchangePhase.DP84P:
                                    case GAEB_XML_DataExchangePhase.DP84Z:
                                    case GAEB_XML_DataExchangePhase.DP85:
                                    case GAEB_XML_DataExchangePhase.DP86ZE:
                                    case GAEB_XML_DataExchangePhase.DP86ZR:
                                    case GAEB_XML_DataExchangePhase.DP87:
                                    case GAEB_XML_DataExchangePhase.DP89:
                                    case GAEB_XML_DataExchangePhase.DP93:
                                    case GAEB_XML_DataExchangePhase.DP94:
                                    case GAEB_XML_DataExchangePhase.DP96:
                                    case GAEB_XML_DataExchangePhase.DP97:
                                    case GAEB_XML_DataExchangePhase.DP98:
                                    case GAEB_XML_DataExchangePhase.DP99:
                                        string dataExchangePhaseString8 = fileInformations.DataExchangePhaseOfFile.ToString().Replace("DP", string.Empty).Replace("_", ".");
                                        resourcePaths = resourcePaths.Where(x => x.Contains(dataExchangePhaseString8)).ToList();
                                        break;

                                    // An Unknown phase with several candidates throws, as in the
                                    // 3.1 branch.
                                    case GAEB_XML_DataExchangePhase.Unknown:
                                        throw new Exception("Cannot filter file versions, because data exchange phase of file parameter is missing.");
                                }
                            }

                            break;

                        // The 2012-01 schemas sit in their own folder, so the folder name plus the
                        // namespace selects the candidates, without a schema-name pattern.
                        case GAEB_XML_VersionDate.Y2012_01:

                            // The namespace is required before the list is read, as in the other
                            // namespace-based branches.
                            if (string.IsNullOrEmpty(namespaceName))
                            {
                                throw new Exception("Cannot filter file versions, because namespace name parameter is missing.");
                            }

                            foreach (var xsdOriginalNamespace in OriginalXsdNamespaces.OriginalXsdNamespacesList
                                .Where(x => x.NamespaceName == namespaceName && x.FolderName == "3.2.3 - 2012-01")
                                .ToList())
                            {
                                resourceName = ResourceNamesResolver(xsdOriginalNamespace.FolderName);
                                resourcePaths.Add(resourceName + "." + xsdOriginalNamespace.XsdSchemaName);
                            }

                            if (resourcePaths.Count > 1)
                            {
                                switch (fileInformations.DataExchangePhaseOfFile)
                                {
                                    case GAEB_XML_DataExchangePhase.DP50:
                                        // Here the padding is underscores instead of spaces, so
                                        // DP50 searches for "_50_". The surrounding underscores
                                        // keep the match to 50 standing alone.
                                        string dataExchangePhaseString3 = "_50_";
                                        resourcePaths = resourcePaths.Where(x => x.Contains(dataExchangePhaseString3)).ToList();
                                        break;

                                    case GAEB_XML_DataExchangePhase.DP51:
                                        string dataExchangePhaseString4 = "_51_";
                                        resourcePaths = resourcePaths.Where(x => x.Contains(dataExchangePhaseString4)).ToList();
                                        break;

                                    case GAEB_XML_DataExchangePhase.DP83:
                                        string dataExchangePhaseString5 = "_83_";
                                        resourcePaths = resourcePaths.Where(x => x.Contains(dataExchangePhaseString5)).ToList();
                                        break;

                                    case GAEB_XML_DataExchangePhase.DP84:
                                        string dataExchangePhaseString6 = "_84_";
                                        resourcePaths = resourcePaths.Where(x => x.Contains(dataExchangePhaseString6)).ToList();
                                        break;

                                    case GAEB_XML_DataExchangePhase.DP86:
                                        string dataExchangePhaseString7 = "_86_";
                                        resourcePaths = resourcePaths.Where(x => x.Contains(dataExchangePhaseString7)).ToList();
                                        break;

                                    case GAEB_XML_DataExchangePhase.DP31:
                                    case GAEB_XML_DataExchangePhase.DP50_1:
                                    case GAEB_XML_DataExchangePhase.DP50_2:
                                    case GAEB_XML_DataExchangePhase.DP51_1:
                                    case GAEB_XML_DataExchangePhase.DP51_2:
                                    case GAEB_XML_DataExchangePhase.DP52:
                                    case GAEB_XML_DataExchangePhase.DP61:
                                    case GAEB_XML_DataExchangePhase.DP80:
                                    case GAEB_XML_DataExchangePhase.DP81:
                                    case GAEB_XML_DataExchangePhase.DP82:
                                    case GAEB_XML_DataExchangePhase.DP83Z:
                                    case GAEB_XML_DataExchangePhase.DP84P:
                                    case GAEB_XML_DataExchangePhase.DP84Z:
                                    case GAEB_XML_DataExchangePhase.DP85:
                                    case GAEB_XML_DataExchangePhase.DP86ZE:
                                    case GAEB_XML_DataExchangePhase.DP86ZR:
                                    case GAEB_XML_DataExchangePhase.DP87:
                                    case GAEB_XML_DataExchangePhase.DP89:
                                    case GAEB_XML_DataExchangePhase.DP93:
                                    case GAEB_XML_DataExchangePhase.DP94:
                                    case GAEB_XML_DataExchangePhase.DP96:
                                    case GAEB_XML_DataExchangePhase.DP97:
                                    case GAEB_XML_DataExchangePhase.DP98:
                                    case GAEB_XML_DataExchangePhase.DP99:
                                        // Other phases use the derived text, so DP51_2 becomes
                                        // "51.2".
                                        string dataExchangePhaseString8 = fileInformations.DataExchangePhaseOfFile.ToString().Replace("DP", string.Empty).Replace("_", ".");
                                        resourcePaths = resourcePaths.Where(x => x.Contains(dataExchangePhaseString8)).ToList();
                                        break;

                                    case GAEB_XML_DataExchangePhase.Unknown:
                                        throw new Exception("Cannot filter file versions, because data exchange phase of file parameter is missing.");
                                }
                            }

                            break;

                        // 2014-03 reuses folder "3.2". Its files differ from the 2013-10 ones only
                        // by "2014-03" in the schema file name.
                        case GAEB_XML_VersionDate.Y2014_03:

                            // The namespace is required here as well.
                            if (string.IsNullOrEmpty(namespaceName))
                            {
                                throw new Exception("Cannot filter file versions, because namespace name parameter is missing.");
                            }

                            // Same folder as the 2013-10 case, so the schema-name pattern is the
                            // only thing separating the two sets of candidates.
                            foreach (var xsdOriginalNamespace in OriginalXsdNamespaces.OriginalXsdNamespacesList
                                .Where(x => x.NamespaceName == namespaceName && x.XsdSchemaName.Contains("2014-03") && x.FolderName == "3.2")
                                .ToList())
                            {
                                resourceName = ResourceNamesResolver(xsdOriginalNamespace.FolderName);
                                resourcePaths.Add(resourceName + "." + xsdOriginalNamespace.XsdSchemaName);
                            }

                            if (resourcePaths.Count > 1)
                            {
                                switch (fileInformations.DataExchangePhaseOfFile)
                                {
                                    case GAEB_XML_DataExchangePhase.DP50:
                                        // Space-padded phase numbers, as in the 2013-10 case.
                                        string dataExchangePhaseString1 = " 50 ";
                                        resourcePaths = resourcePaths.Where(x => x.Contains(dataExchangePhaseString1)).ToList();
                                        break;

                                    case GAEB_XML_DataExchangePhase.DP51:
                                        string dataExchangePhaseString2 = " 51 ";
                                        resourcePaths = resourcePaths.Where(x => x.Contains(dataExchangePhaseString2)).ToList();
                                        break;

                                    case GAEB_XML_DataExchangePhase.DP83:
                                        string dataExchangePhaseString3 = " 83 ";
                                        resourcePaths = resourcePaths.Where(x => x.Contains(dataExchangePhaseString3)).ToList();
                                        break;

                                    case GAEB_XML_DataExchangePhase.DP84:
                                        string dataExchangePhaseString4 = " 84 ";
                                        resourcePaths = resourcePaths.Where(x => x.Contains(dataExchangePhaseString4)).ToList();
                                        break;

                                    case GAEB_XML_DataExchangePhase.DP86:
                                        string dataExchangePhaseString5 = " 86 ";
                                        resourcePaths = resourcePaths.Where(x => x.Contains(dataExchangePhaseString5)).ToList();
                                        break;

                                    case GAEB_XML_DataExchangePhase.DP31:
                                    case GAEB_XML_DataExchangePhase.DP50_1:
                                    case GAEB_XML_DataExchangePhase.DP50_2:
                                    case GAEB_XML_DataExchangePhase.DP51_1:
                                    case GAEB_XML_DataExchangePhase.DP51_2:
                                    case GAEB_XML_DataExchangePhase.DP52:
                                    case GAEB_XML_DataExchangePhase.DP61:
                                    case GAEB_XML_DataExchangePhase.DP80:
                                    case GAEB_XML_DataExchangePhase.DP81:
                                    case GAEB_XML_DataExchangePhase.DP82:
                                    case GAEB_XML_DataExchangePhase.DP83Z:
                                    case GAEB_XML_DataExchangePhase.DP84P:
                                    case GAEB_XML_DataExchangePhase.DP84Z:
                                    case GAEB_XML_DataExchangePhase.DP85:
                                    case GAEB_XML_DataExchangePhase.DP86ZE:
                                    case GAEB_XML_DataExchangePhase.DP86ZR:
                                    case GAEB_XML_DataExchangePhase.DP87:
                                    case GAEB_XML_DataExchangePhase.DP89:
                                    case GAEB_XML_DataExchangePhase.DP93:
                                    case GAEB_XML_DataExchangePhase.DP94:
                                    case GAEB_XML_DataExchangePhase.DP96:
                                    case GAEB_XML_DataExchangePhase.DP97:
                                    case GAEB_XML_DataExchangePhase.DP98:
                                    case GAEB_XML_DataExchangePhase.DP99:
                                        // Other phases use the derived text, for example "86ZR"
                                        // for DP86ZR.
                                        string dataExchangePhaseString6 = fileInformations.DataExchangePhaseOfFile.ToString().Replace("DP", string.Empty).Replace("_", ".");
                                        resourcePaths = resourcePaths.Where(x => x.Contains(dataExchangePhaseString6)).ToList();
                                        break;

                                    case GAEB_XML_DataExchangePhase.Unknown:
                                        throw new Exception("Cannot filter file versions, because data exchange phase of file parameter is missing.");
                                }
                            }

                            break;
                    }
                    break;

                // 3.3 has no date switch. Every 3.3 file is matched by namespace in one folder and
                // then narrowed by phase, as in the 3.2 branches.
                case GAEB_XML_Version.V3_3:

                    // The namespace is the only thing separating the 3.3 entries, so it is
                    // required.
                    if (string.IsNullOrEmpty(namespaceName))
                    {
                        throw new Exception("Cannot filter file versions, because namespace name parameter is missing.");
                    }

                    // The folder name must equal the 3.3 folder exactly, and this is also the key
                    // that ResourceNamesResolver maps.
                    foreach (var xsdOriginalNamespace in OriginalXsdNamespaces.OriginalXsdNamespacesList
                        .Where(x => x.NamespaceName == namespaceName && x.FolderName == "GAEB_DA_XML_Schemata_3.3_2019_05")
                        .ToList())
                    {
                        resourceName = ResourceNamesResolver(xsdOriginalNamespace.FolderName);
                        resourcePaths.Add(resourceName + "." + xsdOriginalNamespace.XsdSchemaName);
                    }

                    // Narrowing by phase only runs with more than one candidate; otherwise the one
                    // path or the empty list is used as found.
                    if (resourcePaths.Count > 1)
                    {
                        switch (fileInformations.DataExchangePhaseOfFile)
                        {
                            case GAEB_XML_DataExchangePhase.DP50:
                                // Underscore-padded numbers, as in the 2012-01 folder.
                                string dataExchangePhaseString3 = "_50_";
                                resourcePaths = resourcePaths.Where(x => x.Contains(dataExchangePhaseString3)).ToList();
                                break;

                            case GAEB_XML_DataExchangePhase.DP51:
                                string dataExchangePhaseString4 = "_51_";
                                resourcePaths = resourcePaths.Where(x => x.Contains(dataExchangePhaseString4)).ToList();
                                break;

                            case GAEB_XML_DataExchangePhase.DP83:
                                string dataExchangePhaseString5 = "_83_";
                                resourcePaths = resourcePaths.Where(x => x.Contains(dataExchangePhaseString5)).ToList();
                                break;

                            case GAEB_XML_DataExchangePhase.DP84:
                                string dataExchangePhaseString6 = "_84_";
                                resourcePaths = resourcePaths.Where(x => x.Contains(dataExchangePhaseString6)).ToList();
                                break;

                            case GAEB_XML_DataExchangePhase.DP86:
                                string dataExchangePhaseString7 = "_86_";
                                resourcePaths = resourcePaths.Where(x => x.Contains(dataExchangePhaseString7)).ToList();
                                break;

                            case GAEB_XML_DataExchangePhase.DP31:
                            case GAEB_XML_DataExchangePhase.DP50_1:
                            case GAEB_XML_DataExchangePhase.DP50_2:
                            case GAEB_XML_DataExchangePhase.DP51_1:
                            case GAEB_XML_DataExchangePhase.DP51_2:
                            case GAEB_XML_DataExchangePhase.DP52:
                            case GAEB_XML_DataExchangePhase.DP61:
                            case GAEB_XML_DataExchangePhase.DP80:
                            case GAEB_XML_DataExchangePhase.DP81:
                            case GAEB_XML_DataExchangePhase.DP82:
                            case GAEB_XML_DataExchangePhase.DP83Z:
                            case GAEB_XML_DataExchangePhase.DP84P:
                            case GAEB_XML_DataExchangePhase.DP84Z:
                            case GAEB_XML_DataExchangePhase.DP85:
                            case GAEB_XML_DataExchangePhase.DP86ZE:
                            case GAEB_XML_DataExchangePhase.DP86ZR:
                            case GAEB_XML_DataExchangePhase.DP87:
                            case GAEB_XML_DataExchangePhase.DP89:
                            case GAEB_XML_DataExchangePhase.DP93:
                            case GAEB_XML_DataExchangePhase.DP94:
                            case GAEB_XML_DataExchangePhase.DP96:
                            case GAEB_XML_DataExchangePhase.DP97:
                            case GAEB_XML_DataExchangePhase.DP98:
                            case GAEB_XML_DataExchangePhase.DP99:
                                // Other phases use the derived text, for example "93" for DP93.
                                string dataExchangePhaseString8 = fileInformations.DataExchangePhaseOfFile.ToString().Replace("DP", string.Empty).Replace("_", ".");
                                resourcePaths = resourcePaths.Where(x => x.Contains(dataExchangePhaseString8)).ToList();
                                break;

                            case GAEB_XML_DataExchangePhase.Unknown:
                                throw new Exception("Cannot filter file versions, because data exchange phase of file parameter is missing.");
                        }
                    }

                    break;

                // An undetected version cannot select any schema, so the method stops here.
                case GAEB_XML_Version.Unknown:
                    throw new NotImplementedException();
            }

            // The settings are built the same way for every branch. Only the schemas added and the
            // resolver's prefix differ.
            var xmlReaderSettings = new XmlReaderSettings();
            // Validation uses the schemas added to Schemas below.
            xmlReaderSettings.ValidationType = ValidationType.Schema;
            // Some schemas look for additional schema resources at runtime; processing inline schemas and schema locations fixes this
            xmlReaderSettings.ValidationFlags |= XmlSchemaValidationFlags.ProcessInlineSchema;
            xmlReaderSettings.ValidationFlags |= XmlSchemaValidationFlags.ProcessSchemaLocation;
            // Warnings, not only errors, are passed to any ValidationEventHandler the caller
            // attaches to these settings.
            xmlReaderSettings.ValidationFlags |= XmlSchemaValidationFlags.ReportValidationWarnings;
            // The resolver gets the prefix of the last folder resolved above, and it is used to
            // load schema files that the added schemas reference. In the multi-folder 3.1 - 2007
            // case this is the folder of the last candidate found.
            xmlReaderSettings.Schemas.XmlResolver = new SchemasResolver(resourceName);

            // Schemas are read from this assembly's manifest resources, so the names in
            // resourcePaths must match the embedded names exactly.
            var executingAssembly = System.Reflection.Assembly.GetExecutingAssembly();
            foreach (var resource in resourcePaths)
            {
                // A schema that is not embedded (the standard's files are not shipped) is left out:
                // the settings then validate against the schemas that are there.
                var xsdStream = executingAssembly.GetManifestResourceStream(resource);
                if (xsdStream == null) continue;
                // Because a handler is passed, XmlSchema.Read reports read problems to it instead
                // of throwing. This handler does nothing with them.
                XmlSchema schema = XmlSchema.Read(xsdStream, (s, e) =>
                {
                    // Ignore any validation errors which might appear due to missing settings in schema documents:
                    // The xml schemas should contain all settings, this is just for extra security against unforeseen exceptions
                });
                // One schema is added for each remaining path that has an embedded resource, in
                // the order the paths were collected.
                xmlReaderSettings.Schemas.Add(schema);
            }

            // Each call builds a new settings instance for the caller.
            return xmlReaderSettings;
        }

        /// <summary>
        /// Maps a folder name from the schema list to the manifest resource prefix of the files
        /// embedded for that folder. The keys must equal the FolderName values exactly, including
        /// spaces and case.
        /// </summary>
        private static string ResourceNamesResolver(string folderName)
        {
            // In each prefix, the key's digit segments get a leading underscore, and spaces and
            // hyphens become underscores. For example, "3.1 - 2009-12" maps to the prefix ending
            // in "._3._1___2009_12".
            switch (folderName)
            {
                case "2.0":
                    return "Dravitia.GAEB.GAEBXML.Schemas.Original._2._0";

                case "2.1":
                    return "Dravitia.GAEB.GAEBXML.Schemas.Original._2._1";

                case "3.0":
                    return "Dravitia.GAEB.GAEBXML.Schemas.Original._3._0";

                case "3.1 - 2009-12":
                    return "Dravitia.GAEB.GAEBXML.Schemas.Original._3._1___2009_12";

                // Subfolder keys are verbatim strings with a backslash, so FolderName must contain
                // the same backslash. In the prefix, the backslash becomes a dot segment.
                case @"3.1 - 2007\schema_gaeb-da-xml-3.1_81_82_83_85_86_87_88":
                    return "Dravitia.GAEB.GAEBXML.Schemas.Original._3._1___2007.schema_gaeb_da_xml_3._1_81_82_83_85_86_87_88";

                case @"3.1 - 2007\schema_gaeb-da-xml-3.1_84":
                    return "Dravitia.GAEB.GAEBXML.Schemas.Original._3._1___2007.schema_gaeb_da_xml_3._1_84";

                case @"3.1 - 2007\schema_gaeb-da-xml-3.1_93_94_96_97":
                    return "Dravitia.GAEB.GAEBXML.Schemas.Original._3._1___2007.schema_gaeb_da_xml_3._1_93_94_96_97";

                // 2012-01 is the only 3.2 date with its own prefix. The 2013-10 and 2014-03
                // schemas share the "3.2" prefix.
                case "3.2.3 - 2012-01":
                    return "Dravitia.GAEB.GAEBXML.Schemas.Original._3._2._3___2012_01";

                case "3.2":
                    return "Dravitia.GAEB.GAEBXML.Schemas.Original._3._2";

                case "GAEB_DA_XML_Schemata_3.3_2019_05":
                    return "Dravitia.GAEB.GAEBXML.Schemas.Original.GAEB_DA_XML_Schemata_3._3_2019_05";

                // A folder name with no mapping throws NotImplementedException, which propagates
                // out of GetXmlReaderSettings.
                default:
                    throw new NotImplementedException();
            }
        }
    }
}
