/*
 * Converts an e-invoice PDF into a standard XML file on a background worker and reports the parsed
 * invoice values back to the caller. KonvertierenStart clears the shared temp folder and starts
 * the worker. ZUGFeRDWorker_DoWork validates the file with external Java tools, extracts the
 * embedded attachments with the Syncfusion PDF library, transforms the invoice XML with XSLT and
 * parses the result, reporting progress at 25, 50, 75, 90 and 100.
 * ZUGFeRDWorker_RunWorkerCompleted hands the KonverterResult to the Completed event. The Settings
 * setter shares its value with the contained XRechnungKonverter.
 */
using Microsoft.Extensions.Logging;
using Syncfusion.Pdf.Interactive;
using Syncfusion.Pdf.Parsing;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading.Tasks;
using System.Xml.Linq;

namespace Calvario.ERechnungKonverter

{
    /// <summary>
    /// Outcome of one conversion run, stored in KonverterResult.ConvertResult and set by
    /// CheckInvoiceWithScheme and the worker.
    /// </summary>
    public enum ConvertResult
    {
        Ok,
        NotValid,
        PDFNotValid,
        Cancelled,
        Error,
        // names of the viewer (037) and of ERechnungExport (151) for the same results
        XmlInbedded,
        /// <summary>
        /// These aliases share the underlying value of their target, so SchematronError == NotValid
        /// and Failed == Error compare equal, and a switch cannot list both names of one value as
        /// separate cases; XmlInbedded is the only distinct addition, with value 5.
        /// </summary>
        SchematronError = NotValid,
        InvalidSchema = NotValid,
        Failed = Error
    }


    public class ZUGFerdKonverter
    {
        #region private Felder/member

        private readonly ILogger Logger;

        private readonly InvoiceStandardXMLParser InvoiceParser;
        private readonly XRechnungKonverter XRechnungKonverter;

        /// <summary>
        /// One worker per instance, reused for every run; RunWorkerAsync throws
        /// InvalidOperationException while a run is still busy.
        /// </summary>
        private BackgroundWorker ZUGFeRDWorker = null;
        private KonverterSettings _settings = null;

        #endregion

        #region ctor
        /// <summary>
        /// Settings is assigned before XRechnungKonverter exists, so the setter's null check skips
        /// propagation here and XRechnungKonverter receives the settings through its own
        /// constructor instead.
        /// </summary>
        public ZUGFerdKonverter(ILogger logger, KonverterSettings settings)
        {
            Logger = logger;
            Settings = settings;

            InvoiceParser = new InvoiceStandardXMLParser(logger);
            XRechnungKonverter = new XRechnungKonverter(logger, settings);

            ZUGFeRDWorker = new BackgroundWorker();
            ZUGFeRDWorker.WorkerReportsProgress = true;
            ZUGFeRDWorker.WorkerSupportsCancellation = true;
            ZUGFeRDWorker.RunWorkerCompleted += new RunWorkerCompletedEventHandler(ZUGFeRDWorker_RunWorkerCompleted);
            ZUGFeRDWorker.DoWork += new DoWorkEventHandler(ZUGFeRDWorker_DoWork);
            ZUGFeRDWorker.ProgressChanged += new ProgressChangedEventHandler(ZUGFeRDWorker_Progress);
        }

        #endregion

        #region public Methoden
        public KonverterSettings Settings
        {
            get { return _settings; }
            set
            {
                // Later assignments are forwarded so both converters read the same ReportFolder
                // and OutputFolder.
                _settings = value;
                if (XRechnungKonverter != null)
                {
                    XRechnungKonverter.Settings = _settings;
                }
            }
        }

        /// <summary>
        /// Raised through BackgroundWorker.ProgressChanged, so it runs on the synchronization
        /// context captured by RunWorkerAsync; UserState carries the input file path.
        /// </summary>
        public event ProgressChangedEventHandler ProgressChanged;
        /// <summary>
        /// Raised once per started run with the KonverterResult built in ZUGFeRDWorker_DoWork,
        /// including failed and invalid runs.
        /// </summary>
        public event EventHandler<KonverterResult> Completed;

