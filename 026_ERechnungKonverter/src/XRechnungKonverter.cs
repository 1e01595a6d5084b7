/*
 * Converts one e-invoice on a BackgroundWorker. KonvertierenStart stores the output and report
 * folders and starts DoWork with the file path. DoWork validates the invoice with a Java
 * validator, runs two Saxon transforms (invoice to standard XML, then standard XML to HTML) and
 * reads the standard XML into EInvoiceValues. Validation also sets XRechnungType, which picks the
 * XSL for the first transform. DoWork leaves its outcome in the shared Result field, which the
 * completion handler copies into the values before raising Completed.
 */
using System;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using System.Xml.Linq;

using NLog;
using System.ComponentModel;

namespace ERechnungKonverter
{
    public class XRechnungKonverter
    {

        public enum XType
        {
            None, UBL_Invoice, UBL_Creditnote, CII
        }

        private readonly static NLog.Logger Logger = LogManager.GetCurrentClassLogger();

        private BackgroundWorker XRechnungWorker;
        public event ProgressChangedEventHandler ProgressChanged;
        public event EventHandler<ExceptionEventArgs> ErrorOccurred;
        public event EventHandler<EInvoiceValues> Completed;
        /// <summary>
        /// Replaced on each start and again by the read in DoWork; this instance is what Completed
        /// hands out.
        /// </summary>
        private EInvoiceValues ResultValues = new EInvoiceValues();

        public XRechnungKonverter()
        {
            XRechnungWorker = new BackgroundWorker();
            XRechnungWorker.WorkerReportsProgress = true;
            XRechnungWorker.WorkerSupportsCancellation = true;
            XRechnungWorker.RunWorkerCompleted += XRechnungWorker_RunWorkerCompleted;
            XRechnungWorker.DoWork += XRechnungWorker_DoWork;
            XRechnungWorker.ProgressChanged += XRechnungWorker_Progress;
        }
        /// <summary>
        /// DoWork checks CancellationPending only once, right after validation, so a run already in
        /// the transforms still finishes them.
        /// </summary>
        public void StopAnalyse()
        {
            if (XRechnungWorker.IsBusy)
            {
                XRechnungWorker.CancelAsync();
                XRechnungWorker.Dispose();
            }
        }
        public bool? IsBusy { get { return XRechnungWorker?.IsBusy; } }

        private string OutputFolder;
        private string ReportFolder;
        /// <summary>
        /// Written by DoWork on the worker thread and read by the completion handler; NotValid
        /// covers both an invalid invoice and any exception.
        /// </summary>
        private EInvoiceValues.ConvertResult Result;
        private XType XRechnungType = XType.None;

        /// <summary>
        /// The file path travels as the worker argument, while both folders go into fields that
        /// DoWork reads, so they are set before RunWorkerAsync.
        /// </summary>
        public void KonvertierenStart(string FileName, string ResultFolder, string ErrorReportFolder)
        {
            try
            {
                // Throws while a run is still busy, before its values are replaced; that exception
                // is only logged here and no event is raised.
                if (XRechnungWorker.IsBusy)
                    throw new InvalidOperationException("Conversion already running");
                ResultValues = new EInvoiceValues();
                OutputFolder = ResultFolder;
                ReportFolder = ErrorReportFolder;

                XRechnungWorker.RunWorkerAsync(FileName);
            }
            catch (Exception ex)
            {
                Logger.Error(ex, MethodBase.GetCurrentMethod().Name);
            }
        }

        /// <summary>
        /// Runs java -version and parses its stderr output. It takes the third space-separated word
        /// of the first line, removes the quotes and keeps the first two dotted parts: java version
        /// "1.8.0_202" gives 1.8, openjdk version "17.0.2" gives 17.0, and both pass. A missing
        /// java or an unexpected format ends in the catch and returns false.
        /// </summary>
        public static bool CheckJavaVersion()
        {
            try
            {
                Process ps = new Process();
                ps.StartInfo.FileName = "java";
                ps.StartInfo.Arguments = " -version";
                ps.StartInfo.UseShellExecute = false;
                ps.StartInfo.RedirectStandardError = true;
                ps.StartInfo.CreateNoWindow = true;
                ps.Start();
                var Result = new StringBuilder();
                Result.Append(ps.StandardError.ReadToEnd());
                ps.WaitForExit();
                if (Result.Length == 0)
                    return false;

                Logger.Debug(Result.ToString(), MethodBase.GetCurrentMethod().Name);
                var s = Result.ToString().Split('\r')[0].Split(' ')[2].Replace("\"", "");
                var parts = s.Split('.');
                var version = parts.Length > 1 ? parts[0] + "." + parts[1] : parts[0];
                var dVer = double.Parse(version, CultureInfo.InvariantCulture);
                if (dVer >= 1.8)
                    return true;
                else
                    return false;
            }
            catch (Exception ex)
            {
                Logger.Error(ex, MethodBase.GetCurrentMethod().Name);
                return false;
            }
        }

