/*
 * Converts between the model's ServiceSpecificationGroup and its DTO through the shared
 * AvaIoMapperFactory.Mapper. It also lists every element below a group by handing the group's
 * Elements to the generic RecursiveElements walk; the group itself is not part of that result.
 */
using AutoMapper;
using System.Collections.Generic;
using Newtonsoft.Json;
using Dravitia.AVA.IO.Dto.Internal;

namespace Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents
{
    public static class ServiceSpecificationGroupDtoExtensions
    {
        public static ServiceSpecificationGroupDto ConvertToDto(this Dravitia.AVA.Contents.ServiceSpecificationContents.ServiceSpecificationGroup source)
        {
            return AvaIoMapperFactory.Mapper.Map<ServiceSpecificationGroupDto>(source);
        }

        public static Dravitia.AVA.Contents.ServiceSpecificationContents.ServiceSpecificationGroup ConvertFromDto(this ServiceSpecificationGroupDto source)
        {
            return AvaIoMapperFactory.Mapper.Map<Dravitia.AVA.Contents.ServiceSpecificationContents.ServiceSpecificationGroup>(source);
        }

        /// <summary>
        /// This is an iterator itself, so nothing runs until enumeration. Each enumeration starts a
        /// fresh walk with a new set, and a null source throws NullReferenceException only at that
        /// point.
        /// </summary>
        public static IEnumerable<Interfaces.IElementDto> RecursiveElements(this ServiceSpecificationGroupDto source)
        {
            if (source.Elements == null)
            {
                yield break;
            }

            foreach (var element in source.Elements.RecursiveElements())
            {
                yield return element;
            }
        }
    }
}
