/*
 * Reads the input file line by line, turns each line into raw record data and then into a
 * Bewegungsdaten record, and keeps every record that survives both conversions. Lines the line
 * converter rejects are gathered as error items and written as a plain-text error report. The kept
 * records are passed to the output writer, whose content becomes the output file; for the LUG
 * target the writer also copies its settings content next to that file. Each call to ToAsciiFile
 * resets the error state, and the output writer can be swapped between runs.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using de.eltetor.dbToLodasAsciiConverter.controller;
using de.eltetor.dbToLodasAsciiConverter.controller.@interface;
using de.eltetor.dbToLodasAsciiConverter.entity;

namespace de.eltetor.dbToLodasAsciiConverter.boundary
{
    public class ConvertToLodasAsciiFileService
    {
        private readonly StarterArg _starterArgumente;

        private IReadFileService _readFileService;

        private ILineConverter _lineConverter;

        private IBewegungsdatenRohDataConverter _bewegungsdatenRohDataConverter;

        /// <summary>
        /// Starts empty and is cleared at the start of every run, then replaced by the line
        /// converter's list, so it holds the errors of the latest run only.
        /// </summary>
        private List<ErrorItem> _listofErrorItems;

        private IOutputwriter _outputwriter;

        public ConvertToLodasAsciiFileService(
            StarterArg starterArgumente,
            IOutputwriter outputWriter,
            IReadFileService readFileService,
            ILineConverter lineConverter,
            IBewegungsdatenRohDataConverter bewegungsdatenRohDataConverter)
        {
            _starterArgumente = starterArgumente;
            _lineConverter = lineConverter;
            _readFileService = readFileService;
            _bewegungsdatenRohDataConverter = bewegungsdatenRohDataConverter;
            _listofErrorItems = new List<ErrorItem>();
            _outputwriter = outputWriter;
        }

        /// <summary>
        /// liest aus einer Input-Datei, macht verschiedene Conversions und schreibt in eine andere Datei.
        /// </summary>
        public void ToAsciiFile()
        {
            // Elapsed time is reported only when records were produced, because the empty case
            // returns before the summary.
            DateTime dateTimeAccessStarted = DateTime.Now;

            // Both error stores are reset so that errors from an earlier call do not reach this
            // run's report or counts.
            _lineConverter.ClearErrorItems();
            _listofErrorItems.Clear();

            var listofBewegungsdaten = new List<Bewegungsdaten>();

            var fileContentArray = _readFileService.ReadFile(_starterArgumente.FileInput);

            foreach (var line in fileContentArray)
            {
                var bewegungsdatenRohData = _lineConverter.ToBewegungsdatenRohData(line);

                // A null result means the line was rejected; a null from the second converter
                // drops the record here without adding an error item.
                if (bewegungsdatenRohData != null)
                {
                    var bewegungsdaten = _bewegungsdatenRohDataConverter.ToBewegungsdaten(bewegungsdatenRohData);

                    if (bewegungsdaten != null)
                    {
                        listofBewegungsdaten.Add(bewegungsdaten);
                    }
                }
            }


            // Only the line converter's errors are counted and reported, so records dropped by the
            // second converter appear in neither total.
            _listofErrorItems = _lineConverter.GetErrorItems();

            // bei der Gelegenheit das ErrorFile schreiben
            if (_listofErrorItems.Count > 0)
            {
                StringBuilder stringBuilder = new StringBuilder();

                stringBuilder.AppendLine("de.eltetor.dbToLodasAsciiConverter");
                stringBuilder.AppendLine("Fehlerbericht:");
                stringBuilder.Append("Datum:");
                stringBuilder.AppendLine(DateTime.Now.ToString("dd.MM.yyyy HH:mm:ss"));
                stringBuilder.AppendLine();

                foreach (ErrorItem item in _listofErrorItems)
                {
                    stringBuilder.Append(item.Line);
                    stringBuilder.Append("  ->  actual Length: ");
                    stringBuilder.Append(item.Line.Length);
                    // The expected length 58 (LineConverter's field widths) is fixed text here, not
                    // read from the converter; it must be changed by hand if the record layout changes.
                    stringBuilder.Append("  ->  expected Length: 58 = ");
                    stringBuilder.AppendLine(item.Errormessage);
                }

                // The error report is written before the check for valid records, so it exists
                // even when the run then stops with no data; an existing file at that path is
                // overwritten.
                using (StreamWriter outputFile = new StreamWriter(_starterArgumente.FileError))
                {
                    outputFile.WriteLine(stringBuilder.ToString());
                }
            }

            if (listofBewegungsdaten.Count > 0)
            {
                // The writer needs this order: hand over the list, render it, then read the
                // rendered text.
                _outputwriter.SetBewegungsdatenList(listofBewegungsdaten);
                _outputwriter.WriteToOutput();
                string fileContent = _outputwriter.GetContentAsstring();

                using (StreamWriter outputFile = new StreamWriter(_starterArgumente.FileOutput))
                {
                    outputFile.WriteLine(fileContent);
                }

                // Only the LUG target gets the settings file, copied into the directory of
                // the output file.
                if (_starterArgumente.Target == TargetEnum.LUG)
                {
                    FileInfo fileInfo = new FileInfo(_starterArgumente.FileOutput);
                    string directoryNameOfOuputFile = fileInfo.DirectoryName;
                    _outputwriter.CopyIniFileContent(directoryNameOfOuputFile);
                }
            }
            else
            {
                // Nothing is written to the output file in this case, and the success summary is
                // skipped.
                Console.WriteLine("Keine Daten vorhanden! Programm wird abgebrochen.");
                return;
            }

            DateTime dateTimeAccessFinished = DateTime.Now;

            // One tick is 100 nanoseconds, so 15,000,000 ticks give a span of 1,500 milliseconds.
            long elapsedTicks = dateTimeAccessFinished.Ticks - dateTimeAccessStarted.Ticks;
            TimeSpan elapsedSpan = new TimeSpan(elapsedTicks);

            // The concatenated text carries the {0} placeholder, which Console.WriteLine fills
            // with the elapsed milliseconds.
            Console.WriteLine("Erfolgreich: \nkorrekte Datensätze: " + listofBewegungsdaten.Count +
                              "\nfehlerhafte Datensätze: " + _listofErrorItems.Count + "\nDauer: {0:N2} milliseconds ",
                elapsedSpan.TotalMilliseconds);
        }

        /// <summary>
        /// setzt IOutputwriter an richtige Stelle, das erlaubt das Austauschen dieses Interfaces
        /// </summary>
        /// <param name="outputwriter">
        /// Interface, das die Datenstruktur verwendet, um in den gewünschten Output zu
        /// schreiben.
        /// </param>
        public void SetOutputWriter(IOutputwriter outputwriter)
        {
            // Replaces the writer given to the constructor; it takes effect on the next
            // ToAsciiFile call.
            _outputwriter = outputwriter;
        }

        /// <summary>
        /// gibt eine Liste mit allen fehlerhaften Einträgen zurück 
        /// </summary>
        /// <returns>Liste von ErrorItems</returns>
        public List<ErrorItem> GetErrorItems()
        {
            // Returns the list held after the latest run, or an empty list if ToAsciiFile has not
            // yet run.
            return _listofErrorItems;
        }
    }
}
