/*
 * Registers convention maps between ComplementedByQuantity and its DTO, each declared separately
 * with PreserveReferences, so an object reached twice in one graph maps to one instance.
 */
using Dravitia.AVA.Contents.ServiceSpecificationContents;
using Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents;

namespace Dravitia.AVA.IO.Configuration.v1.Contents.ServiceSpecificationContents
{
    public static class ComplementedByQuantityDtoAutoMapperExtensions
    {
        public static void InitializeMapping(DravitiaAvaIoProfile mapperProfile)
        {
            mapperProfile.CreateMap<ComplementedByQuantity, ComplementedByQuantityDto>().PreserveReferences();
            mapperProfile.CreateMap<ComplementedByQuantityDto, ComplementedByQuantity>().PreserveReferences();
        }
    }
}
