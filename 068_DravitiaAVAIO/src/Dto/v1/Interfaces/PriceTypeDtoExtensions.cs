/*
 * Maps PriceType to PriceTypeDto and back with the shared mapper, so the value pairs follow the
 * profile's configured maps.
 */
using Dravitia.AVA.Interfaces;

namespace Dravitia.AVA.IO.Dto.v1.Interfaces
{
    public static class PriceTypeDtoExtensions
    {
        public static PriceTypeDto ConvertToDto(this PriceType source)
        {
            return AvaIoMapperFactory.Mapper.Map<PriceTypeDto>(source);
        }

        public static PriceType ConvertFromDto(this PriceTypeDto source)
        {
            return AvaIoMapperFactory.Mapper.Map<PriceType>(source);
        }
    }
}
