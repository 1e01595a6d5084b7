/*
 * Holds price settings under a Guid: hourly wage, deduction factor, flat sum, tax rate, and a list
 * of TradeDiscountDto entries, each with its own deadline and rate.
 */
using AutoMapper;
using System.Collections.Generic;
using System;
using Newtonsoft.Json;

namespace Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents
{
    public class PriceInformationDto
    {
        public Guid Id { get; set; }

        public decimal HourlyWage { get; set; }

        public decimal DeductionFactor { get; set; }

        public decimal FlatSum { get; set; }

        public decimal TaxRate { get; set; }

        public List<TradeDiscountDto> TradeDiscounts { get; set; }
    }
}
