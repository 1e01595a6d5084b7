/*
 * Converts SubDescription to SubDescriptionDto and back through the shared
 * AvaIoMapperFactory.Mapper. The DTO's ElementType and ElementTypeDiscriminator have no setters,
 * so ConvertToDto cannot set them and they always read "SubDescriptionDto".
 */
using Dravitia.AVA.Contents.ServiceSpecificationContents;
using AutoMapper;
using Newtonsoft.Json;

namespace Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents
{
    public static class SubDescriptionDtoExtensions
    {
        public static SubDescriptionDto ConvertToDto(this Dravitia.AVA.Contents.ServiceSpecificationContents.SubDescription source)
        {
            return AvaIoMapperFactory.Mapper.Map<SubDescriptionDto>(source);
        }

        public static Dravitia.AVA.Contents.ServiceSpecificationContents.SubDescription ConvertFromDto(this SubDescriptionDto source)
        {
            return AvaIoMapperFactory.Mapper.Map<Dravitia.AVA.Contents.ServiceSpecificationContents.SubDescription>(source);
        }
    }
}
