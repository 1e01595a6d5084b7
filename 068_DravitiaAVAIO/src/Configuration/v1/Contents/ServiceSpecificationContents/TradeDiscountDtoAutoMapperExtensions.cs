/*
 * Adds TradeDiscount-to-TradeDiscountDto and reverse maps to the profile, using the mapper's
 * name-matching conventions alone, without PreserveReferences or ignored members.
 */
using Dravitia.AVA.Contents.ServiceSpecificationContents;
using Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents;

namespace Dravitia.AVA.IO.Configuration.v1.Contents.ServiceSpecificationContents
{
    public static class TradeDiscountDtoAutoMapperExtensions
    {
        public static void InitializeMapping(DravitiaAvaIoProfile mapperProfile)
        {
            mapperProfile.CreateMap<TradeDiscount, TradeDiscountDto>();
            mapperProfile.CreateMap<TradeDiscountDto, TradeDiscount>();
        }
    }
}
