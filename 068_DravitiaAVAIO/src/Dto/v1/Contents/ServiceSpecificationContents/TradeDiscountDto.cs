using AutoMapper;
using System.Linq;
using System;
using Newtonsoft.Json;

namespace Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents
{
    /// <summary>
    /// An early-payment discount valid for Deadline days.
    /// </summary>
    public class TradeDiscountDto
    {
        public Guid Id { get; set; }

        /// <summary>
        /// Deadline within the Trade Discount will be valid, in days
        /// </summary>
        public int Deadline { get; set; }

        /// <summary>
        /// Ranges from 0 to 100, the actual tax factor would hence be obtained in the
        /// .NET world via `decimal taxFactor = Rate / 100`
        /// </summary>
        public decimal Rate { get; set; }
    }
}
