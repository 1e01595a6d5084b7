/*
 * Converts PriceRoundingMode to PriceRoundingModeDto and back through the shared mapper.
 * ProjectDto uses the forward direction for its default rounding mode.
 */
using Dravitia.AVA.Interfaces;

namespace Dravitia.AVA.IO.Dto.v1
{
    public static class PriceRoundingModeDtoExtensions
    {
        public static PriceRoundingModeDto ConvertToDto(this PriceRoundingMode source)
        {
            return AvaIoMapperFactory.Mapper.Map<PriceRoundingModeDto>(source);
        }

        public static PriceRoundingMode ConvertFromDto(this PriceRoundingModeDto source)
        {
            return AvaIoMapperFactory.Mapper.Map<PriceRoundingMode>(source);
        }
    }
}
