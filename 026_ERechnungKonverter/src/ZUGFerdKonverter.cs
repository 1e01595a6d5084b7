/*
 * Converts a PDF e-invoice with an embedded ZUGFeRD/Factur-X or XRechnung XML into a .stdxml file
 * and reads its values back, running the work on a BackgroundWorker. KonvertierenStart stores the
 * output folder, report folder and validator choice in fields, empties the temp folder and starts
 * the worker. DoWork picks the format and validates with an external Java tool. It then extracts
 * the attachments into the temp folder, transforms the invoice XML with Saxon and reads the
 * result. The outcome stays in the Result, Attachments and ResultValues fields, which
 * RunWorkerCompleted merges and hands to Completed; progress is forwarded at 25, 50, 75, 90 and
 * 100.
 */
using System;
using System.IO;
using Syncfusion.Pdf.Parsing;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Xml.Linq;
using System.Reflection;
using System.Text;
using System.Threading.Tasks;
using NLog;
using System.ComponentModel;

namespace ERechnungKonverter
{
    public class ZUGFerdKonverter
    {
        private static readonly Logger Logger = LogManager.GetCurrentClassLogger();
        /// <summary>
        /// Created once in the constructor and reused for every run; StopAnalyse disposes it but
        /// the field keeps the same instance.
        /// </summary>
        private BackgroundWorker ZUGFeRDWorker;
        private string OutputFolder;
        private string ReportFolder;
        /// <summary>
        /// Replaced at the start of each run and again by DoWork on success; RunWorkerCompleted
        /// writes Result and Attachments into whichever instance is current at that moment.
        /// </summary>
        EInvoiceValues ResultValues  = new EInvoiceValues();
        /// <summary>
        /// Assigned only inside DoWork and read in RunWorkerCompleted; KonvertierenStart does not
        /// reset it, so a run that returns at the cancellation check carries the value left by the
        /// previous run.
        /// </summary>
        EInvoiceValues.ConvertResult Result;
        /// <summary>
        /// Names of the files extracted into the temp folder, with the invoice XML removed; null
        /// until a first run reaches extraction.
        /// </summary>
        List<string> Attachments;
        /// <summary>
        /// Chooses the Mustang CLI instead of ZUV when CheckInvoiceWithScheme runs inside the
        /// worker.
        /// </summary>
        bool UseMustang;

        /// <summary>
        /// Wires the worker's three events before any run can start. Progress and cancellation
        /// support must be switched on here, because BackgroundWorker.ReportProgress throws when
        /// WorkerReportsProgress is false.
        /// </summary>
        public ZUGFerdKonverter()
        {
            ZUGFeRDWorker = new BackgroundWorker();
            ZUGFeRDWorker.WorkerReportsProgress = true;
            ZUGFeRDWorker.WorkerSupportsCancellation = true;
            ZUGFeRDWorker.RunWorkerCompleted += new RunWorkerCompletedEventHandler(ZUGFeRDWorker_RunWorkerCompleted);
            ZUGFeRDWorker.DoWork += new DoWorkEventHandler(ZUGFeRDWorker_DoWork);
            ZUGFeRDWorker.ProgressChanged += new ProgressChangedEventHandler(ZUGFeRDWorker_Progress);
        }

        /// <summary>
        /// Re-raised from the worker's ProgressChanged handler with the worker as sender.
        /// </summary>
        public event ProgressChangedEventHandler ProgressChanged;

        /// <summary>
        /// Raised from DoWork's catch, so on the worker thread and before Completed, which still
        /// follows with Result set to NotValid.
        /// </summary>
        public event EventHandler<ExceptionEventArgs> ErrorOccurred;

        /// <summary>
        /// Raised after every run that started, whether the conversion succeeded, failed validation
        /// or threw.
        /// </summary>
        public event EventHandler<EInvoiceValues> Completed;


        /// <summary>
        /// CancelAsync only sets CancellationPending. DoWork checks it once, after validation, so a
        /// run already past that point finishes its remaining Java steps.
        /// </summary>
        public void StopAnalyse()
        {
            if(ZUGFeRDWorker.IsBusy)
            {
                ZUGFeRDWorker.CancelAsync();
                ZUGFeRDWorker.Dispose();
            }
        }

        /// <summary>
        /// Nullable only through the null-conditional access; the constructor always assigns the
        /// worker.
        /// </summary>
        public bool? IsBusy
        {
            get { return ZUGFeRDWorker?.IsBusy;}
        }

