/*
 * Converts the model's NoteText to NoteTextDto and back by handing both directions to the shared
 * AvaIoMapperFactory.Mapper, so the field rules, and any change to them, come from that mapper's
 * configuration.
 */
using AutoMapper;
using Newtonsoft.Json;

namespace Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents
{
    public static class NoteTextDtoExtensions
    {
        public static NoteTextDto ConvertToDto(this Dravitia.AVA.Contents.ServiceSpecificationContents.NoteText source)
        {
            return AvaIoMapperFactory.Mapper.Map<NoteTextDto>(source);
        }

        public static Dravitia.AVA.Contents.ServiceSpecificationContents.NoteText ConvertFromDto(this NoteTextDto source)
        {
            return AvaIoMapperFactory.Mapper.Map<Dravitia.AVA.Contents.ServiceSpecificationContents.NoteText>(source);
        }
    }
}
