/*
 * Converts TradeDiscount to TradeDiscountDto and back via AvaIoMapperFactory.Mapper; on the DTO
 * side Rate is a percentage, so a Rate of 3 means a factor of 0.03.
 */
using AutoMapper;
using Newtonsoft.Json;

namespace Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents
{
    public static class TradeDiscountDtoExtensions
    {
        public static TradeDiscountDto ConvertToDto(this Dravitia.AVA.Contents.ServiceSpecificationContents.TradeDiscount source)
        {
            return AvaIoMapperFactory.Mapper.Map<TradeDiscountDto>(source);
        }

        public static Dravitia.AVA.Contents.ServiceSpecificationContents.TradeDiscount ConvertFromDto(this TradeDiscountDto source)
        {
            return AvaIoMapperFactory.Mapper.Map<Dravitia.AVA.Contents.ServiceSpecificationContents.TradeDiscount>(source);
        }
    }
}
