/*
 * Runs one conversion. It reads the input file into a project, gives a copy of it to the
 * transformator, changes that copy only for the REB targets, and writes the result in the target
 * format. The reader, writer, transformator and optional takeoff provider are injected, and each
 * Convert call does a full read, transform and write.
 */
using System;
using System.Collections.Generic;
using Calvario.GAEB.Contract;
using Calvario.GAEB.DataClasses;

namespace Calvario.GAEB.Utils
{
    internal class GaebFileConverter : IGaebFileConverter
    {
        private readonly GaebFileConverterOptions _options;
        private readonly IGaebFileReader _gaebFileReader;
        private readonly IGaebFileWriter _gaebFileWriter;
        private readonly IProjectTransformator _projectTransformator;
        private readonly IQuantityTakeoffProvider _quantityTakeoffProvider;

        public GaebFileConverter(GaebFileConverterOptions options, IGaebFileReader gaebFileReader, IGaebFileWriter gaebFileWriter, IProjectTransformator projectTransformator, IQuantityTakeoffProvider quantityTakeoffProvider)
        {
            _options = options;
            _gaebFileReader = gaebFileReader;
            _gaebFileWriter = gaebFileWriter;
            _projectTransformator = projectTransformator;
            _quantityTakeoffProvider = quantityTakeoffProvider;
        }

        public void Convert()
        {
            var projectFromInputGaebFile = _gaebFileReader.ReadGaebFile(_options.InputFilePath);
            // SetProject must come before the transformator's other calls, because they all work
            // on the project stored here.
            _projectTransformator.SetProject(projectFromInputGaebFile);
            switch (_options.TargetFormat)
            {
                case FileFormat.RebDA11:
                case FileFormat.RebX31:
                    {
                        // A null provider gives an empty list, so for REB targets the clearing
                        // step still runs even when there are no takeoffs.
                        var quantityTakeoffs = _quantityTakeoffProvider == default ? new List<QuantityTakeoff>() : _quantityTakeoffProvider.GetQuantityTakeoffs();
                        // The chain runs in order: description and bidder data first, then prices
                        // and quantities are cleared, and only after that are the takeoff
                        // calculations added. Because of this, the new rows are not touched by the
                        // clearing step.
                        _projectTransformator
                            .SetProjectDescription(_options.ProjectDescription)
                            .SetBidderName(_options.BidderName)
                            .SetBidderZipCode(_options.BidderZipCode)
                            .ClearPricesAndQuantities()
                        .InsertQuantityTakeoffs(quantityTakeoffs);
                    }
                    break;
                // The other formats get the input project written unchanged in the target format.
                case FileFormat.Gaeb90:
                    break;
                case FileFormat.Gaeb2000:
                    break;
                case FileFormat.GaebXml:
                    break;
                case FileFormat.Excel:
                    break;
                default:
                    break;
            }
            var projectToWrite = _projectTransformator.GetTransformedProject();
            // The last REB row address is passed to every format, but the writer uses it only for
            // DA11 and X31.
            _gaebFileWriter.WriteGaebFile(_options.OutputFilePath, projectToWrite, _options.TargetFormat, _options.ExchangePhase, _options.ProgramName, _options.LastRebFileRowAddress, _options.ExcludeBranding);
        }
    }
}
