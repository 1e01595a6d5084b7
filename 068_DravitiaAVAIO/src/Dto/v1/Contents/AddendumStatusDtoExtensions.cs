/*
 * Converts an AddendumStatus to its v1 DTO and back, with each direction being a single Map call
 * on the shared mapper using the profile's registered maps.
 */
using Dravitia.AVA.Contents;

namespace Dravitia.AVA.IO.Dto.v1.Contents
{
    public static class AddendumStatusDtoExtensions
    {
        public static AddendumStatusDto ConvertToDto(this AddendumStatus source)
        {
            return AvaIoMapperFactory.Mapper.Map<AddendumStatusDto>(source);
        }

        public static AddendumStatus ConvertFromDto(this AddendumStatusDto source)
        {
            return AvaIoMapperFactory.Mapper.Map<AddendumStatus>(source);
        }
    }
}
