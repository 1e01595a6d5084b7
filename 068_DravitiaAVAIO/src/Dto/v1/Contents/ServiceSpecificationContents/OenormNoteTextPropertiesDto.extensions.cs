/*
 * Pairs ConvertToDto and ConvertFromDto for OenormNoteTextProperties; both delegate to
 * AvaIoMapperFactory.Mapper, so a round trip keeps only the members that this mapper's
 * configuration maps for this pair.
 */
using AutoMapper;
using Newtonsoft.Json;

namespace Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents
{
    public static class OenormNoteTextPropertiesDtoExtensions
    {
        public static OenormNoteTextPropertiesDto ConvertToDto(this Dravitia.AVA.Contents.ServiceSpecificationContents.OenormNoteTextProperties source)
        {
            return AvaIoMapperFactory.Mapper.Map<OenormNoteTextPropertiesDto>(source);
        }

        public static Dravitia.AVA.Contents.ServiceSpecificationContents.OenormNoteTextProperties ConvertFromDto(this OenormNoteTextPropertiesDto source)
        {
            return AvaIoMapperFactory.Mapper.Map<Dravitia.AVA.Contents.ServiceSpecificationContents.OenormNoteTextProperties>(source);
        }
    }
}