        /// <summary>
        /// Starts a conversion of one PDF. The folders and the Mustang flag are stored in fields,
        /// so they must be set before RunWorkerAsync, since DoWork reads them from there.
        /// </summary>
        public void KonvertierenStart(string FileName, string ResultFolder, string ErrorReportFolder, bool useMustang)
        {
            try
            {
                // Throws while a run is still busy, before its values and files are touched; the
                // catch only logs it, so no Completed event follows for that call.
                if (ZUGFeRDWorker.IsBusy)
                    throw new InvalidOperationException("Conversion already running");
                ResultValues = new EInvoiceValues();
                OutputFolder = ResultFolder;
                ReportFolder = ErrorReportFolder;
                UseMustang = useMustang;

                // Deletes the files left by an earlier run, such as validator reports and
                // extracted attachments; subfolders are left in place.
                DirectoryInfo TempDir = new DirectoryInfo(GetZugferdTempPath());
                if (TempDir.Exists)
                {
                    foreach (FileInfo fi in TempDir.GetFiles())
                    {
                        fi.Delete();
                    }
                }
                // The PDF path reaches DoWork as e.Argument.
                ZUGFeRDWorker.RunWorkerAsync(FileName);
            }
            catch (Exception e)
            {
                Logger.Error(e, MethodBase.GetCurrentMethod().Name);
            }

        }

        /// <summary>
        /// Runs java with the given arguments in workingDir and returns everything the process
        /// wrote to standard output.
        /// </summary>
        private string RunJava(string args, string workingDir, bool ContinueWithError = false)
        {
            StringBuilder outputData = new StringBuilder();
            Process process = new Process();
            process.StartInfo.FileName = "java";
            process.StartInfo.WorkingDirectory = workingDir;
            process.StartInfo.Arguments = args;
            process.StartInfo.UseShellExecute = false;
            process.StartInfo.RedirectStandardOutput = true;
            process.StartInfo.RedirectStandardError = true;
            process.StartInfo.CreateNoWindow = true;
            process.Start();

            // Standard error is read asynchronously while standard output is read to the end. A
            // process that fills the error pipe therefore cannot stall while this thread waits on
            // output.
            Task<string> errorTask = process.StandardError.ReadToEndAsync();
            outputData.Append(process.StandardOutput.ReadToEnd());
            StringBuilder errorData = new StringBuilder();
            errorData.Append(errorTask.Result);

            process.WaitForExit();
            // Any text on standard error counts as failure, even a warning, unless
            // ContinueWithError is set; the exit code is not checked.
            if (errorData.Length > 0)
            {
                Logger.Error(errorData.ToString(), MethodBase.GetCurrentMethod().Name);
                if (ContinueWithError == false)
                {
                    throw new Exception(errorData.ToString());
                }
            }
            return outputData.ToString();
        }

