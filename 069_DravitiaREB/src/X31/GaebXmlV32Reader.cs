/*
 * Turns a GAEB XML 3.2 quantity determination into a Project that holds a single
 * ServiceSpecification. ReadFromGaeb copies the parties, the item number schema, the catalogues,
 * the IDs, the dates and the descriptions, then walks the BoQ body. ReadItems sends each category
 * to ReadGroup and each item list entry to ReadPosition, and ReadGroup recurses into its own body.
 * The running dotted number prefix is kept in _lastItemNumber: ReadGroup extends it for its
 * children and restores it afterwards. Each position's takeoff rows are parsed as REB rows and
 * turned into quantity components by REBRowsToPositionConverter.
 */
using Dravitia.AVA;
using Dravitia.AVA.Contents;
using Dravitia.AVA.Converter.FromGAEB.GAEBXML.From_3_2_2013.ProjectInformation;
using Dravitia.AVA.Converter.FromGAEB.GAEBXML.From_3_2_2013.ServiceSpecification;
using Dravitia.AVA.Converter.Shared;
using Dravitia.AVA.Interfaces;
using Dravitia.GAEB.GAEBXML.Schemas.V3_2.Y2013;
using Dravitia.REB.Formulas;
using Dravitia.REB.Formulas.Serialization;
using Dravitia.REB.Formulas.Utilities;
using Dravitia.REB.ToAVA;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Dravitia.REB.X31
{
    public class GaebXmlV32Reader
    {
        readonly tgGAEB _gaebFile;
        /// <summary>
        /// Handed unchanged to every REBRowsToPositionConverter this reader creates; the
        /// constructor accepts null for it.
        /// </summary>
        readonly Action<QuantityTakeoffRowBase, Dravitia.AVA.Contents.ServiceSpecificationContents.Calculation> _afterCalculationCreationCallback;

        /// <summary>
        /// Set by ReadFromGaeb and read by ReadGroup and ReadPosition, so those two only work while
        /// a read is running.
        /// </summary>
        ServiceSpecification _serviceSpecification;
        /// <summary>
        /// Created once per reader and never cleared here, so every position converted by this
        /// instance shares the same set.
        /// </summary>
        readonly HashSet<Dravitia.AVA.Contents.ServiceSpecificationContents.Calculation> _calculationsToExcludeFromTotal = new HashSet<Dravitia.AVA.Contents.ServiceSpecificationContents.Calculation>();

        public GaebXmlV32Reader(tgGAEB gaebFile, Action<QuantityTakeoffRowBase, Dravitia.AVA.Contents.ServiceSpecificationContents.Calculation> afterCalculationCreationCallback)
        {
            _gaebFile = gaebFile ?? throw new ArgumentNullException(nameof(gaebFile));
            _afterCalculationCreationCallback = afterCalculationCreationCallback;
        }

        /// <summary>
        /// Dotted number prefix of the innermost numbered group being read; it is empty at top
        /// level.
        /// </summary>
        string _lastItemNumber = string.Empty;

        public Project ReadFromGaeb()
        {
            // ReadGroup restores the prefix on normal exit, so this reset only matters if an
            // earlier read stopped partway through.
            _lastItemNumber = string.Empty;

            var project = new Project();
            _serviceSpecification = new ServiceSpecification();
            project.ServiceSpecifications.Add(_serviceSpecification);

            if (_gaebFile.ShouldSerializeQtyDeterm())
            {
                var quantityDetermination = _gaebFile.QtyDeterm;
                if (quantityDetermination.ShouldSerializeCTR())
                {
                    var bidder = new GetPartyInformation(quantityDetermination.CTR).Get();
                    _serviceSpecification.Bidder = PartyInformationUtilities.ReturnNullWhenAllEmpty(bidder);
                }
                if (quantityDetermination.ShouldSerializeOWN())
                {
                    var buyer = new GetPartyInformation(quantityDetermination.OWN).Get();
                    project.ProjectInformation.Buyer = PartyInformationUtilities.ReturnNullWhenAllEmpty(buyer);
                }

                if (quantityDetermination.ShouldSerializeBoQ())
                {
                    var boqProps = quantityDetermination.BoQ;
                    // Any() runs only after ShouldSerializeBoQBkdn, so a missing breakdown is
                    // never enumerated.
                    if (boqProps.ShouldSerializeBoQBkdn() && boqProps.BoQBkdn.Any())
                    {
                        project.ProjectInformation.ItemNumberSchema = new GetItemNumberSchema(boqProps.BoQBkdn).Get();
                    }

                    _serviceSpecification.GaebXmlId = boqProps.ID;

                    // Catalogues must be added before the body is read, because ReadGroup resolves
                    // CtlgAssign entries against ProjectCatalogues by GaebXmlId.
                    if (boqProps.ShouldSerializeCtlg() && boqProps.Ctlg.Any())
                    {
                        var catalogues = ProjectCatalogueReader.GetProjectCatalogues(boqProps.Ctlg);
                        foreach (var catalogue in catalogues)
                        {
                            _serviceSpecification.ProjectCatalogues.Add(catalogue);
                        }
                    }

                    if (boqProps.ShouldSerializeBoQBody() && boqProps.BoQBody.ShouldSerializeItems() && boqProps.BoQBody.Items.Any())
                    {
                        // Items of other types, as handled in ReadItems, produce no elements and
                        // are dropped.
                        foreach (var currentItem in boqProps.BoQBody.Items)
                        {
                            foreach (var element in ReadItems(currentItem))
                            {
                                _serviceSpecification.Elements.Add(element);
                            }
                        }
                    }
                }

                if (quantityDetermination.ShouldSerializeQtyDetermInfo())
                {
                    var determinationProps = quantityDetermination.QtyDetermInfo;
                    if (determinationProps.ServiceProvisionStartDateSpecified)
                    {
                        // A date that is flagged as specified but holds default(DateTime) is
                        // treated as absent, and the planned date stays unset.
                        if (determinationProps.ServiceProvisionStartDate != default)
                        {
                            _serviceSpecification.PlannedExecutionStart = determinationProps.ServiceProvisionStartDate;
                        }
                    }
                    if (determinationProps.ServiceProvisionEndDateSpecified)
                    {
                        if (determinationProps.ServiceProvisionEndDate != default)
                        {
                            _serviceSpecification.PlannedExecutionEnd = determinationProps.ServiceProvisionEndDate;
                        }
                    }

                    // Copied even when the source value is null.
                    project.ProjectInformation.Description = determinationProps.ProjDescr;
                    _serviceSpecification.Description = determinationProps.OrdDescr;
                }
            }

            return project;
        }

        /// <summary>
        /// Lazy iterator: ReadGroup and ReadPosition run only while the caller enumerates. The
        /// callers enumerate fully and in order, which keeps _lastItemNumber consistent. A category
        /// yields one group and an item list yields one Position per item.
        /// </summary>
        IEnumerable<IElement> ReadItems(object currentItem)
        {
            switch (currentItem)
            {
                case tgBoQCtgyQD gaebGroup:
                    yield return ReadGroup(gaebGroup);
                    break;
                case tgItemlistQD gaebItemList:
                    if (gaebItemList.ShouldSerializeItem())
                    {
                        foreach (var itemlistItem in gaebItemList.Item)
                        {
                            yield return ReadPosition(itemlistItem);
                        }
                    }
                    break;
            }
        }

        Dravitia.AVA.Contents.ServiceSpecificationContents.ServiceSpecificationGroup ReadGroup(tgBoQCtgyQD gaebGroup)
        {
            var group = new Dravitia.AVA.Contents.ServiceSpecificationContents.ServiceSpecificationGroup();
            // Saved so that sibling groups and positions after this group do not inherit its
            // number.
            var lastItemNumber = _lastItemNumber;
            group.GaebXmlId = gaebGroup.ID;
            if (gaebGroup.ShouldSerializeRNoPart())
            {
                var itemNumber = string.Empty;
                if (!string.IsNullOrWhiteSpace(_lastItemNumber))
                {
                    // TrimEnd prevents a doubled dot. For example, prefix "01." or "01" with
                    // RNoPart "02" both give "01.02".
                    itemNumber = _lastItemNumber.TrimEnd('.') + ".";
                }
                // A group without RNoPart gets no ItemNumber and leaves the prefix untouched, so
                // its children are numbered as if they sat directly in the parent.
                itemNumber += gaebGroup.RNoPart;
                _lastItemNumber = itemNumber;

                group.ItemNumber = new ItemNumber(itemNumber);
            }

            if (gaebGroup.ShouldSerializeCtlgAssign())
            {
                foreach (var gaebCatalogue in gaebGroup.CtlgAssign)
                {
                    // If no catalogue has a matching GaebXmlId, the lookup gives null and
                    // GetValueOrDefault below stores the Id type's default value.
                    var catalogue = _serviceSpecification.ProjectCatalogues
                        .FirstOrDefault(pc => pc.GaebXmlId == gaebCatalogue.CtlgID)?.Id;
                    group.CatalogueReferences.Add(new Dravitia.AVA.Contents.ServiceSpecificationContents.CatalogueReference
                    {
                        CatalogueReferenceKey = gaebCatalogue.CtlgCode,
                        CatalogueReferenceId = catalogue.GetValueOrDefault()
                    });
                }
            }

            if (gaebGroup.ShouldSerializeBoQBody() && gaebGroup.BoQBody.ShouldSerializeItems())
            {
                foreach (var currentItem in gaebGroup.BoQBody.Items)
                {
                    foreach (var element in ReadItems(currentItem))
                    {
                        group.Elements.Add(element);
                    }
                }
            }

            // Restoring happens only after all children are read, so they see the extended prefix.
            _lastItemNumber = lastItemNumber;
            return group;
        }

        Dravitia.AVA.Contents.ServiceSpecificationContents.Position ReadPosition(tgItemQD gaebItem)
        {
            var position = new Dravitia.AVA.Contents.ServiceSpecificationContents.Position();
            // With prefix "01.02", RNoPart "0010" and RNoIndex "a", the number becomes
            // "01.02.0010.a". Positions never change _lastItemNumber.
            string itemNumber = string.Empty;
            if (gaebItem.ShouldSerializeRNoPart())
            {
                if (!string.IsNullOrWhiteSpace(_lastItemNumber))
                {
                    itemNumber = _lastItemNumber.TrimEnd('.') + ".";
                }
                itemNumber += gaebItem.RNoPart;
            }
            if (gaebItem.ShouldSerializeRNoIndex())
            {
                // Without RNoPart the index stands alone and the group prefix is dropped.
                if (string.IsNullOrWhiteSpace(itemNumber))
                {
                    itemNumber = gaebItem.RNoIndex;
                }
                else
                {
                    itemNumber = itemNumber.TrimEnd('.') + "." + gaebItem.RNoIndex;
                }
            }
            // A position with neither RNoPart nor RNoIndex keeps no ItemNumber.
            if (!string.IsNullOrWhiteSpace(itemNumber))
            {
                position.ItemNumber = new ItemNumber(itemNumber);
            }

            position.GaebXmlId = gaebItem.ID;

            if (gaebItem.ShouldSerializeQtyDeterm())
            {
                var gaebQtyDetermination = gaebItem.QtyDeterm;
                // If there are no QDetermItem entries, the position gets no long text and no
                // quantity components, and Qty is not read here.
                if (gaebQtyDetermination.ShouldSerializeQDetermItem() && gaebQtyDetermination.QDetermItem.Any())
                {
                    var gaebRows = gaebQtyDetermination.QDetermItem;
                    var rows = new List<QuantityTakeoffRowBase>();
                    foreach (var gaebRow in gaebRows)
                    {
                        // Entries without a takeoff row string are skipped.
                        if (gaebRow.ShouldSerializeQTakeoff() && gaebRow.QTakeoff.ShouldSerializeRow())
                        {
                            var rowString = gaebRow.QTakeoff.Row;
                            // Overwrites the first two characters with "11" before deserializing;
                            // a row shorter than two characters makes Substring throw.
                            rowString = "11" + rowString.Substring(2);
                            var row = REBRowDeserializer.ReadSingleRow(rowString);
                            // The explanation is kept only for QuantityTakeoffRow results, and
                            // other row types lose it.
                            if (row is QuantityTakeoffRow qtoRow && gaebRow.ShouldSerializeBvbsExplanation())
                            {
                                qtoRow.BvbsExplanation = gaebRow.BvbsExplanation;
                            }

                            rows.Add(row);
                        }
                    }

                    // All rows of the position go to one converter together. Only its LongText and
                    // QuantityComponents are copied onto the position.
                    var rebReader = new REBRowsToPositionConverter(rows, _serviceSpecification.ProjectItemNumberSchema, _calculationsToExcludeFromTotal, _afterCalculationCreationCallback);
                    var readPosition = rebReader.ConvertRowsToPosition();
                    position.LongText = readPosition.LongText;
                    foreach (var calculation in readPosition.QuantityComponents)
                    {
                        position.QuantityComponents.Add(calculation);
                    }
                }
            }

            return position;
        }
    }
}
