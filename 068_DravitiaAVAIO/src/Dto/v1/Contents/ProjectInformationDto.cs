/*
 * Collects project-level data: the buyer and site parties, names and descriptions, the item number
 * schema, currency and labour labels, price components and award settings.
 */
using System.Collections.Generic;
using System.ComponentModel;
using Newtonsoft.Json;

namespace Dravitia.AVA.IO.Dto.v1.Contents
{
    /// <summary>
    /// Newtonsoft uses EmptyArrayDictionaryConverter for every read and write of this type, in
    /// place of its default property-by-property handling.
    /// </summary>
    [JsonConverter(typeof(EmptyArrayDictionaryConverter))]
    public class ProjectInformationDto
    {
        public PartyInformationDto Buyer { get; set; }

        public string Description { get; set; }

        public string DescriptionShort { get; set; }

        public string Name { get; set; }

        public PartyInformationDto Site { get; set; }

        public ItemNumberSchemaDto ItemNumberSchema { get; set; }

        public string CurrencyShort { get; set; }

        public string CurrencyLong { get; set; }

        public string LabourTimeLabel { get; set; }

        /// <summary>
        /// A plain list of strings. PriceComponentTypes below is a separate string-keyed dictionary
        /// marked read-only.
        /// </summary>
        public List<string> PriceComponents { get; set; }

        [ReadOnly(true)]
        public Dictionary<string, PriceComponentTypeDto> PriceComponentTypes { get; set; }

        public bool BidderCommentAllowed { get; set; }

        public bool SideOffersAllowed { get; set; }

        public AwardTypeDto AwardType { get; set; }

        public SpecialAwardKindDto SpecialAwardKind { get; set; }
    }
}
