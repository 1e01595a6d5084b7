/*
 * Fills the project's single service specification from a GAEB XML 3.3 award file in one pass.
 * Project name and label come first, then owner and contractor, then bill data, the item number
 * schema and catalogues, and finally the bill body through GetElement. A missing award or BoQ ends
 * the run early and keeps whatever was already set. Catalogues are added before the body is read
 * because groups look up their catalogue assignments in the specification's project catalogues.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Dravitia.AVA.Converter.FromGAEB.ConversionFinalizer;
using Dravitia.AVA.Converter.FromGAEB.GAEBXML.From_3_3.ProjectInformation;
using Dravitia.AVA.Converter.FromGAEB.GAEBXML.From_3_3.ServiceSpecification;
using Dravitia.AVA.Converter.FromGAEB.GAEBXML.From_3_3.ServiceSpecification.Elements;
using Dravitia.GAEB.GAEBXML.Schemas.V3_3;

namespace Dravitia.AVA.Converter.FromGAEB.GAEBXML.From_3_3
{
    /// <summary>
    /// Reads a GAEB XML 3.3 award file (DA 80-86) into the project's one service specification: project data,
    /// owner and contractor, item number schema, catalogues and the groups, positions and texts of the bill.
    /// </summary>
    internal class FromGAEBXML_3_3
    {
        private readonly tgGAEB _gaebFile;
        private readonly Project _project;
        private readonly Finalizer _finalizer;
        private readonly bool _supportSkippedTiersInItemNumbers;

        internal FromGAEBXML_3_3(tgGAEB gaebFile, Project project, Finalizer finalizer, bool supportSkippedTiersInItemNumbers)
        {
            _gaebFile = gaebFile ?? throw new ArgumentNullException(nameof(gaebFile));
            _project = project ?? throw new ArgumentNullException(nameof(project));
            _finalizer = finalizer;
            _supportSkippedTiersInItemNumbers = supportSkippedTiersInItemNumbers;
        }

        internal void Create(IConverterPlugin importPlugin)
        {
            // Single throws unless the project holds exactly one service specification.
            var serviceSpecification = _project.ServiceSpecifications.Single();
            // These are set before the award check, so they are kept even when the file has no
            // award.
            _project.ProjectInformation.Name = _gaebFile.PrjInfo?.NamePrj;
            _project.ProjectInformation.DescriptionShort = _gaebFile.PrjInfo?.LblPrj;
            var award = _gaebFile.Award;
            if (award == null)
            {
                return;
            }
            // A party is read only when it has an address; otherwise Buyer or Bidder stays
            // untouched.
            if (award.OWN?.Address != null)
            {
                _project.ProjectInformation.Buyer = new GetPartyInformation(award.OWN).Get();
            }
            if (award.CTR?.Address != null)
            {
                serviceSpecification.Bidder = new GetPartyInformation(award.CTR).Get();
            }
            var boq = award.BoQ;
            if (boq == null)
            {
                return;
            }
            serviceSpecification.GaebXmlId = boq.ID;
            if (boq.BoQInfo != null)
            {
                serviceSpecification.Name = boq.BoQInfo.Name;
                serviceSpecification.Description = GAEBHtmlReader.GetPlainText(boq.BoQInfo.LblTx?.Any);
                if (boq.BoQInfo.ShouldSerializeBoQBkdn())
                {
                    var schema = new GetItemNumberSchema(boq.BoQInfo.BoQBkdn).Get();
                    // The caller's flag is copied onto the freshly read schema.
                    schema.SkipNonExistingLevelsInPositionItemNumbers = _supportSkippedTiersInItemNumbers;
                    _project.ProjectInformation.ItemNumberSchema = schema;
                }
                if (boq.BoQInfo.ShouldSerializeCtlg())
                {
                    foreach (var catalogue in ProjectCatalogueReader.GetProjectCatalogues(boq.BoQInfo.Ctlg))
                    {
                        serviceSpecification.ProjectCatalogues.Add(catalogue);
                    }
                }
            }
            // A missing body or an empty item list leaves the specification without elements.
            if (boq.BoQBody?.ShouldSerializeItems() == true)
            {
                // These maps and the helper are shared by every top-level element. The top level
                // starts from an empty item number, so top-level groups are numbered by their
                // RNoPart alone.
                var basePositionIds = new Dictionary<string, Guid>();
                var baseGroupIds = new Dictionary<string, Guid>();
                var repetitionPositionHelper = new RepetitionPositionHelper();
                foreach (var item in boq.BoQBody.Items)
                {
                    foreach (var element in GetElement.Get(item, _project, _finalizer, string.Empty, serviceSpecification, importPlugin, basePositionIds, baseGroupIds, repetitionPositionHelper))
                    {
                        serviceSpecification.Elements.Add(element);
                    }
                }
            }
        }
    }
}
