/*
 * Maps NoteText to its DTO by convention and back with PreserveReferences in both directions. On
 * the way back, LongText is excluded from convention mapping and assigned in AfterMap only when it
 * is the sole text present.
 */
using AutoMapper;
using Dravitia.AVA.Contents.ServiceSpecificationContents;
using Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents;

namespace Dravitia.AVA.IO.Configuration.v1.Contents.ServiceSpecificationContents
{
    public static class NoteTextDtoAutoMapperExtensions
    {
        public static void InitializeMapping(DravitiaAvaIoProfile mapperProfile)
        {
            mapperProfile.CreateMap<NoteText, NoteTextDto>()
                .PreserveReferences();

            mapperProfile.CreateMap<NoteTextDto, NoteText>()
                .PreserveReferences()
                .ForMember(n => n.LongText, options => options.Ignore())
                // In some cases, the HtmlLongText in particular doesn't get mapped
                .AfterMap((dto, dest) =>
                {
                    // Only HtmlLongText set copies it again; only LongText set copies LongText. If
                    // both are set, LongText stays unmapped; if neither, nothing changes.
                    if (dto.LongText == null && dto.HtmlLongText != null)
                    {
                        dest.HtmlLongText = dto.HtmlLongText;
                    }
                    else if (dto.LongText != null && dto.HtmlLongText == null)
                    {
                        dest.LongText = dto.LongText;
                    }
                });
        }
    }
}
