using System;

namespace Dravitia.AVA.Contents
{
    /// <summary>
    /// A catalogue (project data bank, supplier catalogue, ...) that elements refer to.
    /// </summary>
    public class Catalogue
    {
        public Guid Id { get; set; } = Guid.NewGuid();

        public string GaebXmlId { get; set; }

        public string Name { get; set; }

        public string Description { get; set; }

        public CatalogueType CatalogueType { get; set; }
    }
}
