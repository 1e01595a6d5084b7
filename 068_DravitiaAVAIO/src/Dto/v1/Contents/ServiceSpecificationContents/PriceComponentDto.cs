/*
 * Carries one labelled price component: its Price, marked read-only, a list of CalculationDto
 * values, and project catalogues.
 */
using AutoMapper;
using System.Collections.Generic;
using Newtonsoft.Json;
using System.ComponentModel;

namespace Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents
{
    public class PriceComponentDto
    {
        [ReadOnlyAttribute(true)]
        public decimal Price { get; set; }

        public string Label { get; set; }

        public List<CalculationDto> Values { get; set; }

        public List<CatalogueDto> ProjectCatalogues { get; set; }
    }
}
