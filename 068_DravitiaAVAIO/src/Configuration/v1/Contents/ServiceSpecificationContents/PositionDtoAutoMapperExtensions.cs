/*
 * Registers two-way AutoMapper maps between Position and PositionDto on the given profile. The
 * outbound map leaves the two override members unset. The inbound map skips the component
 * collections and the price and quantity members during convention mapping. An AfterMap step then
 * fills those collections through the same mapper, applies override values through setter methods
 * and copies at most one of the two long text fields. PreserveReferences on both maps makes an
 * object reached twice in one graph map to a single instance.
 */
using System.Linq;
using Dravitia.AVA.Contents.ServiceSpecificationContents;
using Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents;

namespace Dravitia.AVA.IO.Configuration.v1.Contents.ServiceSpecificationContents
{
    public static class PositionDtoAutoMapperExtensions
    {
        public static void InitializeMapping(DravitiaAvaIoProfile mapperProfile)
        {
            // The override members are ignored on export, so they keep their default value in
            // every DTO produced here.
            mapperProfile.CreateMap<Position, PositionDto>()
                .ForMember(dto => dto.QuantityOverride, opts => opts.Ignore())
                .ForMember(dto => dto.UnitPriceOverride, opts => opts.Ignore())
                .PreserveReferences();

            // DoNotValidate stops configuration validation from reporting the two override source
            // members as unmapped, since the AfterMap step reads them instead.
            mapperProfile.CreateMap<PositionDto, Position>()
                .ForMember(dest => dest.PriceComponents, opts => opts.Ignore())
                .ForMember(dest => dest.QuantityComponents, opts => opts.Ignore())
                .ForMember(dest => dest.Quantity, opts => opts.Ignore())
                .ForMember(dest => dest.UnitPrice, opts => opts.Ignore())
                .ForMember(dest => dest.TotalPrice, opts => opts.Ignore())
                .ForMember(dest => dest.DeductedPrice, opts => opts.Ignore())
                .ForSourceMember(dto => dto.QuantityOverride, opts => opts.DoNotValidate())
                .ForSourceMember(dto => dto.UnitPriceOverride, opts => opts.DoNotValidate())
                .AfterMap((dto, dest, resolutionContext) =>
                {
                    dest.UseDifferentTaxRate = dto.UseDifferentTaxRate;
                    // Only the two legacy values "1" and "Alternative" force PriceType to
                    // Optional; any other value, including null, leaves the convention-mapped
                    // PriceType as it is.
                    if (dto.V1CompatibilityPriceType == "1" || dto.V1CompatibilityPriceType == "Alternative")
                    {
                        dest.PriceType = AVA.Interfaces.PriceType.Optional;
                    }
                    // A null or empty list is skipped, so the destination collection is neither
                    // touched nor required here; otherwise each item is mapped and appended in
                    // list order.
                    if(dto.QuantityComponents?.Any() == true)
                    {
                        foreach(var calculation in dto.QuantityComponents)
                        {
                            dest.QuantityComponents.Add(resolutionContext.Mapper.Map<Calculation>(calculation));
                        }
                    }
                    if(dto.PriceComponents?.Any() == true)
                    {
                        foreach(var priceComponent in dto.PriceComponents)
                        {
                            dest.PriceComponents.Add(resolutionContext.Mapper.Map<PriceComponent>(priceComponent));
                        }
                    }

                    // Position.UnitPrice and Position.Quantity don't have accessible setters. We always want to map these and set the internal,
                    // compatibility values if they are set.
                    if (dto.UnitPriceOverride.HasValue)
                    {
                        // A null override leaves the destination value untouched; a value such as
                        // 12.5 is pushed through the setter method instead.
                        dest.SetUnitPrice(dto.UnitPriceOverride.Value);
                    }

                    if (dto.QuantityOverride.HasValue)
                    {
                        dest.SetQuantity(dto.QuantityOverride.Value);
                    }

                    // LongText and HtmlLongText there are special fields that have an auto sync - a custom logic can lead
                    // to undesirable results if they're not mapped right. We thus prefer the non-Html variant
                    if (dto.LongText is null && dto.HtmlLongText is not null)
                    {
                        // Only one present side is copied: a null LongText with HtmlLongText set
                        // copies HtmlLongText, and the reverse copies LongText. When both or
                        // neither are set, this block assigns nothing.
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
