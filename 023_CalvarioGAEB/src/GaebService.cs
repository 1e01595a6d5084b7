/*
 * Exposes the public conversion entry point and two queries that return the first or last
 * calculation row address of a REB file. ConvertGaeb builds the reader, writer, project
 * transformator and, optionally, a quantity takeoff provider, maps the contract options into the
 * internal options model, and runs one GaebFileConverter. Every public method catches all
 * exceptions and hands them back inside the result object instead of throwing them.
 */
using Calvario.GAEB.Contract;
using Calvario.GAEB.DataClasses;
using Calvario.GAEB.Extensions;
using Calvario.GAEB.Mapping;
using Calvario.GAEB.Utils;
using Dravitia.AVA.Contents.ServiceSpecificationContents;
using Dravitia.REB.Formulas;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace Calvario.GAEB
{
    public class GaebService : IGaebService
    {
        public GaebServiceResult ConvertGaeb(ConvertGaebOptions options)
        {
            try
            {
                var gaebReader = new GaebFileReader();
                var gaebWriter = new GaebFileWriter();
                var projectTransformator = new ProjectTransformator();
                // A provider is created only when a takeoff XML path is given. Otherwise null is
                // passed, and the converter falls back to an empty takeoff list.
                var quantityTakeoffProvider = !string.IsNullOrEmpty(options.QuantityTakeoffsXml)
                    ? new QuantityTakeoffProvider(options.QuantityTakeoffsXml)
                    : default;
                var fileConverterOptionsMapper = new GaebFileConverterOptionsMapper();
                var gaebConverter = new GaebFileConverter(fileConverterOptionsMapper.CreateModel(options), gaebReader, gaebWriter, projectTransformator, quantityTakeoffProvider);
                gaebConverter.Convert();

                return new GaebServiceResult();
            }
            catch (Exception e)
            {
                return new GaebServiceResult(e);
            }
        }

        /// <summary>
        /// Reads the whole file with a reader wired to a fresh extractor, so the callback collects
        /// each calculation row during the read. The returned dictionary is that extractor's own
        /// collection.
        /// </summary>
        private Dictionary<QuantityTakeoffRowBase, List<Calculation>> GetRebCalulationRows(string rebFilePath)
        {
            var gaebReader = new GaebFileReader();
            var rowExtractor = new RebCalculationRowExtractor();
            gaebReader.SetRebCalulationRowExtractor(rowExtractor);
            gaebReader.ReadGaebFile(rebFilePath);
            return rowExtractor.CalculationRows;
        }

        public GaebServiceResult<string> GetFirstRebFileRowAddress(string rebFilePath)
        {
            try
            {
                var calculationRows = GetRebCalulationRows(rebFilePath);
                // An empty dictionary gives a default pair whose Key is null, so the
                // null-conditional chain below returns an empty string.
                var firstRow = calculationRows.Count > 0 ? calculationRows.First() : new KeyValuePair<QuantityTakeoffRowBase, List<Calculation>>();
                // The address is boxed to object so that a null Address also ends in string.Empty
                // instead of throwing.
                return new GaebServiceResult<string>((firstRow.Key?.Address as object)?.ToString() ?? string.Empty);

            }
            catch (Exception e)
            {
                return new GaebServiceResult<string>(string.Empty, e);
            }
        }

        public GaebServiceResult<string> GetLastRebFileRowAddress(string rebFilePath)
        {
            try
            {
                var calculationRows = GetRebCalulationRows(rebFilePath);
                // Same as the first-address query, but it takes the last entry the dictionary
                // enumerates.
                var lastRow = calculationRows.Count > 0 ? calculationRows.Last() : new KeyValuePair<QuantityTakeoffRowBase, List<Calculation>>();
                return new GaebServiceResult<string>((lastRow.Key?.Address as object)?.ToString() ?? string.Empty);

            }
            catch (Exception e)
            {
                return new GaebServiceResult<string>(string.Empty, e);
            }
        }
    }
}
