/*
 * Writes a project to disk in the requested format. WriteGaebFile chooses the writer: DA11 and X31
 * go through the REB converters, Excel goes through the Excel writer, and every other value,
 * including unknown ones, goes through the GAEB converter. Each writer builds an in-memory stream
 * and copies it into File.Create, which overwrites any existing file. Branding and the program
 * name are used only by the GAEB, X31 and Excel paths.
 */
using Calvario.GAEB.Contract;
using Calvario.GAEB.Extensions;
using Dravitia.AVA;
using Dravitia.AVA.Converter;
using Dravitia.AVA.Converter.Excel;
using Dravitia.GAEB.Writer;
using Dravitia.REB.Formulas;
using Dravitia.REB.Writer;
using System;
using System.IO;

namespace Calvario.GAEB.Utils
{
    internal class GaebFileWriter : IGaebFileWriter
    {
        private Dravitia.AVA.Converter.DestinationGAEBType MapOptionsToGaebDestination(FileFormat fileFormat)
        {
            switch (fileFormat)
            {
                case FileFormat.Gaeb90:
                    return DestinationGAEBType.GAEB90;
                case FileFormat.Gaeb2000:
                    return DestinationGAEBType.GAEB2000;
                // Any format without its own case, for example a REB format reaching this method,
                // is written as GAEB XML V3_3.
                case FileFormat.GaebXml:
                default:
                    return DestinationGAEBType.GAEBXML_V3_3;
            }
        }

        private Dravitia.AVA.Converter.GAEBTargetExchangePhase MapOptionsToGaebExchangePhase(int exchangePhase)
        {
            // 84 gives Offer, for example, while 0 or 99 fall to Base.
            switch (exchangePhase)
            {
                case 81:
                    return GAEBTargetExchangePhase.Transfer;
                case 82:
                    return GAEBTargetExchangePhase.CostEstimate;
                case 83:
                    return GAEBTargetExchangePhase.Request;
                case 84:
                    return GAEBTargetExchangePhase.Offer;
                case 85:
                    return GAEBTargetExchangePhase.SideOffer;
                case 86:
                    return GAEBTargetExchangePhase.Grant;
                default:
                    return GAEBTargetExchangePhase.Base;
            }
        }

        private void WriteOutputGaebFile(string filePath, Project project, FileFormat fileFormat, int exchangePhase, string programName, bool excludeBrandings)
        {
            var destFormat = MapOptionsToGaebDestination(fileFormat);
            var exchangePhaseEnum = MapOptionsToGaebExchangePhase(exchangePhase);

            // The exchange phase and destination type go into the conversion itself, not into the
            // stream writer.
            var gaeb = Dravitia.AVA.Converter.Converter.ConvertToGaeb(project, exchangePhaseEnum, destinationGAEBType: destFormat);

            // Branding is on by default and is switched off only when excludeBrandings is true.
            using (var stream = GAEBWriter.GetStream(gaeb, brandingText: "www.dravitia-it.com", withBranding:!excludeBrandings, programName: programName))
            using (var fileStream = File.Create(filePath))
            {
                stream.CopyTo(fileStream);
            }
        }

        private void WriteOutputRebDA11File(string filePath, Project project, string lastRebFileRowAddress)
        {
            var da11Converter = new Dravitia.REB.FromAVA.Converter(project);
            // A blank address leaves the converter's own starting state untouched. A non-blank one
            // shorter than six characters throws a FormatException from FromString.
            if (!string.IsNullOrWhiteSpace(lastRebFileRowAddress))
            {
                var lastAddress = Extensions.RowAddressExtensions.FromString(new RowAddress(), lastRebFileRowAddress);
                // The address is stored before ConvertFromAvaProject runs, because the conversion
                // reads it from the converter.
                da11Converter.SetLastRowAddress(lastAddress);
            }
            // DA11 output takes no program name and no branding, so those options have no effect
            // for this format.
            using (var stream = REBWriter.GetStream(da11Converter.ConvertFromAvaProject()))
            using (var fileStream = File.Create(filePath))
            {
                stream.CopyTo(fileStream);
            }
        }

        private void WriteOutputRebX31File(string filePath, Project project, string lastRebFileRowAddress, string programName, bool excludeBrandings)
        {
            var x31Converter = new Dravitia.REB.X31.GaebXmlV32X31Converter(project);
            // Same address handling as for DA11, but applied to the X31 converter before
            // ConvertToX31.
            if (!string.IsNullOrWhiteSpace(lastRebFileRowAddress))
            {
                var lastAddress = Extensions.RowAddressExtensions.FromString(new RowAddress(), lastRebFileRowAddress);
                x31Converter.SetLastRowAddress(lastAddress);
            }
            using (var stream = Dravitia.GAEB.GAEBXML.Writer.GAEB_XML_Writer.GetStream(x31Converter.ConvertToX31(), brandingText: "www.dravitia-it.com", withBranding: !excludeBrandings, programName: programName))
            using (var fileStream = File.Create(filePath))
            {
                stream.CopyTo(fileStream);
            }
        }

        private void WriteOutputExcelFile(string filePath, Project project, bool excludeBrandings)
        {
            Func<Stream> streamRetrievalFunction;
            // The only difference between the two branches is the branding URL: it is empty when
            // branding is excluded.
            if (excludeBrandings)
            {
                streamRetrievalFunction = () => Dravitia.AVA.Converter.Excel.Writer.GetStream(project, brandingUrl: "");
            }
            else
            {
                streamRetrievalFunction = () => Dravitia.AVA.Converter.Excel.Writer.GetStream(project, brandingUrl: "www.dravitia-it.com");
            }

            using (var stream = streamRetrievalFunction.Invoke())
            using (var fileStream = File.Create(filePath))
            {
                stream.CopyTo(fileStream);
            }
        }

        public void WriteGaebFile(string filePath, Project project, FileFormat fileFormat, int exchangePhase, string programName = null, string lastRebFileRowAddress = null, bool excludeBrandings = false)
        {
            // The default label shares a section with the GAEB cases, so an unrecognised format
            // writes a GAEB file.
            switch (fileFormat)
            {
                case FileFormat.Gaeb90:
                case FileFormat.Gaeb2000:
                case FileFormat.GaebXml:
                default:
                    WriteOutputGaebFile(filePath, project, fileFormat, exchangePhase, programName, excludeBrandings);
                    break;
                case FileFormat.RebDA11:
                    WriteOutputRebDA11File(filePath, project, lastRebFileRowAddress);
                    break;
                case FileFormat.RebX31:
                    WriteOutputRebX31File(filePath, project, lastRebFileRowAddress, programName, excludeBrandings);
                    break;
                case FileFormat.Excel:
                    WriteOutputExcelFile(filePath, project, excludeBrandings);
                    break;
            }
        }
    }
}
