/*
 * Maps AwardType to AwardTypeDto and back through the shared AvaIoMapperFactory mapper, so both
 * results depend only on the maps that profile configures.
 */
using Dravitia.AVA.Contents;

namespace Dravitia.AVA.IO.Dto.v1.Contents
{
    public static class AwardTypeDtoExtensions
    {
        public static AwardTypeDto ConvertToDto(this AwardType source)
        {
            return AvaIoMapperFactory.Mapper.Map<AwardTypeDto>(source);
        }

        public static AwardType ConvertFromDto(this AwardTypeDto source)
        {
            return AvaIoMapperFactory.Mapper.Map<AwardType>(source);
        }
    }
}
