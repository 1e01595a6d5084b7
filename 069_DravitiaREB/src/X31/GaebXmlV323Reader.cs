/*
 * Reads a GAEB XML 3.2.3 quantity determination document into a new Project holding a single
 * ServiceSpecification, including the optional REB take-off rows. ReadFromGaeb copies the parties,
 * the item number schema, the catalogues and the dates, then walks the BoQ body through ReadItems.
 * ReadItems sends groups to ReadGroup, which recurses back into ReadItems, and sends item lists to
 * ReadPosition. The _lastItemNumber field carries the enclosing group's item number down this
 * recursion, and ReadGroup restores it on exit. ReadPosition parses each take-off row as a REB row
 * and hands the rows, the shared exclusion set and the optional callback to
 * REBRowsToPositionConverter.
 */
using Dravitia.AVA;
using Dravitia.AVA.Contents;
using Dravitia.AVA.Contents.ServiceSpecificationContents;
using Dravitia.AVA.Converter.FromGAEB.GAEBXML;
using Dravitia.AVA.Converter.FromGAEB.GAEBXML.From_3_2_3.ProjectInformation;
using Dravitia.AVA.Converter.FromGAEB.GAEBXML.From_3_2_3.ServiceSpecification;
using Dravitia.AVA.Converter.Shared;
using Dravitia.AVA.Interfaces;
using Dravitia.GAEB.GAEBXML.Schemas.V3_2_3;
using Dravitia.REB.Formulas;
using Dravitia.REB.Formulas.Serialization;
using Dravitia.REB.ToAVA;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Dravitia.REB.X31
{
    /// <summary>
    /// Reads a given V3.2.3 GAEB XML file, with specialization on the optional REB fields
    /// </summary>
    public class GaebXmlV323Reader
    {
        private readonly tgGAEB _gaebFile;
        private readonly Action<QuantityTakeoffRowBase, Calculation> _afterCalculationCreationCallback;
        private Dravitia.AVA.Contents.ServiceSpecification _serviceSpecification;
        /// <summary>
        /// Item number prefix of the group currently being read, for example "01.02"; it is empty
        /// at top level.
        /// </summary>
        private string _lastItemNumber = string.Empty;
        /// <summary>
        /// Created once per reader and never cleared here, so its entries persist across every
        /// ReadFromGaeb call on this instance; every REBRowsToPositionConverter created by this
        /// reader receives this same set.
        /// </summary>
        private readonly HashSet<Calculation> _calculationsToExcludeFromTotal = new HashSet<Calculation>();

        /// <summary>
        /// The callback may be null; it is stored unchanged and passed to each row converter.
        /// </summary>
        public GaebXmlV323Reader(tgGAEB gaebFile, Action<QuantityTakeoffRowBase, Calculation> afterCalculationCreationCallback)
        {
            _gaebFile = gaebFile ?? throw new ArgumentNullException(nameof(gaebFile));
            _afterCalculationCreationCallback = afterCalculationCreationCallback;
        }

        public Project ReadFromGaeb()
        {
            // Reset so that a repeated call starts item numbering at top level again.
            _lastItemNumber = string.Empty;
            var project = new Project();
            // The field is replaced on every call, and ReadGroup and ReadPosition work against
            // whichever specification was created last.
            _serviceSpecification = new Dravitia.AVA.Contents.ServiceSpecification();
            project.ServiceSpecifications.Add(_serviceSpecification);

            if (_gaebFile.ShouldSerializeQtyDeterm())
            {
                var gaebQtyDeterm = _gaebFile.QtyDeterm;
                if (gaebQtyDeterm.ShouldSerializeCTR())
                {
                    var bidder = new GetPartyInformation(gaebQtyDeterm.CTR).Get();
                    _serviceSpecification.Bidder = PartyInformationUtilities.ReturnNullWhenAllEmpty(bidder);
                }
                if (gaebQtyDeterm.ShouldSerializeOWN())
                {
                    var buyer = new GetPartyInformation(gaebQtyDeterm.OWN).Get();
                    project.ProjectInformation.Buyer = PartyInformationUtilities.ReturnNullWhenAllEmpty(buyer);
                }
                if (gaebQtyDeterm.ShouldSerializeBoQ())
                {
                    var gaebBoQ = gaebQtyDeterm.BoQ;
                    // The schema is only replaced when the breakdown has entries; otherwise the
                    // project keeps whatever ItemNumberSchema it starts with.
                    if (gaebBoQ.ShouldSerializeBoQBkdn() && gaebBoQ.BoQBkdn.Any())
                    {
                        project.ProjectInformation.ItemNumberSchema = new GetItemNumberSchema(gaebBoQ.BoQBkdn).Get();
                    }
                    _serviceSpecification.GaebXmlId = gaebBoQ.ID;
                    // Catalogues must be added before the body is read, because ReadGroup resolves
                    // each CtlgAssign by matching its CtlgID against these catalogues' GaebXmlId.
                    if (gaebBoQ.ShouldSerializeCtlg() && gaebBoQ.Ctlg.Any())
                    {
                        foreach (var catalogue in ProjectCatalogueReader.GetProjectCatalogues(gaebBoQ.Ctlg))
                        {
                            _serviceSpecification.ProjectCatalogues.Add(catalogue);
                        }
                    }
                    if (gaebBoQ.ShouldSerializeBoQBody() && gaebBoQ.BoQBody.ShouldSerializeItems() && gaebBoQ.BoQBody.Items.Any())
                    {
                        foreach (var currentItem in gaebBoQ.BoQBody.Items)
                        {
                            foreach (var element in this.ReadItems(currentItem))
                            {
                                _serviceSpecification.Elements.Add(element);
                            }
                        }
                    }
                }
                if (gaebQtyDeterm.ShouldSerializeQtyDetermInfo())
                {
                    var qtyDetermInfo = gaebQtyDeterm.QtyDetermInfo;
                    // A date that is flagged as specified but still equals default(DateTime) is
                    // skipped, so the planned start or end stays unset.
                    if (qtyDetermInfo.ServiceProvisionStartDateSpecified)
                    {
                        if (qtyDetermInfo.ServiceProvisionStartDate != default)
                        {
                            _serviceSpecification.PlannedExecutionStart = qtyDetermInfo.ServiceProvisionStartDate;
                        }
                    }
                    if (qtyDetermInfo.ServiceProvisionEndDateSpecified)
                    {
                        if (qtyDetermInfo.ServiceProvisionEndDate != default)
                        {
                            _serviceSpecification.PlannedExecutionEnd = qtyDetermInfo.ServiceProvisionEndDate;
                        }
                    }
                    project.ProjectInformation.Description = qtyDetermInfo.ProjDescr;
                    _serviceSpecification.Description = qtyDetermInfo.OrdDescr;
                }
            }

            return project;
        }

        /// <summary>
        /// Lazily yields one group per tgBoQCtgyQD and one Position per entry of a tgItemlistQD,
        /// and nothing for any other item type. Each yielded element is built when the caller
        /// enumerates, and the callers' foreach loops keep the _lastItemNumber changes in document
        /// order.
        /// </summary>
        private IEnumerable<IElement> ReadItems(object currentItem)
        {
            switch (currentItem)
            {
                case tgBoQCtgyQD gaebGroup:
                    yield return this.ReadGroup(gaebGroup);
                    break;
                case tgItemlistQD positionContainer:
                    if (positionContainer.ShouldSerializeItem())
                    {
                        foreach (var position in positionContainer.Item)
                        {
                            yield return ReadPosition(position);
                        }
                    }
                    break;
            }
        }

        private ServiceSpecificationGroup ReadGroup(tgBoQCtgyQD gaebGroup)
        {
            var avaGroup = new ServiceSpecificationGroup();

            // Saved so it can be restored after the children are read; otherwise sibling groups
            // and positions would be numbered under this group's prefix.
            var previousItemNumber = this._lastItemNumber;

            avaGroup.GaebXmlId = gaebGroup.ID;

            if (gaebGroup.ShouldSerializeRNoPart())
            {
                var currentItemNumber = string.Empty;
                if (!string.IsNullOrWhiteSpace(_lastItemNumber))
                {
                    // Trimming then appending a single dot avoids a double separator; for example,
                    // a prefix of "01." with RNoPart "02" gives "01.02". A group without RNoPart
                    // leaves the prefix unchanged, so its children are numbered under the parent's
                    // prefix.
                    currentItemNumber = _lastItemNumber.TrimEnd('.') + ".";
                }
                currentItemNumber += gaebGroup.RNoPart;

                _lastItemNumber = currentItemNumber;
                avaGroup.ItemNumber = new ItemNumber(currentItemNumber);
            }
            if (gaebGroup.ShouldSerializeCtlgAssign())
            {
                // A catalog assignment usually has only one entry: the local
                // assignment for this object
                // Optional Rechenansätze sometimes have more entries though
                foreach (var gaebCatalogue in gaebGroup.CtlgAssign)
                {
                    // A CtlgID with no matching project catalogue produces a reference whose id is
                    // Guid.Empty.
                    var desiredCataglogue = _serviceSpecification.ProjectCatalogues.FirstOrDefault(pc => pc.GaebXmlId == gaebCatalogue.CtlgID)?.Id;
                    avaGroup.CatalogueReferences.Add(new CatalogueReference
                    {
                        CatalogueReferenceKey = gaebCatalogue.CtlgCode,
                        CatalogueReferenceId = desiredCataglogue ?? Guid.Empty,
                    });
                }
            }


            if (gaebGroup.ShouldSerializeBoQBody() && gaebGroup.BoQBody.ShouldSerializeItems())
            {
                foreach (var gaebItem in gaebGroup.BoQBody.Items)
                {
                    foreach (var element in ReadItems(gaebItem))
                    {
                        avaGroup.Elements.Add(element);
                    }
                }
            }

            this._lastItemNumber = previousItemNumber;
            return avaGroup;
        }

        private Position ReadPosition(tgItemQD gaebItem)
        {
            var position = new Position();

            var completeItemNumber = string.Empty;
            // The group prefix is used only when the item has an RNoPart; for example, prefix
            // "01.02" with RNoPart "0010" gives "01.02.0010".
            if (gaebItem.ShouldSerializeRNoPart())
            {
                if (!string.IsNullOrWhiteSpace(_lastItemNumber))
                {
                    completeItemNumber = _lastItemNumber.TrimEnd('.') + ".";
                }
                completeItemNumber += gaebItem.RNoPart;
            }
            if (gaebItem.ShouldSerializeRNoIndex())
            {
                // Without an RNoPart, the RNoIndex alone becomes the number; otherwise it is
                // appended, so "01.02.0010" with index "A" gives "01.02.0010.A".
                if (string.IsNullOrWhiteSpace(completeItemNumber))
                {
                    completeItemNumber = gaebItem.RNoIndex;
                }
                else
                {
                    completeItemNumber = completeItemNumber.TrimEnd('.') + "." + gaebItem.RNoIndex;
                }
            }

            // If the item has neither part, the position keeps no ItemNumber.
            if (!string.IsNullOrWhiteSpace(completeItemNumber))
            {
                position.ItemNumber = new ItemNumber(completeItemNumber);
            }

            position.GaebXmlId = gaebItem.ID;
            if (gaebItem.ShouldSerializeQtyDeterm())
            {
                var qtyDeterm = gaebItem.QtyDeterm;
                if (qtyDeterm.ShouldSerializeQDetermItem() && qtyDeterm.QDetermItem.Any())
                {
                    var allQDetermItems = qtyDeterm.QDetermItem;
                    var allRows = new List<QuantityTakeoffRowBase>();
                    foreach (var qDetermItem in allQDetermItems)
                    {
                        if (qDetermItem.ShouldSerializeQTakeoff() && qDetermItem.QTakeoff.ShouldSerializeRow())
                        {
                            var rowString = qDetermItem.QTakeoff.Row;
                            // The row's first two characters are replaced with "11" before it is
                            // parsed. A row shorter than two characters makes Substring throw, and
                            // a row of exactly two characters becomes just "11".
                            rowString = "11" + rowString.Substring(2);
                            var rebRow = REBRowDeserializer.ReadSingleRow(rowString);
                            // The BVBS explanation is only kept when the parsed row is a
                            // QuantityTakeoffRow; other row types drop it.
                            if (rebRow is QuantityTakeoffRow qtyRow && qDetermItem.ShouldSerializeBvbsExplanation())
                            {
                                qtyRow.BvbsExplanation = qDetermItem.BvbsExplanation;
                            }
                            allRows.Add(rebRow);
                        }
                    }

                    // Only items that contain at least one QDetermItem reach the converter;
                    // positions without take-off data keep an empty long text and no quantity
                    // components.
                    var rebRowsToAvaConverter = new REBRowsToPositionConverter(allRows, this._serviceSpecification.ProjectItemNumberSchema, _calculationsToExcludeFromTotal, _afterCalculationCreationCallback);
                    var convertedPosition = rebRowsToAvaConverter.ConvertRowsToPosition();
                    // Only the long text and the quantity components are taken from the converted
                    // position; the item number and GaebXmlId come from the GAEB item itself.
                    position.LongText = convertedPosition.LongText;
                    foreach (var convertedPositionCalculation in convertedPosition.QuantityComponents)
                    {
                        position.QuantityComponents.Add(convertedPositionCalculation);
                    }
                }
            }

            return position;
        }
    }
}
