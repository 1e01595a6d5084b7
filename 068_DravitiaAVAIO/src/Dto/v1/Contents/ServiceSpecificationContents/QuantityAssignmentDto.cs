/*
 * Assigns a quantity under a Guid, together with project catalogues and catalogue references;
 * PositionDto keeps a list of these in QuantityAssignments.
 */
using AutoMapper;
using System.Collections.Generic;
using System;
using Newtonsoft.Json;

namespace Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents
{
    public class QuantityAssignmentDto
    {
        public Guid Id { get; set; }

        public decimal Quantity { get; set; }

        public List<CatalogueDto> ProjectCatalogues { get; set; }

        public List<CatalogueReferenceDto> CatalogueReferences { get; set; }
    }
}