        /// <summary>
        /// CancelAsync only sets CancellationPending; DoWork checks that flag once, right after the
        /// 50 percent report, so a request arriving later does not stop the running conversion.
        /// </summary>
        public void StopAnalyse()
        {
            if (ZUGFeRDWorker.IsBusy)
            {
                ZUGFeRDWorker.CancelAsync();
                ZUGFeRDWorker.Dispose();
            }
        }

        public bool? IsBusy
        {
            get { return ZUGFeRDWorker?.IsBusy; }
        }

        /// <summary>
        /// Temp files are deleted only when the worker is idle, so files of a running conversion
        /// are not removed; if the worker is busy, RunWorkerAsync throws, the exception is logged
        /// and no Completed event follows.
        /// </summary>
        public void KonvertierenStart(string fileName)
        {
            try
            {
                DirectoryInfo tempPath = new DirectoryInfo(GetZugferdTempPath());
                if (tempPath.Exists && !ZUGFeRDWorker.IsBusy)
                {
                    // Temp-Dateien löschen
                    foreach (FileInfo f in tempPath.GetFiles())
                    {
                        f.Delete();
                    }
                }
                ZUGFeRDWorker.RunWorkerAsync(fileName);
            }
            catch (Exception ex)
            {
                Logger.LogError(ex, MethodBase.GetCurrentMethod().Name);
            }
        }


        /// <summary>
        /// Starts java with the given arguments and returns its standard output; any text on
        /// standard error is logged and, unless continueWithError is set, thrown as an Exception
        /// carrying that text.
        /// </summary>
        private async Task<string> RunJava(string args, string workingDir, bool continueWithError = false)
        {
            // run the java validationtool.jar as process
            // java -jar validationtool-x.y.z-standalone.jar -s scenarios.xml -h input.pdf -o outputfilename.xml

            var process = new Process();
            process.StartInfo.FileName = "java";
            process.StartInfo.WorkingDirectory = workingDir;
            process.StartInfo.Arguments = args;
            process.StartInfo.UseShellExecute = false;
            process.StartInfo.RedirectStandardOutput = true;
            process.StartInfo.RedirectStandardError = true;
            process.StartInfo.CreateNoWindow = true;
            process.Start();
            // Both pipes are read concurrently so the child process cannot block on a full error
            // pipe while only the output pipe is drained.
            var outputTask = process.StandardOutput.ReadToEndAsync();
            var errorTask = process.StandardError.ReadToEndAsync();
            await Task.WhenAll(outputTask, errorTask);
            process.WaitForExit();

            if (errorTask.Result.Length > 0)
            {
                Logger.LogError(errorTask.Result.ToString(), MethodBase.GetCurrentMethod().Name);
                if (!continueWithError)
                {
                    throw new Exception(errorTask.Result.ToString());
                }
            }

            return outputTask.Result;
        }