        /// <summary>
        /// Starts java in workingDir, so relative jar and XSL paths in args resolve there, and
        /// returns stdout. Success depends only on stderr being empty: any stderr text, even a
        /// warning, is logged and thrown, and DoWork turns that into NotValid.
        /// </summary>
        private string RunJava(string args, string workingDir)
        {
            var Result = new StringBuilder();

            var ps = new System.Diagnostics.Process();
            ps.StartInfo.FileName = "java";
            ps.StartInfo.WorkingDirectory = workingDir;
            ps.StartInfo.Arguments = args;
            ps.StartInfo.UseShellExecute = false;
            ps.StartInfo.RedirectStandardOutput = true;
            ps.StartInfo.RedirectStandardError = true;
            ps.StartInfo.CreateNoWindow = true;
            ps.Start();
            // Stderr is read in the background while stdout is read to the end, so neither pipe
            // can fill up and stall the tool.
            var ErrorTask = ps.StandardError.ReadToEndAsync();
            Result.Append(ps.StandardOutput.ReadToEnd());
            var ResultError = new StringBuilder();
            ResultError.Append(ErrorTask.Result);
            ps.WaitForExit();

            if (ResultError.Length > 0)
            {
                Logger.Error(ResultError.ToString(), MethodBase.GetCurrentMethod().Name);
                throw new Exception(ResultError.ToString());
            }

            return Result.ToString();
        }

        /// <summary>
        /// Runs on a thread-pool thread, so ErrorOccurred fires on that thread; Completed still
        /// follows through RunWorkerCompleted in every case.
        /// </summary>
        private void XRechnungWorker_DoWork(object sender, DoWorkEventArgs e)
        {
            try
            {
                XRechnungWorker.ReportProgress(10);
                string FilePath = e.Argument.ToString();
                // Both outputs take the input's base name, e.g. R1.xml gives R1.stdxml and R1.html
                // in OutputFolder.
                var stdxmlFile = Path.Combine(OutputFolder, Path.GetFileNameWithoutExtension(FilePath) + ".stdxml");
                var htmlFile = Path.Combine(OutputFolder, Path.GetFileNameWithoutExtension(FilePath) + ".html");

                Result = CheckInvoiceWithScheme(FilePath);

                // An invalid invoice ends the run without ErrorOccurred, and Completed then
                // reports NotValid with an empty values object.
                if (Result == EInvoiceValues.ConvertResult.NotValid)
                    return;

                XRechnungWorker.ReportProgress(25);
                if (XRechnungWorker.CancellationPending)
                    return;

                

                var XSLFile = "";
                switch (XRechnungType)
                {
                    case XType.CII:
                        XSLFile = "cii-xr";
                        break;

                    case XType.UBL_Creditnote:
                        XSLFile = "ubl-creditnote-xr";
                        break;

                    case XType.UBL_Invoice:
                        XSLFile = "ubl-invoice-xr";
                        break;
                }
                // The second transform reads the stdxml written here, so the two calls must stay
                // in this order.
                RunJava("-cp saxon-he-12.5.jar net.sf.saxon.Transform -s:\"" + FilePath + "\" -xsl:xsl\\" + XSLFile + ".xsl -o:\"" + stdxmlFile + "\"", AppDomain.CurrentDomain.BaseDirectory + "\\converter");

                XRechnungWorker.ReportProgress(50);

                RunJava("-cp saxon-he-12.5.jar net.sf.saxon.Transform -s:\"" + stdxmlFile + "\" -xsl:xsl\\codex_xrechnung-html.xsl -o:\"" + htmlFile + "\"", AppDomain.CurrentDomain.BaseDirectory + "\\converter");

                XRechnungWorker.ReportProgress(75);

                // Set before the read, so the run counts as Ok even if the read flags NotValid,
                // because the completion handler copies this value over.
                Result = EInvoiceValues.ConvertResult.Ok;

                ResultValues = EInvoiceValues.ReadInvoiceStandardXML(stdxmlFile);


               

                XRechnungWorker.ReportProgress(100);
            }
            catch (Exception ex)
            {
                Logger.Error(ex, MethodBase.GetCurrentMethod().Name);
                // Catches failures from validation, either transform or the read; ErrorOccurred is
                // raised before the worker completes.
                Result = EInvoiceValues.ConvertResult.NotValid;
                ErrorOccurred?.Invoke(sender, new ExceptionEventArgs() { ErrorMethod = MethodBase.GetCurrentMethod().Name, ErrorException = ex });

            }
        }

        private void XRechnungWorker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            // Runs after DoWork returns, so Result is final here.
            ResultValues.Result = Result;

            Completed?.Invoke(sender, ResultValues);
        }
        /// <summary>
        /// Forwards the worker's 10, 25, 50, 75 and 100 unchanged; BackgroundWorker raises it
        /// through the starting thread's synchronization context when there is one.
        /// </summary>
        private void XRechnungWorker_Progress(object sender, ProgressChangedEventArgs e)
        {
            ProgressChanged?.Invoke(sender, e);
        }

