/*
 * Converts a DurationUnit to its v1 DTO and back, and both directions are one Map call on the
 * shared mapper built from DravitiaAvaIoProfile.
 */
using Dravitia.AVA.Contents;
using Dravitia.AVA.Interfaces;

namespace Dravitia.AVA.IO.Dto.v1.Contents
{
    public static class DurationUnitDtoExtensions
    {
        public static DurationUnitDto ConvertToDto(this DurationUnit source)
        {
            return AvaIoMapperFactory.Mapper.Map<DurationUnitDto>(source);
        }

        public static DurationUnit ConvertFromDto(this DurationUnitDto source)
        {
            return AvaIoMapperFactory.Mapper.Map<DurationUnit>(source);
        }
    }
}