        /// <summary>
        /// Runs on the worker thread. Every early return and every exception still ends in
        /// RunWorkerCompleted and so in Completed.
        /// </summary>
        private void ZUGFeRDWorker_DoWork(object sender, DoWorkEventArgs e)
        {
            try
            {
                ZUGFeRDWorker.ReportProgress(25);
                string FilePath = e.Argument.ToString();
                // True also when the PDF has neither invoice name or cannot be read; only an
                // xrechnung.xml found first makes it false.
                bool ZUGFeRD = CheckZUGFeRDOrXRechnung(FilePath);
                if (ZUGFeRD == true)
                {
                    Result = CheckInvoiceWithScheme(FilePath, ReportFolder, UseMustang);
                    // The scheme validator has already written its report into ReportFolder, so
                    // the run just stops here.
                    if (Result == EInvoiceValues.ConvertResult.NotValid)
                    {
                        Logger.Info("Invoice not valid " + FilePath, MethodBase.GetCurrentMethod().Name);
                        return;
                    }
                }

                ZUGFeRDWorker.ReportProgress(50);
                // The only point where a cancel request takes effect.
                if (ZUGFeRDWorker.CancellationPending)
                    return;

                string xmlFileName = string.Empty;
                Attachments = ExtractAttachments(FilePath);
                // If both names occur, the later attachment in the list wins. If neither occurs,
                // xmlFileName stays empty and the Saxon step below gets an empty source path.
                foreach (string Attachment in Attachments)
                {
                    if (Attachment.ToLower() == "factur-x.xml" || Attachment.ToLower() == "xrechnung.xml")
                    {
                        xmlFileName = Path.Combine(ERechnungKonverter.ZUGFerdKonverter.GetZugferdTempPath(), Attachment);
                    }
                }
                // With an empty xmlFileName this removes an empty name, which leaves the list
                // unchanged.
                Attachments.Remove(Path.GetFileName(xmlFileName));

                if (ZUGFeRD == false)
                {
                    // Report names follow the XML name, not the PDF: xrechnung.xml gives
                    // xrechnung-report.html and xrechnung-report.xml in the temp folder.
                    string report = Path.Combine(ERechnungKonverter.ZUGFerdKonverter.GetZugferdTempPath(), Path.GetFileNameWithoutExtension(xmlFileName) + "-report.html");
                    string validationFile = Path.Combine(ERechnungKonverter.ZUGFerdKonverter.GetZugferdTempPath(), Path.GetFileNameWithoutExtension(xmlFileName) + "-report.xml");
                    RunJava("-jar validationtool-1.5.0-standalone.jar -r \"" + AppDomain.CurrentDomain.BaseDirectory + "\\validator\" -s scenarios.xml -h \"" + xmlFileName +
                        "\" -o \"" + ERechnungKonverter.ZUGFerdKonverter.GetZugferdTempPath(), AppDomain.CurrentDomain.BaseDirectory + "\\validator");
                    // Passed by ref for CheckValidationResult; its value is not used afterwards
                    // here.
                    XRechnungKonverter.XType xType = XRechnungKonverter.XType.None;
                    if (XRechnungKonverter.CheckValidationResult(xmlFileName, validationFile, ref xType) == EInvoiceValues.ConvertResult.NotValid)
                    {
                        Result = EInvoiceValues.ConvertResult.NotValid;
                        File.Delete(validationFile);
                        // The report is renamed after the PDF: invoice.pdf gives
                        // invoice-report.html in ReportFolder. An existing file is deleted first
                        // because File.Move throws when the target exists.
                        string reportValidate = Path.Combine(ReportFolder, Path.GetFileNameWithoutExtension(FilePath) + "-report.html");
                        if (File.Exists(reportValidate))
                            File.Delete(reportValidate);
                        File.Move(report, reportValidate);
                        return;
                    }
                }

                ZUGFeRDWorker.ReportProgress(75);
                // The same stylesheet is used for both the ZUGFeRD and the XRechnung branch.
                string zugferdVersion = "cii-xr";
                // Example: C:\in\invoice.pdf with OutputFolder D:\out gives D:\out\invoice.stdxml,
                // overwriting any earlier output of the same name.
                string outputFile = Path.Combine(OutputFolder, Path.GetFileNameWithoutExtension(FilePath) + ".stdxml");

                RunJava("-cp saxon-he-12.5.jar net.sf.saxon.Transform -s:\"" + xmlFileName + "\"" +
                     " -xsl:xsl\\" + zugferdVersion + ".xsl -o:\"" + outputFile + "\"",
                     AppDomain.CurrentDomain.BaseDirectory + "\\converter");

                ZUGFeRDWorker.ReportProgress(90);

                // Result is set before reading the output; if a step throws, the catch sets it to
                // NotValid.
                Result = EInvoiceValues.ConvertResult.Ok;

                ResultValues = EInvoiceValues.ReadInvoiceStandardXML(outputFile);

                ZUGFeRDWorker.ReportProgress(100);
            }
            catch (Exception ex)
            {
                Logger.Error(ex, MethodBase.GetCurrentMethod().Name);
                Result = EInvoiceValues.ConvertResult.NotValid;
                ErrorOccurred?.Invoke(sender, new ExceptionEventArgs() { ErrorMethod = MethodBase.GetCurrentMethod().Name, ErrorException = ex });
            }
        }

        /// <summary>
        /// Merges the fields DoWork left behind into ResultValues, so subscribers get the status
        /// and attachment list in one object.
        /// </summary>
        private void ZUGFeRDWorker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            ResultValues.Result = Result;
            ResultValues.ZUGFeRDAttachments = Attachments;
            Completed?.Invoke(sender, ResultValues);
        }

        private void ZUGFeRDWorker_Progress(object sender, ProgressChangedEventArgs e)
        {
            ProgressChanged?.Invoke(sender, e);
        }


