/*
 * Carries one position of a service specification for JSON and mapper conversion: prices and
 * quantities with their components, texts, tax and deduction settings, several Guid and nullable
 * link fields, and OENORM extras. As an IElementDto it can sit in a ServiceSpecificationGroupDto's
 * Elements, where the recursive walk yields it but never descends into it. PositionDtoExtensions
 * turns it to and from the model's Position.
 */
using AutoMapper;
using System.Collections.Generic;
using System.Linq;
using System;
using Newtonsoft.Json;
using Dravitia.AVA.IO.Dto.Internal;
using System.ComponentModel;

namespace Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents
{
    public class PositionDto : Interfaces.IElementDto
    {
        /// <summary>
        /// ReadOnlyAttribute, here and on the other price fields that carry it, is component-model
        /// metadata only; it does not block the setter, so code or a deserializer can still assign
        /// these values.
        /// </summary>
        [ReadOnlyAttribute(true)]
        public decimal UnitPrice { get; set; }

        /// <summary>
        /// Nullable, so an unset override can be told apart from an override of 0; the same holds
        /// for QuantityOverride next to Quantity.
        /// </summary>
        public Nullable<decimal> UnitPriceOverride { get; set; }

        [ReadOnlyAttribute(true)]
        public decimal Quantity { get; set; }

        public Nullable<decimal> QuantityOverride { get; set; }

        public string UnitTag { get; set; }

        public LabourPriceComponentDto LabourComponents { get; set; }

        public List<PriceComponentDto> PriceComponents { get; set; }

        public List<CalculationDto> QuantityComponents { get; set; }

        public List<SubDescriptionDto> SubDescriptions { get; set; }

        public ComissionStatusDto ComissionStatus { get; set; }

        public List<Guid> ComplementedBy { get; set; }

        public bool Complemented { get; set; }

        public bool AmountToBeEnteredByBidder { get; set; }

        public bool PriceCompositionRequired { get; set; }

        /// <summary>
        /// TaxRate, declared next, is a percentage: 19 gives 19 / 100 = 0.19 as factor;
        /// DeductionFactor further down is read the same way.
        /// </summary>
        public bool UseDifferentTaxRate { get; set; }

        /// <summary>
        /// Ranges from 0 to 100, the actual tax factor would hence be obtained in the
        /// .NET world via `decimal taxFactor = TaxRate / 100`
        /// </summary>
        public decimal TaxRate { get; set; }

        public ItemNumberDto ItemNumber { get; set; }

        [ReadOnlyAttribute(true)]
        public decimal TotalPrice { get; set; }

        [ReadOnlyAttribute(true)]
        public decimal TotalPriceGross { get; set; }

        [ReadOnlyAttribute(true)]
        public decimal TotalPriceGrossDeducted { get; set; }

        [ReadOnlyAttribute(true)]
        public decimal DeductedPrice { get; set; }

        public Interfaces.PositionTypeDto PositionType { get; set; }

        public Interfaces.PriceTypeDto PriceType { get; set; }

        public ServiceTypeDto ServiceType { get; set; }

        public ProductDataDto ProductData { get; set; }

        public string ShortText { get; set; }

        public string LongText { get; set; }

        public string HtmlLongText { get; set; }

        public AdditionTypeDto AdditionType { get; set; }

        /// <summary>
        /// Ranges from 0 to 100, the actual deductionFactor factor would hence be obtained in the
        /// .NET world via `decimal deductionFactor = DeductionFactor / 100`
        /// </summary>
        public decimal DeductionFactor { get; set; }

        /// <summary>
        /// Always "PositionDto", taken from the class name via nameof, so renaming the class
        /// changes it; it has no setter, so Json.NET writes it but does not store an incoming
        /// value.
        /// </summary>
        public override string ElementType { get { return nameof(PositionDto); } }

        public List<QuantityAssignmentDto> QuantityAssignments { get; set; }

        public CommercePropertiesDto CommerceProperties { get; set; }

        public Nullable<Guid> AlternativeTo { get; set; }

        public Nullable<int> AlternativeIdentifier { get; set; }

        public Nullable<int> AlternativeGroupIdentifier { get; set; }

        public bool IsLumpSum { get; set; }

        public Nullable<Guid> RepetitionTo { get; set; }

        /// <summary>
        /// Contains the V1 API position type for legacy json support
        /// </summary>
        [JsonProperty("Type")]
        internal string V1CompatibilityPriceType { get; set; }

        /// <summary>
        /// Json.NET calls this by naming convention before writing V1CompatibilityPriceType;
        /// JsonProperty opts the internal property in for reading "Type" from JSON, and returning
        /// false keeps it from ever being written out.
        /// </summary>
        public bool ShouldSerializeV1CompatibilityPriceType()
        {
            return false;
        }

        public StandardizedDescriptionDto StandardizedDescription { get; set; }

        public List<ComplementedByQuantityDto> ComplementedByQuantities { get; set; }

        public Nullable<Guid> ExecutionDescriptionReference { get; set; }

        public bool NotOffered { get; set; }

        public OenormPositionPropertiesDto OenormPositionProperties { get; set; }

        public string DescriptionId { get; set; }

        public int HierarchyLevel { get; set; }

        public Nullable<AddendumStatusDto> AddendumStatus { get; set; }

        [ReadOnly(true)]
        public bool HasBidderCommentInHtmlLongText { get; set; }
    }
}
