/*
 * Copies the conversion options field by field between the public contract DTO and the internal
 * GaebFileConverterOptions model. The Create methods check for null and delegate to the matching
 * Update method with a fresh target object. The Update methods change the passed target and return
 * it, throwing ArgumentNullException when either argument is null.
 */
using System;
using Calvario.GAEB.Contract;
using Calvario.GAEB.DataClasses;

namespace Calvario.GAEB.Mapping
{
    internal class GaebFileConverterOptionsMapper : IEntityTranslator<GaebFileConverterOptions, ConvertGaebOptions>
    {
        public ConvertGaebOptions CreateDto(GaebFileConverterOptions model)
        {
            if (model == default)
            {
                throw new ArgumentNullException(nameof(model));
            }
            return UpdateDto(new ConvertGaebOptions(), model);
        }

        public GaebFileConverterOptions CreateModel(ConvertGaebOptions dto)
        {
            if (dto == default)
            {
                throw new ArgumentNullException(nameof(dto));
            }
            return UpdateModel(new GaebFileConverterOptions(), dto);
        }

        public ConvertGaebOptions UpdateDto(ConvertGaebOptions dto, GaebFileConverterOptions model)
        {
            if (dto == default)
            {
                throw new ArgumentNullException(nameof(dto));
            }
            if (model == default)
            {
                throw new ArgumentNullException(nameof(model));
            }
            dto.BidderName = model.BidderName;
            dto.BidderZipCode = model.BidderZipCode;
            dto.ExchangePhase = model.ExchangePhase;
            dto.ExcludeBranding = model.ExcludeBranding;
            dto.InputFilePath = model.InputFilePath;
            dto.LastRebFileRowAddress = model.LastRebFileRowAddress;
            dto.OutputFilePath = model.OutputFilePath;
            dto.ProgramName = model.ProgramName;
            dto.ProjectDescription = model.ProjectDescription;
            dto.TargetFormat = model.TargetFormat;
            // The names differ here: the model's QuantityTakeoffXmlPath is copied into the DTO's
            // QuantityTakeoffsXml, and the reverse happens in UpdateModel.
            dto.QuantityTakeoffsXml = model.QuantityTakeoffXmlPath;
            return dto;
        }

        /// <summary>
        /// FirstRebFileRowAddress has no counterpart in the contract and stays at whatever the model
        /// held before.
        /// </summary>
        public GaebFileConverterOptions UpdateModel(GaebFileConverterOptions model, ConvertGaebOptions dto)
        {
            if (model == default)
            {
                throw new ArgumentNullException(nameof(model));
            }
            if (dto == default)
            {
                throw new ArgumentNullException(nameof(dto));
            }
            model.BidderName = dto.BidderName;
            model.BidderZipCode = dto.BidderZipCode;
            model.ExchangePhase = dto.ExchangePhase;
            model.ExcludeBranding = dto.ExcludeBranding;
            model.InputFilePath = dto.InputFilePath;
            model.LastRebFileRowAddress = dto.LastRebFileRowAddress;
            model.OutputFilePath = dto.OutputFilePath;
            model.ProgramName = dto.ProgramName;
            model.ProjectDescription = dto.ProjectDescription;
            model.TargetFormat = dto.TargetFormat;
            // GaebService passes this value to QuantityTakeoffProvider as a file path.
            model.QuantityTakeoffXmlPath = dto.QuantityTakeoffsXml;
            return model;
        }
    }
}
