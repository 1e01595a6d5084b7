/*
 * Converts project information between domain and DTO through the shared mapper from
 * AvaIoMapperFactory. Nested parties and the item number schema are mapped there, so these methods
 * stay single calls.
 */
using AutoMapper;
using Dravitia.AVA.IO.Dto.v1.Contents;

namespace Dravitia.AVA.IO.Dto.v1.Contents
{
    public static class ProjectInformationDtoExtensions
    {
        public static global::Dravitia.AVA.IO.Dto.v1.Contents.ProjectInformationDto ConvertToDto(this global::Dravitia.AVA.Contents.ProjectInformation source)
        {
            return AvaIoMapperFactory.Mapper.Map<ProjectInformationDto>(source);
        }

        public static global::Dravitia.AVA.Contents.ProjectInformation ConvertFromDto(this global::Dravitia.AVA.IO.Dto.v1.Contents.ProjectInformationDto source)
        {
            return AvaIoMapperFactory.Mapper.Map<global::Dravitia.AVA.Contents.ProjectInformation>(source);
        }

    }
}
