/*
 * Pairs a quantity with the optional id of the complementing position. Null means no position is
 * given.
 */
using System;

namespace Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents
{
    public class ComplementedByQuantityDto
    {
        public decimal Quantity { get; set; }

        public Guid? ComplementingPositionId { get; set; }
    }
}
