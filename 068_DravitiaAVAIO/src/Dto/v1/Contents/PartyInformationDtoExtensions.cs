/*
 * Converts party information between domain and DTO form through the mapper from
 * AvaIoMapperFactory. Nested data such as the banking entries is handled there as well, not in
 * these two methods.
 */
using AutoMapper;
using Dravitia.AVA.IO.Dto.v1.Contents;

namespace Dravitia.AVA.IO.Dto.v1.Contents
{
    public static class PartyInformationDtoExtensions
    {
        public static global::Dravitia.AVA.IO.Dto.v1.Contents.PartyInformationDto ConvertToDto(this global::Dravitia.AVA.Contents.PartyInformation source)
        {
            return AvaIoMapperFactory.Mapper.Map<PartyInformationDto>(source);
        }

        public static global::Dravitia.AVA.Contents.PartyInformation ConvertFromDto(this global::Dravitia.AVA.IO.Dto.v1.Contents.PartyInformationDto source)
        {
            return AvaIoMapperFactory.Mapper.Map<global::Dravitia.AVA.Contents.PartyInformation>(source);
        }

    }
}
