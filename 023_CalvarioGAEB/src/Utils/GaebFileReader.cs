/*
 * Loads a GAEB, REB or Excel file into a project. Files ending in "xlsx" go to the Excel reader.
 * Every other file is tried first as GAEB and then as REB. An optional callback, set through
 * SetRebCalulationRowExtractor, is handed to the X31 and REB conversions so that each created
 * calculation row is reported while the file is read.
 */
using Dravitia.AVA;
using Dravitia.AVA.Contents.ServiceSpecificationContents;
using Dravitia.AVA.Converter;
using Dravitia.AVA.Converter.Excel;
using Dravitia.GAEB;
using Dravitia.GAEB.Reader;
using Dravitia.REB.Formulas;
using System;
using System.IO;

namespace Calvario.GAEB.Utils
{
    internal class GaebFileReader : IGaebFileReader
    {
        private Action<QuantityTakeoffRowBase, Calculation> _afterCalculationCreationCallback;

        public Project ReadGaebFile(string filePath)
        {
            // The check is case-insensitive ("FILE.XLSX" matches), and a null path throws here
            // before any file is opened.
            if(filePath.EndsWith("xlsx", StringComparison.InvariantCultureIgnoreCase))
            {
                return ReadInputExcelFile(filePath);
            }
            return ReadInputGaebFile(filePath);
        }

        private Project ReadInputGaebFile(string filePath)
        {
            using (var stream = File.OpenRead(filePath))
            {
                var file = GAEBReader.ReadGaeb(stream);
                if (file != default)
                {
                    // Only a GAEB XML file in phase X31 goes through the X31 reader that takes the
                    // callback. Other GAEB files are converted without reporting any rows.
                    if (file is Dravitia.GAEB.GAEBXML.GAEB_File_XML
                        && file.ExchangePhase == GaebExchangePhase.X31)
                    {
                        return Dravitia.REB.X31.X31Reader.ConvertFromGaebX31(file as Dravitia.GAEB.GAEBXML.GAEB_File_XML, _afterCalculationCreationCallback);
                    }
                    return Dravitia.AVA.Converter.Converter.ConvertFromGaeb(file);
                }
            }

            // The file is opened again so the REB reader starts from the beginning. The GAEB
            // attempt has already consumed and disposed its stream.
            using (var stream = File.OpenRead(filePath))
            {
                var file = Dravitia.REB.Reader.REBReader.ReadStreamAsync(stream).GetAwaiter().GetResult();
                if (file != default)
                {
                    return Dravitia.REB.Converter.ConvertFromREB(file, _afterCalculationCreationCallback);
                }
            }

            // If neither reader recognises the file, null is returned.
            return default;
        }

        private Project ReadInputExcelFile(string filePath)
        {
            using (var stream = File.OpenRead(filePath))
            {
                return Dravitia.AVA.Converter.Excel.Reader.ReadStream(stream, false);
            }
        }

        public void SetRebCalulationRowExtractor(IRebCalculationRowExtractor rebCalculationRowExtractor)
        {
            // Passing null removes a callback set by an earlier call.
            if (rebCalculationRowExtractor == default)
            {
                _afterCalculationCreationCallback = default;
                return;
            }
            _afterCalculationCreationCallback = rebCalculationRowExtractor.AddCalculationRow;
        }
    }
}
