/*
 * Registers two-way AutoMapper maps between PriceInformation and PriceInformationDto. On import,
 * every destination property without an accessible setter is skipped, and an AfterMap step then
 * maps each trade discount DTO through the same mapper.
 */
using System.Linq;
using Dravitia.AVA.Contents.ServiceSpecificationContents;
using Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents;

namespace Dravitia.AVA.IO.Configuration.v1.Contents.ServiceSpecificationContents
{
    public static class PriceInformationDtoAutoMapperExtensions
    {
        public static void InitializeMapping(DravitiaAvaIoProfile mapperProfile)
        {
            mapperProfile.CreateMap<PriceInformation, PriceInformationDto>()
                .PreserveReferences();

            mapperProfile.CreateMap<PriceInformationDto, PriceInformation>()
                .IgnoreAllPropertiesWithAnInaccessibleSetter()
                .AfterMap((dto, dest, resolutionContext) =>
                {
                    // A null or empty TradeDiscounts list adds nothing; otherwise each mapped item
                    // is appended after whatever the destination collection already holds.
                    if (dto.TradeDiscounts?.Any() == true)
                    {
                        foreach (var feeDto in dto.TradeDiscounts)
                        {
                            dest.TradeDiscounts.Add(resolutionContext.Mapper.Map<TradeDiscount>(feeDto));
                        }
                    }
                }).PreserveReferences();
        }
    }
}
