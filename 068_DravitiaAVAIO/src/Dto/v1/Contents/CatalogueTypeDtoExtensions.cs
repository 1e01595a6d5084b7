/*
 * Converts CatalogueType values to CatalogueTypeDto and back by passing each direction to one Map
 * call on the shared mapper.
 */
using Dravitia.AVA.Contents;

namespace Dravitia.AVA.IO.Dto.v1.Contents
{
    public static class CatalogueTypeDtoExtensions
    {
        public static CatalogueTypeDto ConvertToDto(this CatalogueType source)
        {
            return AvaIoMapperFactory.Mapper.Map<CatalogueTypeDto>(source);
        }

        public static CatalogueType ConvertFromDto(this CatalogueTypeDto source)
        {
            return AvaIoMapperFactory.Mapper.Map<CatalogueType>(source);
        }
    }
}
