/*
 * Converts article data between domain and DTO by calling the shared AvaIoMapperFactory mapper
 * once per direction. Any field that must be handled specially is configured in that mapper, not
 * in these methods.
 */
using AutoMapper;
using Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents;

namespace Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents
{
    public static class ArticleDataDtoExtensions
    {
        public static global::Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents.ArticleDataDto ConvertToDto(this global::Dravitia.AVA.Contents.ServiceSpecificationContents.ArticleData source)
        {
            return AvaIoMapperFactory.Mapper.Map<ArticleDataDto>(source);
        }

        /// <summary>
        /// Builds the domain article from the DTO through the reverse map of the same mapper.
        /// </summary>
        public static global::Dravitia.AVA.Contents.ServiceSpecificationContents.ArticleData ConvertFromDto(this global::Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents.ArticleDataDto source)
        {
            return AvaIoMapperFactory.Mapper.Map<global::Dravitia.AVA.Contents.ServiceSpecificationContents.ArticleData>(source);
        }

    }
}
