/*
 * Points at a catalogue by key and by id, and carries the project catalogues plus a Catalogue
 * marked read-only.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;

namespace Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents
{
    public class CatalogueReferenceDto
    {
        public Guid Id { get; set; }

        public string CatalogueReferenceKey { get; set; }

        /// <summary>
        /// A Guid struct, so when unset it holds Guid.Empty, not null.
        /// </summary>
        public Guid CatalogueReferenceId { get; set; }

        public List<CatalogueDto> ProjectCatalogues { get; set; }

        [ReadOnly(true)]
        public CatalogueDto Catalogue { get; set; }
    }
}
