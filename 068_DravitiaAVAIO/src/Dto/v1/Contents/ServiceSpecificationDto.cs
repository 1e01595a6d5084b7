/*
 * The root transfer object of a service specification: project-wide settings, the element tree,
 * totals and deductions, parties and project information, dates, and contract and warranty
 * details. Many totals and flags carry ReadOnly(true), which is component-model metadata only.
 * Their setters stay public, so they hold whatever the mapper or a caller writes.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents;
using Dravitia.AVA.IO.Dto.v1.Interfaces;

namespace Dravitia.AVA.IO.Dto.v1.Contents
{
    public class ServiceSpecificationDto
    {
        public Guid Id { get; set; }

        [ReadOnly(true)]
        public decimal ProjectHourlyWage { get; set; }

        public decimal ProjectTaxRate { get; set; }

        public List<string> ProjectPriceComponents { get; set; }

        public ItemNumberSchemaDto ProjectItemNumberSchema { get; set; }

        /// <summary>
        /// Typed by the IElementDto base, so the list can mix element kinds such as NoteTextDto and
        /// ExecutionDescriptionDto, each reporting its kind through ElementType. RecursiveElements
        /// walks this list.
        /// </summary>
        public List<IElementDto> Elements { get; set; }

        [ReadOnly(true)]
        public string ProjectLabourTimeLabel { get; set; }

        /// <summary>
        /// This flag and ContainsDuplicateElementIds are marked read-only, while the matching
        /// Ignore flags below are plain settable bools that default to false.
        /// </summary>
        [ReadOnly(true)]
        public bool ContainsDuplicateItemNumbers { get; set; }

        [ReadOnly(true)]
        public bool ContainsDuplicateElementIds { get; set; }

        public bool IgnoreDuplicateItemNumbers { get; set; }

        public bool IgnoreDuplicateElementIds { get; set; }

        public List<GrossPriceComponentDto> TotalPriceGrossByTaxRate { get; set; }

        public bool IgnoreChildPriceUpdates { get; set; }

        [ReadOnly(true)]
        public decimal DeductedPrice { get; set; }

        public decimal DeductionFactor { get; set; }

        /// <summary>
        /// Nullable, so null (no absolute deduction) is kept distinct from a deduction of 0.
        /// </summary>
        public decimal? AbsoluteDeduction { get; set; }

        [ReadOnly(true)]
        public decimal TotalPrice { get; set; }

        [ReadOnly(true)]
        public decimal TotalPriceGross { get; set; }

        [ReadOnly(true)]
        public decimal TotalPriceGrossDeducted { get; set; }

        public PriceTypeDto PriceType { get; set; }

        public PartyInformationDto Bidder { get; set; }

        public string BidderDiscriminator { get; set; }

        public string GaebXmlId { get; set; }

        [ReadOnly(true)]
        public ProjectInformationDto ProjectInformation { get; set; }

        public ExchangePhaseDto ExchangePhase { get; set; }

        public OriginDto Origin { get; set; }

        public string OriginDetail { get; set; }

        /// <summary>
        /// A non-nullable DateTime, so an unset date is DateTime.MinValue rather than null. The
        /// same holds for every date property below.
        /// </summary>
        public DateTime CreationDate { get; set; }

        public DateTime OfferByDate { get; set; }

        public DateTime DecisionDate { get; set; }

        public string SubmissionLocation { get; set; }

        public string Description { get; set; }

        public string Name { get; set; }

        public PriceInformationDto PriceInformation { get; set; }

        public List<CatalogueDto> ProjectCatalogues { get; set; }

        public List<CatalogueReferenceDto> CatalogueReferences { get; set; }

        public DateTime PlannedExecutionStart { get; set; }

        public DateTime PlannedExecutionEnd { get; set; }

        public DateTime ContractDate { get; set; }

        public string ContractIdentifier { get; set; }

        public WarrantyDurationDto WarrantyDuration { get; set; }

        public DateTime WarrantyEnd { get; set; }

        public DateTime ApprovalDate { get; set; }

        public string TypeOfApproval { get; set; }

        public string AddendumNumber { get; set; }

        /// <summary>
        /// A nullable enum, so null means no status, while the other enum properties here default
        /// to their zero value.
        /// </summary>
        public AddendumStatusDto? AddendumStatus { get; set; }

        /// <summary>
        /// Internal, so callers outside this assembly cannot see or set it.
        /// </summary>
        internal global::Dravitia.AVA.IO.Dto.Internal.ItemNumberSchemaMappingOperation ItemNumberSchemaMappingOperation { get; set; }
    }
}
