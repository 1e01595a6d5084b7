/*
 * Maps OenormNoteTextProperties to its DTO and back by convention; the chained PreserveReferences
 * acts on the reverse, DTO-to-domain map returned by ReverseMap.
 */
using Dravitia.AVA.Contents.ServiceSpecificationContents;
using Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents;

namespace Dravitia.AVA.IO.Configuration.v1.Contents.ServiceSpecificationContents
{
    public static class OenormNoteTextPropertiesDtoAutoMapperExtensions
    {
        public static void InitializeMapping(DravitiaAvaIoProfile mapperProfile)
        {
            mapperProfile.CreateMap<OenormNoteTextProperties, OenormNoteTextPropertiesDto>()
                .ReverseMap()
                .PreserveReferences();
        }
    }
}