        /// <summary>
        /// Runs the validator with reports written to ReportFolder. Afterwards it keeps only the
        /// HTML report of an invalid invoice and deletes both reports of a valid one.
        /// </summary>
        private EInvoiceValues.ConvertResult CheckInvoiceWithScheme(string FilePath)
        {
            var InvoiceName = Path.GetFileNameWithoutExtension(FilePath);
            // Report files are looked up with each space as %20, e.g. "Rechnung 1.xml" gives
            // "Rechnung%201-report.xml".
            InvoiceName = InvoiceName.Replace(" ", "%20");
            var ReportHtmlFile = Path.Combine(ReportFolder, InvoiceName + "-report.html");
            var ReportXMLFile = Path.Combine(ReportFolder, InvoiceName + "-report.xml");
            RunJava("-jar validationtool-1.5.0-standalone.jar -r \"" + AppDomain.CurrentDomain.BaseDirectory + "\\validator\" -s " +
                "scenarios.xml -h \"" + FilePath + "\" -o \"" + ReportFolder + "\"", AppDomain.CurrentDomain.BaseDirectory + "\\validator");



            // Also sets XRechnungType through the ref argument.
            if (CheckValidationResult(FilePath, ReportXMLFile, ref XRechnungType) == EInvoiceValues.ConvertResult.NotValid)
            {
                File.Delete(ReportXMLFile);
                // Only when the name had spaces: the kept HTML report is renamed to the plain
                // name, e.g. "Rechnung 1-report.html". An older file with that name is replaced.
                if (InvoiceName != Path.GetFileNameWithoutExtension(FilePath))
                {
                    var RenameHtmlFile = Path.Combine(ReportFolder, Path.GetFileNameWithoutExtension(FilePath) + "-report.html");

                    if (File.Exists(RenameHtmlFile))
                        File.Delete(RenameHtmlFile);

                    File.Move(ReportHtmlFile, RenameHtmlFile);
                }

                return EInvoiceValues.ConvertResult.NotValid;
            }



            File.Delete(ReportHtmlFile);
            File.Delete(ReportXMLFile);
            return EInvoiceValues.ConvertResult.Ok;


        }

        /// <summary>
        /// Checkt die Xrechnung auf Fehler und liefer XType Form der Rechnung zurück
        /// </summary>
        /// <param name="InvoiceFileName"></param>
        /// <param name="ValidationReportFileNameXML"></param>
        /// <returns>NotValid -> Invoice not Valid</returns>
        public static EInvoiceValues.ConvertResult CheckValidationResult(string InvoiceFileName, string ValidationReportFileNameXML, ref XType InvoiceType)
        {
            // Loading fails if the report is missing, and that exception reaches DoWork and ends
            // the run as NotValid.
            var doc = XDocument.Load(ValidationReportFileNameXML);

            Logger.Debug("------------------------------------------------------------------------------------------------");
            Logger.Debug("Validation Result (Kosit) from " + InvoiceFileName + ":");
            Logger.Debug(doc.ToString());
            Logger.Debug("------------------------------------------------------------------------------------------------");


            XNamespace n = @"http://www.xoev.de/de/validator/varl/1";
            XNamespace nss = @"http://www.xoev.de/de/validator/framework/1/scenarios";

            if (doc.Root.Elements(n + "noScenarioMatched").FirstOrDefault() != null)
            {
                Logger.Info("XRechnung not valid, no scenario matched " + InvoiceFileName, MethodBase.GetCurrentMethod().Name);
                return EInvoiceValues.ConvertResult.NotValid;
            }

            // A reject child anywhere in the first assessment makes the invoice invalid, whatever
            // the other children say.
            var ass = doc.Root.Elements(n + "assessment").FirstOrDefault().Elements().Select(c => c.Name.LocalName);

            foreach (var s in ass)
            {
                if (s == "reject")
                {
                    Logger.Info("XRechnung not valid, rejected " + InvoiceFileName, MethodBase.GetCurrentMethod().Name);
                    return EInvoiceValues.ConvertResult.NotValid;
                }
            }

            // Scenario names containing UBL and Creditnote give UBL_Creditnote, UBL alone gives
            // UBL_Invoice, and anything else gives CII. With several matches the last one wins.
            var ScenarioMatched = doc.Root.Elements(n + "scenarioMatched").FirstOrDefault().Elements(nss + "scenario")?.Select(c => c.Element(nss + "name").Value);

            foreach (var x in ScenarioMatched)
            {
                if (x.Contains("UBL"))
                {
                    if (x.Contains("Creditnote"))
                        InvoiceType = XType.UBL_Creditnote;
                    else
                        InvoiceType = XType.UBL_Invoice;
                }
                else
                    InvoiceType = XType.CII;
            }


            return EInvoiceValues.ConvertResult.Ok;
        }


    }
}
