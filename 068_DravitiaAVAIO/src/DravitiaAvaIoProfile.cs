/*
 * Registers the v1 mappings on one AutoMapper profile by handing the profile, in turn, to a static
 * InitializeMapping method for each DTO family. The constructor runs all of them, so the profile
 * already carries each map by the time AvaIoMapperFactory builds its configuration. The
 * ConvertToDto and ConvertFromDto calls in the DTO files resolve through these maps.
 */
using AutoMapper;
using Dravitia.AVA.Contents;
using Dravitia.AVA.Interfaces;
using Dravitia.AVA.IO.Dto.v1;
using Dravitia.AVA.IO.Dto.v1.Contents;
using Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents;
using Dravitia.AVA.IO.Dto.v1.Interfaces;
using Dravitia.AVA.IO.Configuration.v1;
using Dravitia.AVA.IO.Configuration.v1.Contents;
using Dravitia.AVA.IO.Configuration.v1.Interfaces;
using Dravitia.AVA.IO.Configuration.v1.Contents.ServiceSpecificationContents;

namespace Dravitia.AVA.IO
{
    public class DravitiaAvaIoProfile : Profile
    {
        /// <summary>
        /// AddProfile&lt;DravitiaAvaIoProfile&gt; creates this instance, so the mappings have to be
        /// registered here in the constructor, before the configuration that reads the profile is
        /// built.
        /// </summary>
        public DravitiaAvaIoProfile()
        {
            InitializeV1Mappings();
        }

        /// <summary>
        /// A DTO type whose extension class calls the shared mapper needs its InitializeMapping
        /// call listed here, or AutoMapper has no configured map for that source and destination
        /// pair.
        /// </summary>
        private void InitializeV1Mappings()
        {
            // The project, element and price type maps come first and the content types follow,
            // and each call receives this same profile instance.
            ProjectDtoAutoMapperExtensions.InitializeMapping(this);
            IElementDtoAutoMapperExtensions.InitializeMapping(this);
            PriceTypeDtoAutoMapperExtensions.InitializeMapping(this);

            // Contents
            AddendumStatusDtoAutoMapperExtensions.InitializeMapping(this);
            // These calls only add map definitions to the profile, and AutoMapper links nested
            // maps when the configuration is built, not in the order of these calls.
            ServiceSpecificationDtoAutoMapperExtensions.InitializeMapping(this);
            ProjectInformationDtoAutoMapperExtensions.InitializeMapping(this);
            PartyInformationDtoAutoMapperExtensions.InitializeMapping(this);
            BankingInformationDtoAutoMapperExtensions.InitializeMapping(this);
            ItemNumberTypeDtoAutoMapperExtensions.InitializeMapping(this);
            ItemNumberSchemaTierDtoAutoMapperExtensions.InitializeMapping(this);
            ItemNumberSchemaDtoAutoMapperExtensions.InitializeMapping(this);
            ItemNumberDtoAutoMapperExtensions.InitializeMapping(this);
            GrossPriceComponentDtoAutoMapperExtensions.InitializeMapping(this);
            CatalogueTypeDtoAutoMapperExtensions.InitializeMapping(this);
            CatalogueDtoAutoMapperExtensions.InitializeMapping(this);
            StandardReferenceTypeDtoAutoMapperExtensions.InitializeMapping(this);
            StandardizedDescriptionDtoAutoMapperExtensions.InitializeMapping(this);
            STLBReferenceDtoAutoMapperExtensions.InitializeMapping(this);
            STLBKeyDtoAutoMapperExtensions.InitializeMapping(this);
            WarrantyDurationDtoAutoMapperExtensions.InitializeMapping(this);
            TradeDiscountDtoAutoMapperExtensions.InitializeMapping(this);
            SubDescriptionDtoAutoMapperExtensions.InitializeMapping(this);
            ServiceTypeDtoAutoMapperExtensions.InitializeMapping(this);
            ServiceSpecificationGroupDtoAutoMapperExtensions.InitializeMapping(this);
            PriceInformationDtoAutoMapperExtensions.InitializeMapping(this);
            PriceComponentDtoAutoMapperExtensions.InitializeMapping(this);
            PositionDtoAutoMapperExtensions.InitializeMapping(this);
            OriginDtoAutoMapperExtensions.InitializeMapping(this);
            NoteTextDtoAutoMapperExtensions.InitializeMapping(this);
            LabourPriceComponentDtoAutoMapperExtensions.InitializeMapping(this);
            ExecutionDescriptionDtoAutoMapperExtensions.InitializeMapping(this);
            ExchangePhaseDtoAutoMapperExtensions.InitializeMapping(this);
            ComissionStatusDtoAutoMapperExtensions.InitializeMapping(this);
            CalculationDtoAutoMapperExtensions.InitializeMapping(this);
            CommercePropertiesDtoAutoMapperExtensions.InitializeMapping(this);
            AdditionTypeDtoAutoMapperExtensions.InitializeMapping(this);
            CatalogueReferenceDtoAutoMapperExtensions.InitializeMapping(this);
            QuantityAssignmentDtoAutoMapperExtensions.InitializeMapping(this);
            ArticleDataDtoAutoMapperExtensions.InitializeMapping(this);
            ComplementedByQuantityDtoAutoMapperExtensions.InitializeMapping(this);
            ProductDataDtoAutoMapperExtensions.InitializeMapping(this);
            OenormPropertiesDtoAutoMapperExtensions.InitializeMapping(this);
            OenormNoteTextPropertiesDtoAutoMapperExtensions.InitializeMapping(this);
            // The Oenorm property maps close the list. A new v1 DTO family is added by appending
            // its InitializeMapping call in this method.
            OenormPositionPropertiesDtoAutoMapperExtensions.InitializeMapping(this);
        }
    }
}
