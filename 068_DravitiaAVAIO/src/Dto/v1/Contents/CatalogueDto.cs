using Dravitia.AVA.Contents;
using System;

namespace Dravitia.AVA.IO.Dto.v1.Contents
{
    /// <summary>
    /// Defines a catalogue of service specification types that are available
    /// in a specific project. Used for the reference to the catalogue
    /// </summary>
    public class CatalogueDto
    {
        public Guid Id { get; set; }
        public string GaebXmlId { get; set; }
        public string Name { get; set; }
        public string Description { get; set; }
        public CatalogueTypeDto CatalogueType { get; set; }
    }

    public static class CatalogueDtoExtensions
    {
        public static CatalogueDto ConvertToDto(this Catalogue source)
        {
            return AvaIoMapperFactory.Mapper.Map<CatalogueDto>(source);
        }

        public static Catalogue ConvertFromDto(this CatalogueDto source)
        {
            return AvaIoMapperFactory.Mapper.Map<Catalogue>(source);
        }
    }
}
