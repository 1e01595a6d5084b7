/*
 * Converts execution descriptions between domain and DTO through the shared mapper from
 * AvaIoMapperFactory. The nested note text blocks are mapped by that configuration as well. The
 * methods name their types fully qualified, so the imported namespaces don't affect which types
 * are meant.
 */
using Dravitia.AVA.Contents.ServiceSpecificationContents;
using AutoMapper;
using Dravitia.AVA.IO.Dto.v1.Contents;
using Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents;

namespace Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents
{
    public static class ExecutionDescriptionDtoExtensions
    {
        /// <summary>
        /// The DTO returned carries the fixed ElementType string of its class, whatever the source
        /// holds.
        /// </summary>
        public static global::Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents.ExecutionDescriptionDto ConvertToDto(this global::Dravitia.AVA.Contents.ServiceSpecificationContents.ExecutionDescription source)
        {
            return AvaIoMapperFactory.Mapper.Map<ExecutionDescriptionDto>(source);
        }

        /// <summary>
        /// Reverse of ConvertToDto. Block conversion depends on the mapper having a map for note
        /// texts.
        /// </summary>
        public static global::Dravitia.AVA.Contents.ServiceSpecificationContents.ExecutionDescription ConvertFromDto(this global::Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents.ExecutionDescriptionDto source)
        {
            return AvaIoMapperFactory.Mapper.Map<global::Dravitia.AVA.Contents.ServiceSpecificationContents.ExecutionDescription>(source);
        }

    }
}
