/*
 * Converts a parsed GAEB XML file into a Project. The file is first replaced by its uplifted form,
 * an empty Project with one service specification is created, and GetProject picks a
 * version-specific converter by the file's runtime schema type to fill it. A Finalizer bound to
 * that project and its first service specification is handed to the converter and finished
 * afterwards. Create then applies item number corrections, records the file's detailed version as
 * origin detail and imports invalid bidder comments. A file of no handled schema type ends in an
 * exception instead of a project.
 */
using Dravitia.AVA.Contents;
using Dravitia.AVA.Converter.FromGAEB.ConversionFinalizer;
using Dravitia.AVA.Converter.FromGAEB.GAEBXML.From_2_1;
using Dravitia.AVA.Converter.FromGAEB.GAEBXML.From_3_0;
using Dravitia.AVA.Converter.FromGAEB.GAEBXML.From_3_1_2007;
using Dravitia.AVA.Converter.FromGAEB.GAEBXML.From_3_1_2009;
using Dravitia.AVA.Converter.FromGAEB.GAEBXML.From_3_2_2013;
using Dravitia.AVA.Converter.FromGAEB.GAEBXML.From_3_2_2014;
using Dravitia.AVA.Converter.FromGAEB.GAEBXML.From_3_2_3;
using Dravitia.AVA.Converter.FromGAEB.GAEBXML.From_3_3;
using Dravitia.AVA.Converter.FromGAEB.GAEBXML.UpliftOldGAEBXML;
using System;
using Dravitia.GAEB.GAEBXML;
using System.Linq;

namespace Dravitia.AVA.Converter.FromGAEB.GAEBXML
{
    internal class FromGAEBXML
    {
        /// <summary>
        /// Not readonly because UpliftIfNecessary replaces it; every later step reads the uplifted
        /// file.
        /// </summary>
        private GAEB_File_XML _gaebXmlFile;
        /// <summary>
        /// Passed unchanged to each version converter and to the item number corrections.
        /// </summary>
        private readonly bool _supportSkippedTiersInItemNumbers;

        internal FromGAEBXML(GAEB_File_XML gaebXmlFile, bool supportSkippedTiersInItemNumbers = true)
        {
            // A null file is rejected here, so the other members do not check it again.
            _gaebXmlFile = gaebXmlFile ?? throw new ArgumentNullException(nameof(gaebXmlFile));
            _supportSkippedTiersInItemNumbers = supportSkippedTiersInItemNumbers;
        }

        /// <summary>
        /// Creats the <see cref="Project"/> from the GAEB File
        /// </summary>
        internal Project Create(IConverterPlugin importPlugin = null)
        {
            // Older GAEB XML files are uplifted to a newer specification first
            UpliftIfNecessary();

            var data = new Project();
            // The plugin is optional; when given, it sees the still empty project and the uplifted
            // file before any content is converted.
            if (importPlugin != null)
            {
                importPlugin.HandleConversionStart(data, _gaebXmlFile);
            }

            // Exactly one service specification is added; the Finalizer taking index 0 and the
            // Single() calls below depend on this.
            data.ServiceSpecifications.Add(new Dravitia.AVA.Contents.ServiceSpecification());

            var conversionFinalizer = new Finalizer(data, data.ServiceSpecifications[0]);
            var project = GetProject(data, conversionFinalizer, importPlugin);
            if (project != null)
            {
                ItemNumberSchemaCorrectionsHandler.MakeItemNumberRelatedCorrectionsIfRequired(project, conversionFinalizer, _gaebXmlFile, _supportSkippedTiersInItemNumbers);
                project.ServiceSpecifications.Single().OriginDetail = _gaebXmlFile.DetailedVersion;

                // With the commerce exchange phase flag set, the origin detail becomes the
                // detailed version followed by "_Commerce".
                if (_gaebXmlFile.IsCommerceExchangePhase)
                {
                    project.ServiceSpecifications.Single().OriginDetail += "_Commerce";
                }

                InvalidBidderCommentImportHelper.ImportInvalidBidderCommentsFromGaebXML(project, _gaebXmlFile);
                return project;
            }

            // If null is returned, there was no matching schema found
            if (_gaebXmlFile is Dravitia.GAEB.GAEBXML.Schemas.V2_0.GAEB)
            {
                // The check runs on the uplifted file, so only a file that is still of the 2.0
                // type after uplifting ends here.
                throw new NotSupportedException("GAEB XML Schema Version 2.0 is not supported.");
            }

            // Any other schema type that matched no case in GetProject ends here.
            throw new NotImplementedException();
        }

