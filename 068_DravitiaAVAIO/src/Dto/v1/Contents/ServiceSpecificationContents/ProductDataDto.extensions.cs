/*
 * Converts ProductData to ProductDataDto and back through the shared AvaIoMapperFactory.Mapper;
 * the vendor and the article list are nested types, so their conversion follows the mapper's maps
 * for those types.
 */
using AutoMapper;
using Newtonsoft.Json;

namespace Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents
{
    public static class ProductDataDtoExtensions
    {
        public static ProductDataDto ConvertToDto(this Dravitia.AVA.Contents.ServiceSpecificationContents.ProductData source)
        {
            return AvaIoMapperFactory.Mapper.Map<ProductDataDto>(source);
        }

        public static Dravitia.AVA.Contents.ServiceSpecificationContents.ProductData ConvertFromDto(this ProductDataDto source)
        {
            return AvaIoMapperFactory.Mapper.Map<Dravitia.AVA.Contents.ServiceSpecificationContents.ProductData>(source);
        }
    }
}