        /// <summary>
        /// Runs on the worker thread with the input PDF path as e.Argument and blocks on RunJava
        /// and CheckInvoiceWithScheme through .Result.
        /// </summary>
        private void ZUGFeRDWorker_DoWork(object sender, DoWorkEventArgs e)
        {

            KonverterResult result = new KonverterResult();

            try
            {
                result.InputFile = e.Argument.ToString();
                ZUGFeRDWorker.ReportProgress(25, result.InputFile);
                // True for factur-x.xml and also when no recognised attachment exists or the PDF
                // fails to load; false only when xrechnung.xml is found first.
                bool zugFeRdOrXRechnung = CheckZUGFeRDOrXRechnung(result.InputFile);
                if (zugFeRdOrXRechnung)
                {
                    result.ConvertResult = CheckInvoiceWithScheme(result.InputFile, Settings.ReportFolder).Result;
                    // Only NotValid stops here; PDFNotValid, Error and Ok continue to extraction
                    // and transformation, and the value stays in the result.
                    if (result.ConvertResult == ConvertResult.NotValid)
                    {
                        Logger.LogInformation("Invoice not valid " + result.InputFile, MethodBase.GetCurrentMethod().Name);
                        return;
                    }
                }
                ZUGFeRDWorker.ReportProgress(50, result.InputFile);
                if (ZUGFeRDWorker.CancellationPending)
                {
                    result.ConvertResult = ConvertResult.Cancelled;
                    return;
                }

                string zugFeRDFilePath = string.Empty;

                // ZUGFeRD-Attachments holen
                List<string> zugFeRDAttachments = ExtractAttachments(result.InputFile);
                // The last matching name wins; the comparison ignores case, and the path points to
                // where ExtractAttachments wrote the file.
                foreach (string s in zugFeRDAttachments)
                {
                    if (s.ToLower() == "factur-x.xml" || s.ToLower() == "xrechnung.xml")
                    {
                        zugFeRDFilePath = Path.Combine(GetZugferdTempPath(), s);
                    }
                }
                // wenn ZugFeRD-Invoice dann Attachments außer ZUGFeRD-invoice.xml merken
                zugFeRDAttachments.Remove(Path.GetFileName(zugFeRDFilePath));

                // XRechnung path: the validator writes its reports into the temp folder, named
                // after the invoice XML, for example xrechnung-report.xml and
                // xrechnung-report.html.
                if (!zugFeRdOrXRechnung)
                {
                    // überprüfen
                    string reportHtmlFile = Path.Combine(GetZugferdTempPath(), Path.GetFileNameWithoutExtension(zugFeRDFilePath) + "-report.html");
                    string reportXmlFile = Path.Combine(GetZugferdTempPath(), Path.GetFileNameWithoutExtension(zugFeRDFilePath) + "-report.xml");

                    // https://github.com/itplr-kosit/validator
                    string output = RunJava($"-jar validationtool-1.5.0-standalone.jar -r \"{AppDataPath.Value}\\validator\" -s scenarios.xml -h \"{zugFeRDFilePath}\" -o \"{GetZugferdTempPath().TrimEnd('\\')}\"", AppDataPath.Value + "\\validator").Result;

                    // ist die XRechnung valid?
                    if (!XRechnungKonverter.CheckValidationResult(zugFeRDFilePath, reportXmlFile, out XRechnungType xrechnungType))
                    {
                        // For an invalid invoice the XML report is discarded and the HTML report
                        // is moved into ReportFolder under the input file's name, for example
                        // R123.pdf gives R123-report.html. An existing report is deleted first
                        // because File.Move throws if the target exists.
                        result.ConvertResult = ConvertResult.NotValid;
                        // Report löschen
                        File.Delete(reportXmlFile);
                        // Report verschieben
                        string sourceReportHtmlFile = Path.Combine(Settings.ReportFolder, Path.GetFileNameWithoutExtension(result.InputFile) + "-report.html");
                        if (File.Exists(sourceReportHtmlFile))
                        {
                            File.Delete(sourceReportHtmlFile);
                        }
                        File.Move(reportHtmlFile, sourceReportHtmlFile);
                        return;
                    }
                }

                ZUGFeRDWorker.ReportProgress(75, result.InputFile);

                ///////////  konvertieren

                //cii zu ubl:  https://github.com/ConnectingEurope/eInvoicing-EN16931/tree/master/ubl/transformation

                // https://github.com/itplr-kosit/xrechnung-testsuite/releases/download/2023-06-23/saxon-he-12.1.jar
                string outputType = "cii-xr";
                // https://www.saxonica.com/download/java.xml

                string outputFile = Path.Combine(Settings.OutputFolder, Path.GetFileNameWithoutExtension(result.InputFile) + ".stdxml");

                // Applies xsl\cii-xr.xsl, relative to the converter working folder, to the
                // extracted invoice XML; any standard-error text from java throws and lands in the
                // catch block as Error.
                string transformOutput = RunJava($@"-cp saxon-he-12.5.jar net.sf.saxon.Transform -s:""{zugFeRDFilePath}"" -xsl:{Path.Combine("xsl", outputType + ".xsl")} -o:""{outputFile}""", AppDataPath.Value + "\\converter").Result;
                result.OutputFiles.Add(outputFile);

                ZUGFeRDWorker.ReportProgress(90, result.InputFile);

                // The parser may return null; the remaining attachments are attached only to a
                // non-null result.
                result.InvoiceValues = InvoiceParser.ReadInvoiceStandardXML(outputFile);
                if (result.InvoiceValues != null)
                {
                    result.InvoiceValues.ZUGFeRDAttachments = zugFeRDAttachments;
                }

                ZUGFeRDWorker.ReportProgress(100, result.InputFile);

                return;
            }
            catch (Exception ex)
            {
                // Any exception from the steps above ends the run with Error and keeps the
                // exception for the Completed handler.
                result.ConvertResult = ConvertResult.Error;
                result.ErrorException = ex;

                Logger.LogError(ex, MethodBase.GetCurrentMethod().Name);

                return;
            }
            finally
            {
                // Runs on every return path, including the early returns for invalid or cancelled
                // input, so RunWorkerCompleted always receives a KonverterResult.
                e.Result = result;
            }
        }