        /// <summary>
        /// Fills projectToReturn in place through the converter matching the file's runtime type
        /// and returns that same instance, or null when no case matches.
        /// </summary>
        private Project GetProject(Project projectToReturn, Finalizer conversionFinalizer, IConverterPlugin importPlugin)
        {
            var schemaFound = false;
            // Cast to specific file import
            switch (_gaebXmlFile)
            {
                case Dravitia.GAEB.GAEBXML.Schemas.V2_1.GAEB gaeb2_1:
                    new FromGAEBXML_2_1(gaeb2_1, projectToReturn, conversionFinalizer, _supportSkippedTiersInItemNumbers).Create(importPlugin);
                    break;
                case Dravitia.GAEB.GAEBXML.Schemas.V3_1_2007.tgGAEB gaeb2007:
                    new FromGAEBXML_3_1_2007(gaeb2007, projectToReturn, conversionFinalizer, _supportSkippedTiersInItemNumbers).Create(importPlugin);
                    break;
                case Dravitia.GAEB.GAEBXML.Schemas.V3_1_2009.tgGAEB gaeb2009:
                    new FromGAEBXML_3_1_2009(gaeb2009, projectToReturn, conversionFinalizer, _supportSkippedTiersInItemNumbers).Create(importPlugin);
                    break;
                case Dravitia.GAEB.GAEBXML.Schemas.V3_0.GAEB gaeb3_0:
                    new FromGAEBXML_3_0(gaeb3_0, projectToReturn, conversionFinalizer, _supportSkippedTiersInItemNumbers).Create(importPlugin);
                    break;
                case Dravitia.GAEB.GAEBXML.Schemas.V3_2.Y2013.tgGAEB gaeb2013:
                    new FromGAEBXML_3_2_2013(gaeb2013, projectToReturn, conversionFinalizer, _supportSkippedTiersInItemNumbers).Create(importPlugin);
                    break;
                case Dravitia.GAEB.GAEBXML.Schemas.V3_2_3.tgGAEB gaeb3_2_3:
                    new FromGAEBXML_3_2_3(gaeb3_2_3, projectToReturn, conversionFinalizer, _supportSkippedTiersInItemNumbers).Create(importPlugin);
                    break;
                case Dravitia.GAEB.GAEBXML.Schemas.V3_2.Y2014.tgGAEB gaeb2014:
                    new FromGAEBXML_3_2_2014(gaeb2014, projectToReturn, conversionFinalizer, _supportSkippedTiersInItemNumbers).Create(importPlugin);
                    break;
                case Dravitia.GAEB.GAEBXML.Schemas.V3_3.tgGAEB gaeb3_3:
                    new FromGAEBXML_3_3(gaeb3_3, projectToReturn, conversionFinalizer, _supportSkippedTiersInItemNumbers).Create(importPlugin);
                    break;
                default:
                    // Reached only when no listed schema type matches; the flag then makes the
                    // method return null before Finish runs.
                    schemaFound = true;
                    break;
            }

            if (schemaFound == true)
            {
                return null;
            }

            // After everything happened
            conversionFinalizer.Finish();
            // Finish runs only after a converter has filled the project, and before Create applies
            // its corrections and origin detail.
            return projectToReturn;
        }

        private void UpliftIfNecessary()
        {
            // The uplift returns the file to use from here on, which may be a different object, so
            // the field is overwritten; Create calls this before anything else reads the file.
            _gaebXmlFile = new UpliftGAEBXML(_gaebXmlFile).UpliftIfNecessary();
        }
    }
}
