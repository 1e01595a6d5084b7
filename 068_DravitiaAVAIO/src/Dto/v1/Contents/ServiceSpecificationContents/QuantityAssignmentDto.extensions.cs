/*
 * Converts QuantityAssignment to QuantityAssignmentDto and back. Each method makes exactly one
 * call into the shared AvaIoMapperFactory.Mapper, so the catalogue and catalogue-reference lists
 * convert only as far as that mapper's configuration reaches.
 */
using AutoMapper;
using Newtonsoft.Json;

namespace Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents
{
    public static class QuantityAssignmentDtoExtensions
    {
        public static QuantityAssignmentDto ConvertToDto(this Dravitia.AVA.Contents.ServiceSpecificationContents.QuantityAssignment source)
        {
            return AvaIoMapperFactory.Mapper.Map<QuantityAssignmentDto>(source);
        }

        public static Dravitia.AVA.Contents.ServiceSpecificationContents.QuantityAssignment ConvertFromDto(this QuantityAssignmentDto source)
        {
            return AvaIoMapperFactory.Mapper.Map<Dravitia.AVA.Contents.ServiceSpecificationContents.QuantityAssignment>(source);
        }
    }
}
