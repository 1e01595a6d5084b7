/*
 * Carries one sub-description with its own quantity and optional override, quantity components,
 * identifier, texts and catalogues. It does not derive from IElementDto and is reached through
 * PositionDto.SubDescriptions, so the recursive element walk never yields it.
 */
using AutoMapper;
using System.Collections.Generic;
using System;
using Newtonsoft.Json;
using System.ComponentModel;

namespace Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents
{
    public class SubDescriptionDto
    {
        public Guid Id { get; set; }

        [ReadOnlyAttribute(true)]
        public decimal Quantity { get; set; }

        /// <summary>
        /// Nullable, so an unset override differs from an override of 0.
        /// </summary>
        public Nullable<decimal> QuantityOverride { get; set; }

        public List<CalculationDto> QuantityComponents { get; set; }

        public bool AmountToBeEnteredByBidder { get; set; }

        /// <summary>
        /// Identifier is analogue to Position.ItemNumber, but also to a <see cref="ServiceSpecificationGroupDto"/> element.
        /// </summary>
        public string Identifier { get; set; }

        public string ShortText { get; set; }

        public string LongText { get; set; }

        public string UnitTag { get; set; }

        public string HtmlLongText { get; set; }

        public AdditionTypeDto AdditionType { get; set; }

        public StandardizedDescriptionDto StandardizedDescription { get; set; }

        public Nullable<Guid> ExecutionDescriptionReference { get; set; }

        public List<CatalogueDto> ProjectCatalogues { get; set; }

        public string DescriptionId { get; set; }

        [ReadOnly(true)]
        public bool HasBidderCommentInHtmlLongText { get; set; }

        /// <summary>
        /// These are plain getter-only properties, not overrides, and both give
        /// "SubDescriptionDto"; Json.NET writes them and ignores incoming values.
        /// </summary>
        public string ElementType => nameof(SubDescriptionDto);

        public string ElementTypeDiscriminator => nameof(SubDescriptionDto);
    }
}
