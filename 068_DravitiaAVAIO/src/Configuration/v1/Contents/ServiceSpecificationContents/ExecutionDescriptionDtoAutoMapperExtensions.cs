/*
 * Registers both directions between ExecutionDescription and its DTO by convention, each with
 * PreserveReferences so shared or circular references in a graph resolve to single instances.
 */
using Dravitia.AVA.Contents.ServiceSpecificationContents;
using Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents;

namespace Dravitia.AVA.IO.Configuration.v1.Contents.ServiceSpecificationContents
{
    public static class ExecutionDescriptionDtoAutoMapperExtensions
    {
        public static void InitializeMapping(DravitiaAvaIoProfile mapperProfile)
        {
            mapperProfile.CreateMap<ExecutionDescription, ExecutionDescriptionDto>()
                .PreserveReferences();
            mapperProfile.CreateMap<ExecutionDescriptionDto, ExecutionDescription>()
                .PreserveReferences();
        }
    }
}
