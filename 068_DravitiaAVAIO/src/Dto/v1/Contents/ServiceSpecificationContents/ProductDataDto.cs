/*
 * Describes product data under a Guid: a vendor as PartyInformationDto, a list of ArticleDataDto
 * entries, and short, long and HTML long texts; PositionDto holds one in ProductData.
 */
using AutoMapper;
using System.Collections.Generic;
using System;
using Newtonsoft.Json;

namespace Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents
{
    public class ProductDataDto
    {
        public Guid Id { get; set; }

        public PartyInformationDto Vendor { get; set; }

        public List<ArticleDataDto> Articles { get; set; }

        public string ShortText { get; set; }

        public string LongText { get; set; }

        public string HtmlLongText { get; set; }
    }
}
