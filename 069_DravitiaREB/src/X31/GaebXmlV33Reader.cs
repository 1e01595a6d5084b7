/*
 * Converts a deserialized GAEB XML 3.3 quantity-determination file into a Project with a single
 * ServiceSpecification. ReadFromGaeb copies the bidder, buyer, item number schema, catalogues and
 * dates. It then walks the bill-of-quantities body, recursing through ReadItems and ReadGroup into
 * ReadPosition. Item numbers are built from the RNoPart values of the enclosing groups, using
 * _lastItemNumber as a running prefix that each group saves and restores. Each position's quantity
 * takeoff rows are parsed as REB rows and turned into quantity calculations.
 */
using Dravitia.AVA;
using Dravitia.AVA.Contents;
using Dravitia.AVA.Contents.ServiceSpecificationContents;
using Dravitia.AVA.Converter.FromGAEB.GAEBXML.From_3_3.ProjectInformation;
using Dravitia.AVA.Converter.FromGAEB.GAEBXML.From_3_3.ServiceSpecification;
using Dravitia.AVA.Converter.Shared;
using Dravitia.AVA.Interfaces;
using Dravitia.GAEB.GAEBXML.Schemas.V3_3;
using Dravitia.REB.Formulas.Serialization;
using Dravitia.REB.ToAVA;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Dravitia.REB.X31
{
    public class GaebXmlV33Reader
    {
        /// <summary>
        /// Holds the dotted number of the group currently being read, e.g. "01.02". It is empty at
        /// the top level.
        /// </summary>
        private string _lastItemNumber = string.Empty;
        private readonly tgGAEB _gaebFile;
        private readonly Action<Formulas.QuantityTakeoffRowBase, Calculation> _afterCalculationCreationCallback;
        /// <summary>
        /// One set is shared by every REBRowsToPositionConverter this reader creates, so all
        /// positions read by this instance add to the same set.
        /// </summary>
        private readonly HashSet<Calculation> _calculationsToExcludeFromTotal = new HashSet<Calculation>();
        /// <summary>
        /// Assigned at the start of ReadFromGaeb. ReadGroup looks up catalogues in it and
        /// ReadPosition passes its ProjectItemNumberSchema, so both must run only after it is set.
        /// </summary>
        private ServiceSpecification _serviceSpecification;

        public GaebXmlV33Reader(tgGAEB gaebFile, Action<Formulas.QuantityTakeoffRowBase, Calculation> afterCalculationCreationCallback)
        {
            _gaebFile = gaebFile ?? throw new ArgumentNullException(nameof(gaebFile));
            _afterCalculationCreationCallback = afterCalculationCreationCallback;
        }

        public Project ReadFromGaeb()
        {
            // The number prefix is reset so that a second call does not start beneath the last
            // group of an earlier run.
            _lastItemNumber = string.Empty;
            var project = new Project();
            _serviceSpecification = new ServiceSpecification();
            project.ServiceSpecifications.Add(_serviceSpecification);

            if (_gaebFile.ShouldSerializeQtyDeterm())
            {
                var dataTransferFormat = _gaebFile.QtyDeterm;

                if (dataTransferFormat.ShouldSerializeCTR())
                {
                    var bidder = new GetPartyInformation(dataTransferFormat.CTR).Get();
                    // A bidder whose fields are all empty is stored as null.
                    _serviceSpecification.Bidder = PartyInformationUtilities.ReturnNullWhenAllEmpty(bidder);
                }

                if (dataTransferFormat.ShouldSerializeOWN())
                {
                    var buyer = new GetPartyInformation(dataTransferFormat.OWN).Get();
                    project.ProjectInformation.Buyer = PartyInformationUtilities.ReturnNullWhenAllEmpty(buyer);
                }

                if (dataTransferFormat.ShouldSerializeBoQ())
                {
                    var boundQuantityBlock = dataTransferFormat.BoQ;

                    if (boundQuantityBlock.ShouldSerializeBoQBkdn() && boundQuantityBlock.BoQBkdn.Any())
                    {
                        project.ProjectInformation.ItemNumberSchema = new GetItemNumberSchema(boundQuantityBlock.BoQBkdn).Get();
                    }

                    _serviceSpecification.GaebXmlId = boundQuantityBlock.ID;

                    // Catalogues are loaded before the body is read, because ReadGroup resolves
                    // each CtlgAssign against _serviceSpecification.ProjectCatalogues.
                    if (boundQuantityBlock.ShouldSerializeCtlg() && boundQuantityBlock.Ctlg.Any())
                    {
                        foreach (var projectCatalogue in ProjectCatalogueReader.GetProjectCatalogues(boundQuantityBlock.Ctlg))
                        {
                            _serviceSpecification.ProjectCatalogues.Add(projectCatalogue);
                        }
                    }

                    // Only top-level body items are read here; nested items are reached through
                    // ReadGroup.
                    if (boundQuantityBlock.ShouldSerializeBoQBody() && boundQuantityBlock.BoQBody.ShouldSerializeItems() && boundQuantityBlock.BoQBody.Items.Any())
                    {
                        foreach (var contentElement in boundQuantityBlock.BoQBody.Items)
                        {
                            foreach (var element in ReadItems(contentElement))
                            {
                                _serviceSpecification.Elements.Add(element);
                            }
                        }
                    }
                }

                if (dataTransferFormat.ShouldSerializeQtyDetermInfo())
                {
                    var projectInformation = dataTransferFormat.QtyDetermInfo;
                    if (projectInformation.ServiceProvisionStartDateSpecified)
                    {
                        // A date that is flagged as specified but still holds default(DateTime) is
                        // skipped, leaving the planned date unset.
                        if (projectInformation.ServiceProvisionStartDate != default(DateTime))
                        {
                            _serviceSpecification.PlannedExecutionStart = projectInformation.ServiceProvisionStartDate;
                        }
                    }

                    if (projectInformation.ServiceProvisionEndDateSpecified)
                    {
                        if (projectInformation.ServiceProvisionEndDate != default(DateTime))
                        {
                            _serviceSpecification.PlannedExecutionEnd = projectInformation.ServiceProvisionEndDate;
                        }
                    }

                    project.ProjectInformation.Description = projectInformation.ProjDescr;
                    _serviceSpecification.Description = projectInformation.OrdDescr;
                }
            }

            return project;
        }

        /// <summary>
        /// This is a lazy iterator. Each caller enumerates it at once inside its own foreach, so
        /// groups are read in document order while _lastItemNumber still holds the right prefix.
        /// Item types other than categories and item lists yield nothing.
        /// </summary>
        private IEnumerable<IElement> ReadItems(object currentItem)
        {
            switch (currentItem)
            {
                case tgBoQCtgyQD boqCategory:
                    {
                        yield return ReadGroup(boqCategory);
                        break;
                    }
                case tgItemlistQD positions:
                    {
                        if (positions.ShouldSerializeItem())
                        {
                            foreach (var position in positions.Item)
                            {
                                yield return ReadPosition(position);
                            }
                        }
                        break;
                    }
            }
        }

        private ServiceSpecificationGroup ReadGroup(tgBoQCtgyQD gaebGroup)
        {
            var serviceSpecificationGroup = new ServiceSpecificationGroup();
            // Saves the parent prefix so it can be restored after the children are read. Sibling
            // groups then extend the same parent instead of each other.
            var parentItemNumber = _lastItemNumber;

            serviceSpecificationGroup.GaebXmlId = gaebGroup.ID;

            if (gaebGroup.ShouldSerializeRNoPart())
            {
                var itemNumber = string.Empty;
                if (!string.IsNullOrWhiteSpace(_lastItemNumber))
                {
                    // Any trailing dot is removed before joining, so the prefix "01" with the part
                    // "02" gives "01.02". At the top level the part alone is used.
                    itemNumber = _lastItemNumber.TrimEnd('.') + ".";
                }
                itemNumber += gaebGroup.RNoPart;
                _lastItemNumber = itemNumber;
                serviceSpecificationGroup.ItemNumber = new ItemNumber(itemNumber);
            }

            if (gaebGroup.ShouldSerializeCtlgAssign())
            {
                foreach (var gaebCatalogue in gaebGroup.CtlgAssign)
                {
                    // Matches the GAEB catalogue ID to a loaded project catalogue. If none
                    // matches, the reference keeps its code but gets Guid.Empty as its id.
                    var catalogueId = _serviceSpecification
                                        .ProjectCatalogues
                                        .FirstOrDefault(pc => pc.GaebXmlId == gaebCatalogue.CtlgID)?.Id;
                    serviceSpecificationGroup.CatalogueReferences.Add(new CatalogueReference
                    {
                        CatalogueReferenceKey = gaebCatalogue.CtlgCode,
                        CatalogueReferenceId = catalogueId ?? System.Guid.Empty
                    });
                }
            }

            if (gaebGroup.ShouldSerializeBoQBody() && gaebGroup.BoQBody.ShouldSerializeItems())
            {
                foreach (var contentElement in gaebGroup.BoQBody.Items)
                {
                    foreach (var element in ReadItems(contentElement))
                    {
                        serviceSpecificationGroup.Elements.Add(element);
                    }
                }
            }

            // Restores the parent prefix, undoing this group's extension for the next sibling.
            _lastItemNumber = parentItemNumber;
            return serviceSpecificationGroup;
        }

        private Position ReadPosition(tgItemQD gaebItem)
        {
            var position = new Position();

            // A position extends the prefix but never changes _lastItemNumber, so later siblings
            // see the same group prefix.
            var itemNumber = string.Empty;
            if (gaebItem.ShouldSerializeRNoPart())
            {
                if (!string.IsNullOrWhiteSpace(_lastItemNumber))
                {
                    itemNumber = _lastItemNumber.TrimEnd('.') + ".";
                }
                itemNumber += gaebItem.RNoPart;
            }

            // An index is appended as one more dotted part: group "01.02", part "0010" and index
            // "A" give "01.02.0010.A". Without a part, the index alone is used.
            if (gaebItem.ShouldSerializeRNoIndex())
            {
                if (string.IsNullOrWhiteSpace(itemNumber))
                {
                    itemNumber = gaebItem.RNoIndex;
                }
                else
                {
                    itemNumber = itemNumber.TrimEnd('.') + "." + gaebItem.RNoIndex;
                }
            }

            // If no part or index is present, ItemNumber is left unset rather than holding an
            // empty number.
            if (!string.IsNullOrWhiteSpace(itemNumber))
            {
                position.ItemNumber = new ItemNumber(itemNumber);
            }

            position.GaebXmlId = gaebItem.ID;

            if (gaebItem.ShouldSerializeQtyDeterm())
            {
                var quantityDetermination = gaebItem.QtyDeterm;
                if (quantityDetermination.ShouldSerializeQDetermItem() && quantityDetermination.QDetermItem.Any())
                {
                    var quantityDeterminationRows = quantityDetermination.QDetermItem;
                    var parsedRows = new List<Formulas.QuantityTakeoffRowBase>();
                    foreach (var row in quantityDeterminationRows)
                    {
                        if (row.ShouldSerializeQTakeoff() && row.QTakeoff.ShouldSerializeRow())
                        {
                            var rowString = row.QTakeoff.Row;
                            // The first two characters of each row are replaced with "11" before
                            // REB parsing, which needs a row of at least two characters; a shorter
                            // one makes Substring throw.
                            rowString = "11" + rowString.Substring(2);
                            var csvRow = REBRowDeserializer.ReadSingleRow(rowString);
                            // BvbsExplanation is copied only onto rows that parse as
                            // QuantityTakeoffRow; other row kinds are added without it.
                            if (csvRow is Formulas.QuantityTakeoffRow qtoRow && row.ShouldSerializeBvbsExplanation())
                            {
                                qtoRow.BvbsExplanation = row.BvbsExplanation;
                            }
                            parsedRows.Add(csvRow);
                        }
                    }

                    // All parsed rows of this position are converted together, so calculations in
                    // one row can refer to rows read earlier for the same position.
                    var rebRowConverter = new REBRowsToPositionConverter(parsedRows, _serviceSpecification.ProjectItemNumberSchema, _calculationsToExcludeFromTotal, _afterCalculationCreationCallback);
                    var positionFromRows = rebRowConverter.ConvertRowsToPosition();
                    // Only the long text and the quantity components are taken from the converted
                    // position; its other data is discarded.
                    position.LongText = positionFromRows.LongText;
                    foreach (var calculation in positionFromRows.QuantityComponents)
                    {
                        position.QuantityComponents.Add(calculation);
                    }
                }
            }

            return position;
        }
    }
}
