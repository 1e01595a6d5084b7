/*
 * Converts PositionType to PositionTypeDto and back, and each method is a single Map call on the
 * shared AvaIoMapperFactory mapper.
 */
using Dravitia.AVA.Interfaces;

namespace Dravitia.AVA.IO.Dto.v1.Interfaces
{
    public static class PositionTypeDtoExtensions
    {
        public static PositionTypeDto ConvertToDto(this PositionType source)
        {
            return AvaIoMapperFactory.Mapper.Map<PositionTypeDto>(source);
        }

        public static PositionType ConvertFromDto(this PositionTypeDto source)
        {
            return AvaIoMapperFactory.Mapper.Map<PositionType>(source);
        }
    }
}