        /// <summary>
        /// Reports which invoice XML a PDF embeds. The first attachment whose lower-cased name
        /// matches one of the three known names decides. None is returned when nothing matches or
        /// the PDF cannot be loaded, since the error is only logged.
        /// </summary>
        public EInvoiceValues.ERechnungFormat CheckPDFForZUGFeRD(string FilePath)
        {
            EInvoiceValues.ERechnungFormat retValue = EInvoiceValues.ERechnungFormat.None;
            try
            {
                Logger.Debug("check for ZUGFeRD: " + FilePath);
                using (PdfLoadedDocument loadedDocument = new PdfLoadedDocument(FilePath))
                {
                    foreach (Syncfusion.Pdf.Interactive.PdfAttachment file in loadedDocument.Attachments??new Syncfusion.Pdf.Interactive.PdfAttachmentCollection())
                    {
                        Logger.Debug("PDF embedded file found: " + file.FileName);
                        if (file.FileName.ToLower() == "factur-x.xml")
                        {
                            Logger.Debug("ZUGFeRD Rechnung");
                            retValue = EInvoiceValues.ERechnungFormat.ZUGFeRD;
                            break;
                        }
                        if (file.FileName.ToLower() == "xrechnung.xml")
                        {
                            Logger.Debug("ZUGFeRD Rechnung mit XRechnung");
                            retValue = EInvoiceValues.ERechnungFormat.ZUGFeRD_XRechnung;
                            break;
                        }
                        if (file.FileName.ToLower() == "zugferd-invoice.xml")
                        {
                            Logger.Debug("ZUGFeRD altes Format");
                            retValue = EInvoiceValues.ERechnungFormat.ZUGFeRD_alteVersion;
                            break;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Logger.Error(ex, MethodBase.GetCurrentMethod().Name);
            }
            return retValue;
        }

        /// <summary>
        /// Unlike CheckPDFForZUGFeRD, this defaults to true. Only xrechnung.xml, found before
        /// factur-x.xml, gives false; zugferd-invoice.xml is not matched and keeps true.
        /// </summary>
        private bool CheckZUGFeRDOrXRechnung(string FilePath)
        {
            bool ZUGFeRD = true;
            try
            {
                using (PdfLoadedDocument loadedDocument = new PdfLoadedDocument(FilePath))
                {
                    foreach (Syncfusion.Pdf.Interactive.PdfAttachment file in loadedDocument.Attachments?? new Syncfusion.Pdf.Interactive.PdfAttachmentCollection())
                    {
                        if (file.FileName.ToLower() == "factur-x.xml")
                        {
                            Logger.Debug("Rechnung im ZUGFeRD-Format");
                            ZUGFeRD = true;
                            break;
                        }
                        if (file.FileName.ToLower() == "xrechnung.xml")
                        {
                            Logger.Debug("Rechnung im XRechnung-Format");
                            ZUGFeRD = false;
                            break;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Logger.Error(ex, MethodBase.GetCurrentMethod().Name);
            }
            return ZUGFeRD;
        }

        /// <summary>
        /// Writes every embedded file of the PDF into the temp folder, overwriting files of the
        /// same name, and returns the names written. On an exception it returns the names collected
        /// up to that point.
        /// </summary>
        private List<string> ExtractAttachments(string FilePath)
        {
            List<string> Attachments = new List<string>();
            try
            {
                using (PdfLoadedDocument loadedDocument = new PdfLoadedDocument(FilePath))
                {
                    foreach (Syncfusion.Pdf.Interactive.PdfAttachment file in loadedDocument.Attachments?? new Syncfusion.Pdf.Interactive.PdfAttachmentCollection())
                    {
                        {
                            string tempFolder = Path.GetFullPath(ERechnungKonverter.ZUGFerdKonverter.GetZugferdTempPath());
                            string targetPath = Path.GetFullPath(Path.Combine(tempFolder, file.FileName));
                            // Resolves the name against the temp folder and keeps it only if it
                            // stays inside. For a temp folder C:\T\Example_ZUGFeRD\, the name
                            // ..\a.xml resolves to C:\T\a.xml and is skipped. An empty name
                            // resolves to the folder itself and fails the length test.
                            if (!targetPath.StartsWith(tempFolder, StringComparison.OrdinalIgnoreCase) || targetPath.Length == tempFolder.Length)
                            {
                                Logger.Warn("PDF embedded file skipped, invalid file name: " + file.FileName);
                                continue;
                            }
                            Logger.Debug("PDF embedded file extracted: " + file.FileName);
                            // The name is added before the data is written, so a name whose write
                            // throws is still in the returned list.
                            Attachments.Add(file.FileName);
                            using (FileStream xmlFile = new FileStream(targetPath, FileMode.Create))
                            {
                                xmlFile.Write(file.Data, 0, file.Data.Length);
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Logger.Error(ex, MethodBase.GetCurrentMethod().Name);
            }
            return Attachments;
        }

        /// <summary>
        /// extrahiert die ZUGFeRD- bzw. XRechnung-Attachments aus dem PDF-Dokument
        /// </summary>
        /// <param name="FilePath"></param>
        /// <returns>die XML-Datei des eingebetteten Datenformats wird nicht zurückgegeben</returns>
        public List<string> ExtractattachmentsWithoutInvoiceXml(string FilePath)
        {
            // Also leaves all attachments, the invoice XML included, as files in the temp folder.
            List<string> Attachments = ExtractAttachments(FilePath);
            string XmlFile = "";
            foreach (string Attachment in Attachments)
            {
                if (Attachment.ToLower() == "factur-x.xml" || Attachment.ToLower() == "xrechnung.xml")
                {
                    XmlFile = Attachment;
                }
            }
            if (!string.IsNullOrEmpty(XmlFile))
            {
                Attachments.Remove(XmlFile);
            }
            return Attachments;
        }

        /// <summary>
        /// Validates a ZUGFeRD PDF with ZUV or Mustang and parses the tool's standard output as
        /// XML. Any summary status other than "valid" writes that XML to ErrorReportFolder as
        /// &lt;pdf name&gt;-report.html and gives NotValid. A throwing tool, output that is not
        /// XML, or any other exception also gives NotValid, without a report.
        /// </summary>
        public EInvoiceValues.ConvertResult CheckInvoiceWithScheme(string FilePath, string ErrorReportFolder, bool UseMustang)
        {
            EInvoiceValues.ConvertResult retValue;
            try
            {
                if (UseMustang == false)
                {
                    // RunJava throws on any standard-error text here, which the catch turns into
                    // NotValid.
                    string resultValidate = RunJava("-jar ZUV-0.9.0.jar --action validate -f \"" + FilePath + "\"",
                        AppDomain.CurrentDomain.BaseDirectory + "\\ZUGFeRD");
                    XDocument xDocValidate = XDocument.Parse(resultValidate);

                    Logger.Debug("------------------------------------------------------------------------------------------------");
                    Logger.Debug("Validation Result (ZUV) from " + FilePath + ":");
                    Logger.Debug(resultValidate);
                    Logger.Debug("------------------------------------------------------------------------------------------------");

                    // Checks the status attribute of each summary element under the root. Output
                    // with no summary element skips the loop and yields Ok.
                    foreach (string s in from c in xDocValidate.Root.Elements("summary").Attributes()
                                         where c.Name == "status"
                                         select c.Value)
                    {
                        if (s != "valid")
                        {
                            Logger.Info("ZUGFeRD not valid " + FilePath, MethodBase.GetCurrentMethod().Name);

                            // The saved content is the validator's XML output, written under an
                            // .html file name.
                            xDocValidate.Save(Path.Combine(ErrorReportFolder, Path.GetFileNameWithoutExtension(FilePath) + "-report.html"));
                            retValue = EInvoiceValues.ConvertResult.NotValid;
                            return retValue;
                        }
                    }
                }
                else
                {
                    // ContinueWithError is true here, so standard-error text is only logged and
                    // the parsed standard output alone decides the result.
                    string resultValidate = RunJava("-jar Mustang-CLI-2.15.1.jar --no-notices --action validate --source \"" + FilePath + "\" 2>null",
                    AppDomain.CurrentDomain.BaseDirectory + "\\ZUGFeRD", true);
                    XDocument xDocValidate = XDocument.Parse(resultValidate);

                    Logger.Debug("------------------------------------------------------------------------------------------------");
                    Logger.Debug("Validation Result (Mustang) from " + FilePath + ":");
                    Logger.Debug(resultValidate);
                    Logger.Debug("------------------------------------------------------------------------------------------------");

                    foreach (string s in from c in xDocValidate.Root.Elements("summary").Attributes()
                                         where c.Name == "status"
                                         select c.Value)
                    {
                        if (s != "valid")
                        {
                            Logger.Info("ZUGFeRD not valid " + FilePath, MethodBase.GetCurrentMethod().Name);
                            xDocValidate.Save(Path.Combine(ErrorReportFolder, Path.GetFileNameWithoutExtension(FilePath) + "-report.html"));
                            retValue = EInvoiceValues.ConvertResult.NotValid;
                            return retValue;
                        }
                    }
                }
                retValue = EInvoiceValues.ConvertResult.Ok;
            }
            catch (Exception ex)
            {
                Logger.Error(ex, MethodBase.GetCurrentMethod().Name);
                retValue = EInvoiceValues.ConvertResult.NotValid;
            }
            return retValue;

        }

        /// <summary>
        /// Returns a folder under the system temp path, creating it if absent. The trailing
        /// separator keeps the prefix test in ExtractAttachments from matching a sibling folder
        /// such as Example_ZUGFeRD2.
        /// </summary>
        public static string GetZugferdTempPath()
        {
            string path = Path.Combine(Path.GetTempPath(), "Example_ZUGFeRD\\");
            DirectoryInfo di = new DirectoryInfo(path);
            if (di.Exists == false)
                di.Create();
            return path;
        }
    }
}
