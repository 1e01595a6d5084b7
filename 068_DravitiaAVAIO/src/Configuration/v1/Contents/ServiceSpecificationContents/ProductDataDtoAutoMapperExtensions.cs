using System.Linq;
using Dravitia.AVA.Contents.ServiceSpecificationContents;
using Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents;

namespace Dravitia.AVA.IO.Configuration.v1.Contents.ServiceSpecificationContents
{
    public static class ProductDataDtoAutoMapperExtensions
    {
        public static void InitializeMapping(DravitiaAvaIoProfile mapperProfile)
        {
            mapperProfile.CreateMap<ProductData, ProductDataDto>()
                .PreserveReferences();

            // Articles cannot be assigned directly, so they are added one by one after the object
            // is built.
            mapperProfile.CreateMap<ProductDataDto, ProductData>()
                .IgnoreAllPropertiesWithAnInaccessibleSetter()
                .AfterMap((dto, dest, resolutionContext) =>
                {
                    if (dto.Articles?.Any() == true)
                    {
                        foreach (var articleDto in dto.Articles)
                        {
                            dest.Articles.Add(resolutionContext.Mapper.Map<ArticleData>(articleDto));
                        }
                    }

                    // LongText and HtmlLongText there are special fields that have an auto sync - a custom logic can lead
                    // to undesirable results if they're not mapped right. We thus prefer the non-Html variant
                    if (dto.LongText is null && dto.HtmlLongText is not null)
                    {
                        dest.HtmlLongText = dto.HtmlLongText;
                    }
                    else if (dto.LongText is not null && dto.HtmlLongText is null)
                    {
                        dest.LongText = dto.LongText;
                    }
                })
                .PreserveReferences();
        }
    }
}