        private void ZUGFeRDWorker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            // DoWork does not set e.Cancel and catches its exceptions, so reading e.Result here
            // does not throw.
            KonverterResult result = (KonverterResult)e.Result;
            Completed?.Invoke(this, result);
        }

        private void ZUGFeRDWorker_Progress(object sender, ProgressChangedEventArgs e)
        {
            ProgressChanged?.Invoke(this, e);
        }

        /// <summary>
        /// : überprüft auf ZUGFeRD in PDF Dokument
        /// : Gets if a ZUGFeRD formatt exists.
        /// </summary>
        /// <param name="filePath"></param>
        /// <returns>ZUGFeRD or None</returns>
        public EInvoiceValues.ERechnungFormat CheckPDFForZUGFeRD(string filePath)
        {
            // Stays None when the PDF has no recognised attachment or fails to load, because load
            // errors are caught and only logged.
            EInvoiceValues.ERechnungFormat rechnungFormat = EInvoiceValues.ERechnungFormat.None;
            try
            {
                Logger.LogDebug("check for ZUGFeRD: " + filePath);
                // load the existing pdf document
                using (PdfLoadedDocument document = new PdfLoadedDocument(filePath))
                {
                    // An empty collection stands in when the document reports no attachments, so
                    // the loop simply does not run.
                    foreach (PdfAttachment attachment in document.Attachments ?? new PdfAttachmentCollection())
                    {
                        Logger.LogDebug("PDF embedded file found: " + attachment.FileName);

                        // The first recognised name in attachment order decides the format;
                        // ToLower makes the comparison case-insensitive.
                        if (attachment.FileName.ToLower() == "factur-x.xml")
                        {
                            Logger.LogDebug("ZUGFeRD Rechnung");
                            rechnungFormat = EInvoiceValues.ERechnungFormat.ZUGFeRD;
                            break;
                        }
                        if (attachment.FileName.ToLower() == "xrechnung.xml")
                        {
                            Logger.LogDebug("ZUGFeRD Rechnung mit XRechnung");
                            rechnungFormat = EInvoiceValues.ERechnungFormat.ZUGFeRD_XRechnung;
                            break;
                        }
                        if (attachment.FileName.ToLower() == "zugferd-invoice.xml")
                        {
                            Logger.LogDebug("ZUGFeRD altes Format");
                            rechnungFormat = EInvoiceValues.ERechnungFormat.ZUGFeRD_alteVersion;
                            break;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Logger.LogError(ex, MethodBase.GetCurrentMethod().Name);
            }

            return rechnungFormat;
        }

        private bool CheckZUGFeRDOrXRechnung(string filePath)
        {
            // Defaults to true, so a PDF with only zugferd-invoice.xml, with no recognised
            // attachment, or one that cannot be loaded is treated as ZUGFeRD.
            bool zugFeRD = true;
            try
            {
                // load the existing pdf document
                using (PdfLoadedDocument document = new PdfLoadedDocument(filePath))
                {
                    foreach (PdfAttachment attachment in document.Attachments ?? new PdfAttachmentCollection())
                    {
                        if (attachment.FileName.ToLower() == "factur-x.xml")
                        {
                            Logger.LogDebug("Rechnung im ZUGFeRD-Format");
                            zugFeRD = true;
                            break;
                        }
                        else if (attachment.FileName.ToLower() == "xrechnung.xml")
                        {
                            Logger.LogDebug("Rechnung im XRechnung-Format");
                            zugFeRD = false;
                            break;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Logger.LogError(ex, MethodBase.GetCurrentMethod().Name);
            }

            return zugFeRD;
        }

        /// <summary>
        /// : ZUGFeRD Anhänge aus PDF extrahieren
        /// </summary>
        /// <param name="filePath">Pfad zum Dokument</param>
        /// <returns>Dateinamen der Anhang Dokumente</returns>
        public List<string> ExtractAttachments(string filePath)
        {
            // Writes each embedded file into the shared temp folder and returns the names in
            // attachment order; on an exception the list gathered so far is returned.
            List<string> attachments = new List<string>();
            try
            {
                // load the existing pdf document
                using (PdfLoadedDocument document = new PdfLoadedDocument(filePath))
                {

                    string tempPath = GetZugferdTempPath();
                    string basePath = Path.GetFullPath(tempPath);

                    // access the embedded files
                    foreach (PdfAttachment attachment in document.Attachments ?? new PdfAttachmentCollection())
                    {
                        // Resolves the attachment name against the temp folder; for example
                        // "..\x.xml" resolves outside it and fails the prefix check, and a name
                        // resolving to the folder itself fails the length check, so both are
                        // skipped.
                        string targetPath = Path.GetFullPath(Path.Combine(tempPath, attachment.FileName));
                        if (targetPath.Length <= basePath.Length || !targetPath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase))
                        {
                            Logger.LogWarning("PDF embedded file skipped, file name outside temp folder: " + attachment.FileName);
                            continue;
                        }

                        Logger.LogDebug("PDF embedded file extracted: " + attachment.FileName);

                        // save the embedded file
                        attachments.Add(attachment.FileName);
                        // FileMode.Create overwrites an existing file, so of two attachments with
                        // the same name only the later content remains, although both names are
                        // listed.
                        using (FileStream fileStream = new FileStream(targetPath, FileMode.Create))
                        {
                            fileStream.Write(attachment.Data, 0, attachment.Data.Length);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Logger.LogError(ex, MethodBase.GetCurrentMethod().Name);
            }

            return attachments;
        }

        /// <summary>
        /// Same extraction as ExtractAttachments, then drops the last name matching factur-x.xml or
        /// xrechnung.xml; removal uses the listed spelling, so case differences do not matter.
        /// </summary>
        public List<string> ExtractattachmentsWithoutInvoiceXml(string FilePath)
        {
            List<string> attachments = ExtractAttachments(FilePath);

            string zugFeRDFilePathLocalTemp = "";
            foreach (string s in attachments)
            {
                if (s.ToLower() == "factur-x.xml" || s.ToLower() == "xrechnung.xml")
                {
                    zugFeRDFilePathLocalTemp = s;
                }
            }
            // wenn ZugFeRD-Invoice dann Attachments außer ZUGFeRD-invoice.xml merken
            if (!string.IsNullOrEmpty(zugFeRDFilePathLocalTemp))
            {
                attachments.Remove(zugFeRDFilePathLocalTemp);
            }

            return attachments;
        }

        /// <summary>
        ///  prüft die Datei auf Validität
        /// </summary>
        /// <param name="filePath"></param>
        /// <param name="errorReportFolder"></param>
        public async Task<ConvertResult> CheckInvoiceWithScheme(string filePath, string errorReportFolder)
        {
            // Runs the validator with continueWithError so its standard-error text is only logged;
            // standard output must be XML, otherwise Parse throws and the method returns Error.
            try
            {
                // mit https://github.com/ZUGFeRD/mustangproject-cli zugferd pdf rechnungen testen
                string validationResult = await RunJava("-jar Mustang-CLI-2.15.1.jar --no-notices --action validate --source \"" + filePath + "\" 2>null", AppDataPath.Value + "\\ZUGFeRD", continueWithError: true);
                XDocument xdoc = XDocument.Parse(validationResult);

                Logger.LogDebug("------------------------------------------------------------------------------------------------");
                Logger.LogDebug($"Validation Result (Mustang) from {filePath}:");
                Logger.LogDebug(validationResult);
                Logger.LogDebug("------------------------------------------------------------------------------------------------");

                // Reads the status attribute of each summary element under the root; if every
                // status is "valid", or no summary exists, the result is Ok.
                IEnumerable<string> xmlStatus = from c in xdoc.Root.Elements("summary").Attributes() where c.Name == "status" select c.Value;
                foreach (string testResult in xmlStatus)
                {
                    if (testResult != "valid")
                    {
                        // Decides on the first xml/summary status: not "valid" gives NotValid,
                        // "valid" gives PDFNotValid because only the PDF part failed. For example
                        // root status "invalid" with xml status "valid" gives PDFNotValid; with no
                        // xml summary the result is NotValid.
                        foreach (string status in from c in xdoc.Root.Elements("xml").Elements("summary").Attributes() where c.Name == "status" select c.Value)
                        {
                            if (status != "valid")
                            {
                                Logger.LogInformation("ZUGFeRD not valid " + filePath, MethodBase.GetCurrentMethod().Name);
                                // The validator's XML output is saved under a .html name in
                                // errorReportFolder, named after the input file.
                                xdoc.Save(Path.Combine(errorReportFolder, Path.GetFileNameWithoutExtension(filePath) + "-report.html"));
                                return ConvertResult.NotValid;
                            }
                            else
                            {
                                Logger.LogInformation("ZUGFeRD PDF not valid " + filePath, MethodBase.GetCurrentMethod().Name);
                                xdoc.Save(Path.Combine(errorReportFolder, Path.GetFileNameWithoutExtension(filePath) + "-report.html"));
                                return ConvertResult.PDFNotValid;  // pdf error ignorieren
                            }
                        }
                        return ConvertResult.NotValid;
                    }
                }
                return ConvertResult.Ok;
            }
            catch (Exception ex)
            {
                Logger.LogError(ex, MethodBase.GetCurrentMethod().Name);
                return ConvertResult.Error;
            }
        }

        public static string GetZugferdTempPath()
        {
            // The folder is fixed and shared, so concurrent instances use the same temp files. The
            // trailing separator keeps basePath ending in "\", so the prefix check in
            // ExtractAttachments cannot match a sibling folder such as Calvario_ZUGFeRDx.
            string tempPath = Path.Combine(Path.GetTempPath(), @"Calvario_ZUGFeRD\");
            // Creates the folder on each call if it is missing, so callers can write into the
            // returned path directly.
            DirectoryInfo tempDir = new DirectoryInfo(tempPath);
            if (tempDir.Exists == false)
            {
                tempDir.Create();
            }

            return tempPath;
        }

        #endregion
    }


    /// <summary>
    /// Invoice syntax reported through the out parameter of
    /// XRechnungKonverter.CheckValidationResult; ZUGFeRDWorker_DoWork does not read it.
    /// </summary>
    public enum XRechnungType
    {
        None,
        UBL_Invoice,
        UBL_Creditnote,
        CII
    }
}
