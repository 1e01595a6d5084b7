/*
 * Carries a group of a service specification: its own item number, texts, prices and deduction
 * settings, the Project-prefixed settings such as hourly wage, tax rate and item number schema,
 * and the child list Elements. Elements holds IElementDto values, including further groups, which
 * produces the nesting that RecursiveElementsExtensions walks. Conversion to and from the model's
 * ServiceSpecificationGroup goes through ServiceSpecificationGroupDtoExtensions.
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
    public class ServiceSpecificationGroupDto : Interfaces.IElementDto
    {
        /// <summary>
        /// Returns the constant "ServiceSpecificationGroupDto" from nameof; it is getter-only, so
        /// Json.NET writes it but ignores an incoming value.
        /// </summary>
        public override string ElementType { get { return nameof(ServiceSpecificationGroupDto); } }

        [ReadOnly(true)]
        public bool IsLot { get; set; }

        [ReadOnlyAttribute(true)]
        public decimal ProjectHourlyWage { get; set; }

        public decimal ProjectTaxRate { get; set; }

        public List<string> ProjectPriceComponents { get; set; }

        public ItemNumberSchemaDto ProjectItemNumberSchema { get; set; }

        /// <summary>
        /// In the recursive walk, null entries are skipped and a null list yields nothing; a group
        /// placed here is descended into, while other element types are not.
        /// </summary>
        public List<Interfaces.IElementDto> Elements { get; set; }

        [ReadOnly(true)]
        public string ProjectLabourTimeLabel { get; set; }

        [ReadOnlyAttribute(true)]
        public bool ContainsDuplicateItemNumbers { get; set; }

        [ReadOnlyAttribute(true)]
        public bool ContainsDuplicateElementIds { get; set; }

        public bool IgnoreDuplicateItemNumbers { get; set; }

        public bool IgnoreDuplicateElementIds { get; set; }

        public List<GrossPriceComponentDto> TotalPriceGrossByTaxRate { get; set; }

        public bool IgnoreChildPriceUpdates { get; set; }

        public Nullable<Guid> AlternativeTo { get; set; }

        /// <summary>
        /// DeductionFactor, below, is a percentage: 10 gives 10 / 100 = 0.10.
        /// </summary>
        [ReadOnlyAttribute(true)]
        public decimal DeductedPrice { get; set; }

        /// <summary>
        /// Ranges from 0 to 100, the actual deductionFactor factor would hence be obtained in the
        /// .NET world via `decimal deductionFactor = DeductionFactor / 100`
        /// </summary>
        public decimal DeductionFactor { get; set; }

        /// <summary>
        /// If this is set to null, that means that there's no absolute deduction but
        /// a relative deduction. Absolute value overrides relative deduction.
        /// </summary>
        public Nullable<decimal> AbsoluteDeduction { get; set; }

        [ReadOnlyAttribute(true)]
        public decimal TotalPrice { get; set; }

        [ReadOnlyAttribute(true)]
        public decimal TotalPriceGross { get; set; }

        [ReadOnlyAttribute(true)]
        public decimal TotalPriceGrossDeducted { get; set; }

        public Interfaces.PriceTypeDto PriceType { get; set; }

        public string ShortText { get; set; }

        public ComissionStatusDto ComissionStatus { get; set; }

        public ItemNumberDto ItemNumber { get; set; }

        /// <summary>
        /// Contains the V1 API position type for legacy json support
        /// </summary>
        [JsonProperty("Type")]
        internal string V1CompatibilityPriceType { get; set; }

        /// <summary>
        /// Returns false, so Json.NET reads the "Type" property into V1CompatibilityPriceType on
        /// input but leaves it out on output.
        /// </summary>
        public bool ShouldSerializeV1CompatibilityPriceType()
        {
            return false;
        }

        public OenormPropertiesDto OenormProperties { get; set; }

        public int HierarchyLevel { get; set; }

        public Nullable<AddendumStatusDto> AddendumStatus { get; set; }

        /// <summary>
        /// Internal and without JsonProperty, so Json.NET neither writes nor reads it; it holds an
        /// operation such as ItemNumberSchemaRemovedOperation or SkippedItemNumberSchemaRemoval.
        /// </summary>
        internal ItemNumberSchemaMappingOperation ItemNumberSchemaMappingOperation { get; set; }
    }
}
