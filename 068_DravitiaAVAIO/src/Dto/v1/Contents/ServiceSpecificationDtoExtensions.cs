/*
 * Converts whole service specifications between domain and DTO through the shared
 * AvaIoMapperFactory mapper, and adds a flat walk over the DTO's element tree. The mapping methods
 * hold no logic. The walk delegates the traversal itself to the internal
 * RecursiveElementsExtensions helper.
 */
using System.Collections.Generic;
using AutoMapper;
using Dravitia.AVA.IO.Dto.v1.Contents;

namespace Dravitia.AVA.IO.Dto.v1.Contents
{
    public static class ServiceSpecificationDtoExtensions
    {
        public static global::Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationDto ConvertToDto(this global::Dravitia.AVA.Contents.ServiceSpecification source)
        {
            return AvaIoMapperFactory.Mapper.Map<ServiceSpecificationDto>(source);
        }

        public static global::Dravitia.AVA.Contents.ServiceSpecification ConvertFromDto(this global::Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationDto source)
        {
            return AvaIoMapperFactory.Mapper.Map<global::Dravitia.AVA.Contents.ServiceSpecification>(source);
        }

        /// <summary>
        /// An iterator, so it runs lazily: nothing happens until enumeration. A null source throws
        /// NullReferenceException on the first MoveNext, not at the call, and Elements is read at
        /// that moment.
        /// </summary>
        public static IEnumerable<global::Dravitia.AVA.IO.Dto.v1.Interfaces.IElementDto> RecursiveElements(this global::Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationDto source)
        {
            // A null Elements list yields an empty sequence instead of throwing.
            if (source.Elements != null)
            {
                foreach (var element in global::Dravitia.AVA.IO.Dto.Internal.RecursiveElementsExtensions.RecursiveElements(source.Elements))
                {
                    yield return element;
                }
            }
        }
    }
}
