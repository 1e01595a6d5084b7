/*
 * Converts between a GAEB file and an AVA project in both directions. On import, a new project is
 * given exactly one empty service specification, the reader chosen by the file's runtime type
 * fills it, and all readers share one Finalizer. That finalizer's queued actions run once reading
 * ends. The item number schema is rebuilt if needed, and the origin detail is recorded. Plugin
 * hooks wrap each stage. On export, one ToGAEBXML_3_2 converter writes both 3.2 and 3.3 output;
 * any other destination type throws.
 */
using System;
using Dravitia.AVA.Converter.ToGAEB;
using Dravitia.AVA.Converter.ToGaebAva;
using Dravitia.GAEB;
using Dravitia.GAEB.GAEBXML;

namespace Dravitia.AVA.Converter
{
    /// <summary>
    /// The GAEB file format a project is converted to. GAEB 90 and GAEB 2000 have no writer.
    /// </summary>
    public enum DestinationGAEBType
    {
        GAEB90,
        GAEB2000,
        GAEBXML_V3_2,
        GAEBXML_V3_3,
    }

    /// <summary>
    /// The exchange phase of the written GAEB XML file: Base is DA 80, Transfer 81 … Grant 86.
    /// </summary>
    public enum GAEBTargetExchangePhase
    {
        Base = 0,
        Transfer = 1,
        CostEstimate = 2,
        Request = 3,
        Offer = 4,
        SideOffer = 5,
        Grant = 6,
    }

    /// <summary>
    /// Converts between the AVA project and the GAEB exchange files.
    /// </summary>
    public static class Converter
    {
        /// <summary>
        /// A null importPlugin is allowed: every hook call is made with ?., so without a plugin the
        /// hooks are simply skipped.
        /// </summary>
        public static Project ConvertFromGaeb(GAEB_File gaebFile, IConverterPlugin importPlugin = null)
        {
            if (gaebFile == null)
            {
                throw new ArgumentNullException(nameof(gaebFile));
            }
            // FromGAEBXML (the importer of all GAEB XML versions) can't be built: the readers of 2.x to 3.1 aren't there.
            var project = new Project();
            var serviceSpecification = new Contents.ServiceSpecification();
            project.ServiceSpecifications.Add(serviceSpecification);
            // The start hook runs after the empty specification is added. The 3.2 2013 reader
            // calls Single() on ServiceSpecifications, so a plugin that adds or removes
            // specifications here makes that reader throw.
            importPlugin?.HandleConversionStart(project, gaebFile);
            var finalizer = new FromGAEB.ConversionFinalizer.Finalizer(project, serviceSpecification);
            switch (gaebFile)
            {
                // Every reader is passed true for supporting skipped tiers in item numbers; the
                // 3.2 2013 reader copies that flag onto the item number schema it reads.
                case GAEB.GAEBXML.Schemas.V3_3.tgGAEB gaeb3_3:
                    new FromGAEB.GAEBXML.From_3_3.FromGAEBXML_3_3(gaeb3_3, project, finalizer, true).Create(importPlugin);
                    break;
                case GAEB.GAEBXML.Schemas.V3_2_3.tgGAEB gaeb3_2_3:
                    new FromGAEB.GAEBXML.From_3_2_3.FromGAEBXML_3_2_3(gaeb3_2_3, project, finalizer, true).Create(importPlugin);
                    break;
                case GAEB.GAEBXML.Schemas.V3_2.Y2013.tgGAEB gaeb2013:
                    new FromGAEB.GAEBXML.From_3_2_2013.FromGAEBXML_3_2_2013(gaeb2013, project, finalizer, true).Create(importPlugin);
                    break;
                // An unsupported file type throws after HandleConversionStart has run, so the
                // plugin then gets no HandleConversionEnd.
                default:
                    throw new NotSupportedException($"{gaebFile.GetType().Name} can't be converted, only GAEB XML 3.2 and 3.3 files.");
            }
            // Deferred actions run only after the reader has added every element, so they can
            // resolve references to elements that appear later in the file. They also run before
            // the schema check below.
            finalizer.Finish();
            if (serviceSpecification.ShouldRebuildItemNumberSchema())
            {
                importPlugin?.HandleRebuildItemNumberSchemaStart(project);
                serviceSpecification.RebuildItemNumberSchema();
                importPlugin?.HandleRebuildItemNumberSchemaEnd(project);
            }
            // OriginDetail is set after any schema rebuild and just before the end hook, so the
            // plugin sees it there.
            serviceSpecification.OriginDetail = ((GAEB_File_XML)gaebFile).DetailedVersion;
            importPlugin?.HandleConversionEnd(project, gaebFile);
            return project;
        }

        /// <summary>
        /// Uses no plugin, branding text or program name; the null creation date becomes
        /// DateTime.Now.
        /// </summary>
        public static GAEB_File ConvertToGaeb(Project project, GAEBTargetExchangePhase targetExchangePhase = GAEBTargetExchangePhase.Base, DestinationGAEBType destinationGAEBType = DestinationGAEBType.GAEBXML_V3_3)
        {
            return ConvertToGaeb(project, null, targetExchangePhase, destinationGAEBType, null, null, null);
        }

        /// <param name="brandingText">Written to GAEBInfo/ProgSystem.</param>
        /// <param name="programName">Written to GAEBInfo/ProgName.</param>
        /// <param name="creationDate">Date and time of the file, now when null.</param>
        public static GAEB_File ConvertToGaeb(Project project, IConverterPlugin exportPlugin, GAEBTargetExchangePhase targetExchangePhase, DestinationGAEBType destinationGAEBType, string brandingText, string programName, DateTime? creationDate)
        {
            if (project == null)
            {
                throw new ArgumentNullException(nameof(project));
            }
            // The converter is built before the destination type is checked, so an unsupported
            // type still constructs it and only then throws.
            var converter = new ToGAEBXML_3_2(project, exportPlugin, targetExchangePhase, brandingText, programName, creationDate ?? DateTime.Now);
            switch (destinationGAEBType)
            {
                // The same converter serves both versions: Create writes 3.2, and CreateV3_3
                // writes 3.3.
                case DestinationGAEBType.GAEBXML_V3_2:
                    return converter.Create();
                case DestinationGAEBType.GAEBXML_V3_3:
                    return converter.CreateV3_3();
                // GAEB90, GAEB2000 and any undefined value cast to the enum end here.
                default:
                    throw new NotSupportedException($"{destinationGAEBType} files can't be written, only GAEB XML 3.2 and 3.3.");
            }
        }
    }
}
