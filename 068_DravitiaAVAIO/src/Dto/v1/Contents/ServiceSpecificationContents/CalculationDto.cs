/*
 * A calculation: description and formula text, with result, validity and error position marked
 * read-only, plus catalogue lists.
 */
using System.Collections.Generic;
using System.ComponentModel;

namespace Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents
{
    public class CalculationDto
    {
        public string Description { get; set; }

        public string Formula { get; set; }

        /// <summary>
        /// A double, unlike the decimal prices in LabourPriceComponentDto, so it carries binary
        /// rounding.
        /// </summary>
        [ReadOnly(true)]
        public double Result { get; set; }

        [ReadOnly(true)]
        public bool Valid { get; set; }

        [ReadOnly(true)]
        public int ErrorPositionInLine { get; set; }

        public List<CatalogueDto> ProjectCatalogues { get; set; }

        public List<CatalogueReferenceDto> CatalogueReferences { get; set; }
    }
}
