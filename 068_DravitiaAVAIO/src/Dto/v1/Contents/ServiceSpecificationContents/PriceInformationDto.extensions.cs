/*
 * Converts PriceInformation to PriceInformationDto and back through AvaIoMapperFactory.Mapper; the
 * nested TradeDiscounts list goes through that same mapper, which TradeDiscountDtoExtensions also
 * uses.
 */
using AutoMapper;
using Newtonsoft.Json;

namespace Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents
{
    public static class PriceInformationDtoExtensions
    {
        public static PriceInformationDto ConvertToDto(this Dravitia.AVA.Contents.ServiceSpecificationContents.PriceInformation source)
        {
            return AvaIoMapperFactory.Mapper.Map<PriceInformationDto>(source);
        }

        public static Dravitia.AVA.Contents.ServiceSpecificationContents.PriceInformation ConvertFromDto(this PriceInformationDto source)
        {
            return AvaIoMapperFactory.Mapper.Map<Dravitia.AVA.Contents.ServiceSpecificationContents.PriceInformation>(source);
        }
    }
}
