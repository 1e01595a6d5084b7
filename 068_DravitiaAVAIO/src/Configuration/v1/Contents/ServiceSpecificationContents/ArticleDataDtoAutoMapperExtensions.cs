using AutoMapper;
using Dravitia.AVA.Contents.ServiceSpecificationContents;
using Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents;
using Dravitia.AVA.IO.Dto.v1.Interfaces;

namespace Dravitia.AVA.IO.Configuration.v1.Contents.ServiceSpecificationContents {
    /// <summary>
    /// Registers the mappings between ArticleData and its DTO, including a fallback for long text
    /// in the older format.
    /// </summary>
    public static class ArticleDataDtoAutoMapperExtensions {
        public static void InitializeMapping(DravitiaAvaIoProfile mapperProfile) {
            mapperProfile.CreateMap<ArticleData, ArticleDataDto>()
                .PreserveReferences();

            mapperProfile.CreateMap<ArticleDataDto, ArticleData>()
                .AfterMap((dto, dest) => {
                    // Restore legacy behavior, this happens on AVA versions <= 2.16.2, where the <HtmlLongText> property
                    // of the IO DTO represented the model's <LongText> property
                    // Only run this after the whole operation is finished, otherwise this could lead to duplicate mappings
                    if (dto.LongText == null && dto.HtmlLongText != null) {
                        dest.LongText = dto.HtmlLongText;
                    }
                    else if (dto.LongText != null && dto.HtmlLongText == null) {
                        dest.LongText = dto.LongText;
                    }
                })
                .PreserveReferences();
        }
    }
}
