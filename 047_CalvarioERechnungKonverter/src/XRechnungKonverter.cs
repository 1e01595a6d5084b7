/*
 * Runs the XRechnung pipeline on a BackgroundWorker. It validates an XML invoice with an external
 * Java validation tool, transforms it with Saxon into an intermediate .stdxml file, renders that
 * into HTML, and optionally parses the intermediate file into EInvoiceValues. KonvertierenStart
 * and CreateHTML queue the same work and differ only in the parse step. Progress and the final
 * KonverterResult are relayed through the ProgressChanged and Completed events. Java runs as child
 * processes with working directories under AppDataPath.Value, and KonverterSettings supplies the
 * report and output folders.
 */
using Microsoft.Extensions.Logging;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using System.Threading.Tasks;
using System.Xml.Linq;

namespace Calvario.ERechnungKonverter
{
    /// <summary>
    /// OutputFolder receives the .stdxml and .html files, and ReportFolder receives the validator
    /// reports. Both must be set before a run because paths are combined from them.
    /// </summary>
    public class KonverterSettings
    {
        public String OutputFolder { get; set; }
        public String ReportFolder { get; set; }
    }

    /// <summary>
    /// Outcome of one run, built inside DoWork and handed to Completed. OutputFiles lists only the
    /// files whose transform step returned. InvoiceValues stays null unless the parse step ran.
    /// ErrorException is set only when ConvertResult is Error.
    /// </summary>
    public class KonverterResult
    {
        /// <summary>
        /// Input file
        /// </summary>
        public String InputFile { get; set; }
        public ConvertResult ConvertResult { get; set; }
        /// <summary>
        /// Output Files
        /// </summary>
        public List<String> OutputFiles { get; set; } = new List<String>();
        public EInvoiceValues InvoiceValues { get; set; }
        public XRechnungType InvoiceType { get; set; }
        public Exception ErrorException { get; set; }
    }

    /// <summary>
    /// XRechnung (Validate, convert)
    /// </summary>
    public class XRechnungKonverter
    {
        private readonly ILogger Logger;
        private readonly InvoiceStandardXMLParser InvoiceParser;
        // Non window form thread access
        private BackgroundWorker XRechnungWorker;

        public KonverterSettings Settings { get; set; }

        public event ProgressChangedEventHandler ProgressChanged;
        public event EventHandler<KonverterResult> Completed;

        /// <summary>
        /// Wires the worker's three events once; the same worker instance serves every later run.
        /// </summary>
        public XRechnungKonverter(ILogger logger, KonverterSettings settings)
        {
            Logger = logger;
            Settings = settings;
            InvoiceParser = new InvoiceStandardXMLParser(logger);
            XRechnungWorker = new BackgroundWorker();
            XRechnungWorker.WorkerReportsProgress = true;
            XRechnungWorker.WorkerSupportsCancellation = true;
            XRechnungWorker.RunWorkerCompleted += XRechnungWorker_RunWorkerCompleted;
            XRechnungWorker.DoWork += XRechnungWorker_DoWork;
            XRechnungWorker.ProgressChanged += XRechnungWorker_Progress;
        }

        /// <summary>
        /// Requests cancellation and then disposes the worker. DoWork observes cancellation only at
        /// its single check after validation, so a running Java step is not interrupted.
        /// </summary>
        public void StopAnalyse()
        {
            if (XRechnungWorker.IsBusy)
            {
                XRechnungWorker.CancelAsync();
                XRechnungWorker.Dispose();
            }
        }

        /// <summary>
        /// Null only if the worker field is null; otherwise it reports whether a run is in
        /// progress.
        /// </summary>
        public bool? IsBusy => XRechnungWorker?.IsBusy;


        /// <summary>
        /// Starts converting
        /// </summary>
        /// <param name="fileName"></param>
        public void KonvertierenStart(String fileName)
        {
            try
            {
                // DoWork unpacks this array by position: index 0 is the input path, and index 1
                // selects whether the intermediate XML is parsed into InvoiceValues.
                var args = new Object[] { fileName, true };
                XRechnungWorker.RunWorkerAsync( args );
            }
            catch( Exception ex )
            {
                // RunWorkerAsync throws while a run is busy. That is only logged here, so the
                // request is dropped and no Completed event follows for it.
                Logger.LogError( ex , MethodBase.GetCurrentMethod().Name );
            }
        }

        public void CreateHTML( String fileName )
        {
            try
            {
                // False skips the parse step, so Completed reports InvoiceValues as null and
                // progress stops at 75.
                var args = new Object[] { fileName, false };
                XRechnungWorker.RunWorkerAsync( args );
            }
            catch( Exception ex )
            {
                Logger.LogError( ex , MethodBase.GetCurrentMethod().Name );
            }
        }

        /// <summary>
        /// Returns true only for a Java runtime of major version 11 or later. java -version writes
        /// to standard error, so the third space-separated word of its first line is taken, quotes
        /// removed, and cut to its first two dot parts. Example: openjdk version "17.0.2" gives
        /// 17.0, so true; java version "1.8.0_301" gives 1.8, so false. A missing java executable
        /// or unexpected output is caught and yields false.
        /// </summary>
        public Boolean CheckJavaVersion()
        {
            try
            {
                Process p = new Process();
                p.StartInfo.FileName = "java";
                p.StartInfo.Arguments = " -version";
                p.StartInfo.UseShellExecute = false;
                p.StartInfo.RedirectStandardError = true;
                p.StartInfo.CreateNoWindow = true; 
                p.Start();
                StringBuilder sb = new StringBuilder();
                sb.Append(p.StandardError.ReadToEnd());
                p.WaitForExit();

                if (sb.Length>0)
                {
                    Logger.LogDebug(sb.ToString(), MethodBase.GetCurrentMethod().Name);
                    String versionText = sb.ToString().Split('\r')[0].Split(' ')[2].Replace("\"", "");
                    String[] parts = versionText.Split('.');
                    double version = double.Parse(parts.Length > 1 ? parts[0] + "." + parts[1] : parts[0], System.Globalization.CultureInfo.InvariantCulture);
                    if (version >= 11)
                    {
                        return true;
                    }
                }
            }
            catch (Exception ex)
            {
                Logger.LogError(ex, MethodBase.GetCurrentMethod().Name);
            }
            return false;
        }

        /// <summary>
        /// Runs java with the given arguments and working directory and returns its standard
        /// output. Both streams are read concurrently before waiting for exit, so a full pipe on
        /// either side cannot stall the child. Any text on standard error counts as failure and is
        /// thrown; the exit code is not inspected.
        /// </summary>
        private async Task<String> RunJava( string args, string workingDir )
        {
            var process = new Process();
            process.StartInfo.FileName = "java";
            process.StartInfo.WorkingDirectory = workingDir;
            process.StartInfo.Arguments = args;

            process.StartInfo.UseShellExecute = false;
            process.StartInfo.RedirectStandardOutput = true;
            process.StartInfo.RedirectStandardError = true;
            process.StartInfo.CreateNoWindow = true;
            process.Start();

            var outputTask = process.StandardOutput.ReadToEndAsync();
            var errorTask = process.StandardError.ReadToEndAsync();
            await Task.WhenAll(outputTask, errorTask);
            process.WaitForExit();

            if (errorTask.Result.Length > 0)
            {
                Logger.LogError(errorTask.Result.ToString(), MethodBase.GetCurrentMethod().Name);
                throw new Exception(errorTask.Result.ToString());
            }
            return outputTask.Result;
        }


        /// <summary>
        /// Convert File
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void XRechnungWorker_DoWork(object sender, DoWorkEventArgs e)
        {
            // Runs on the worker thread and reports progress 10, 25, 50, 75 and 100 with the input
            // path as user state. Every exit path, including the early returns, hands the result
            // to e.Result through the finally block.
            var returnValues = new KonverterResult();

            try
            {
                var args = (object[])e.Argument;

                returnValues.InputFile = (String)args[0];
                bool readStandardXML = (bool)args[1];

                // Check ERechnung type (CII or UBL) & validate
                XRechnungWorker.ReportProgress( 10, returnValues.InputFile );
                XRechnungType invoicetype;
                // A false result ends the run as NotValid before any transform, but InvoiceType is
                // still recorded.
                bool scan = CheckInvoiceWithScheme( returnValues.InputFile, out invoicetype );
                returnValues.InvoiceType = invoicetype;
                if( !scan )
                {
                    returnValues.ConvertResult = ConvertResult.NotValid;
                    Logger.LogInformation( "Invoice not valid " + returnValues.InputFile , MethodBase.GetCurrentMethod().Name );
                    return;
                }

                XRechnungWorker.ReportProgress( 25, returnValues.InputFile );

                // Create StandardXML from XRechnung xml
                if (XRechnungWorker.CancellationPending)
                {
                    returnValues.ConvertResult = ConvertResult.Cancelled;
                    return;
                }

                // Maps each of the three validated syntaxes to the file stem of its Saxon
                // stylesheet in the xsl folder.
                String femuri = "";
                switch (returnValues.InvoiceType)
                {
                    case XRechnungType.CII:
                        femuri = "cii-xr";
                        break;
                    case XRechnungType.UBL_Creditnote:
                        femuri = "ubl-creditnote-xr";
                        break;
                    case XRechnungType.UBL_Invoice:
                        femuri = "ubl-invoice-xr";
                        break;
                }

                // Output names reuse only the input's base name, so inputs with the same name from
                // different folders overwrite each other's .stdxml and .html.
                var standardInvoice = Path.Combine(Settings.OutputFolder, Path.GetFileNameWithoutExtension( returnValues.InputFile ) + ".stdxml");
                // Blocking on .Result keeps the steps in order on the worker thread, and a failed
                // transform surfaces as an AggregateException caught below. The jar and xsl paths
                // are relative and resolve against the converter working directory.
                var jres = RunJava("-cp saxon-he-12.5.jar net.sf.saxon.Transform -s:\"" + returnValues.InputFile
                    + "\" -xsl:" + Path.Combine("xsl", femuri + ".xsl") + " -o:\"" + standardInvoice + "\"", AppDataPath.Value + "\\converter").Result;
                // Each file is added only after its transform returns, so a failure leaves
                // OutputFiles listing just the completed steps.
                returnValues.OutputFiles.Add(standardInvoice);
                XRechnungWorker.ReportProgress(50, returnValues.InputFile);

                // Create HTML from StandardXML
                var HtmlFile = Path.Combine(Settings.OutputFolder, Path.GetFileNameWithoutExtension(returnValues.InputFile) + ".html");
                jres = RunJava("-cp saxon-he-12.5.jar net.sf.saxon.Transform -s:\"" + standardInvoice +
                               "\" -xsl:" + Path.Combine("xsl", "calvario_xrechnung-html.xsl") + " -o:\"" + HtmlFile + "\"", AppDataPath.Value + "\\converter").Result;
                returnValues.OutputFiles.Add(HtmlFile);
                XRechnungWorker.ReportProgress(75, returnValues.InputFile);

                // Read Data from StandardXML
                if (readStandardXML)
                {
                    returnValues.InvoiceValues = InvoiceParser.ReadInvoiceStandardXML(standardInvoice);
                    XRechnungWorker.ReportProgress(100, returnValues.InputFile);
                }

                returnValues.ConvertResult = ConvertResult.Ok;
            }
            catch( Exception ex )
            {
                returnValues.ConvertResult = ConvertResult.Error;
                returnValues.ErrorException = ex;
                Logger.LogError( ex , MethodBase.GetCurrentMethod().Name );
            }
            finally
            {
                e.Result = returnValues;
            }
        }

        /// <summary>
        /// BackgroundWorker raises this on the thread that started the run when that thread has a
        /// synchronization context, such as a Windows Forms UI thread.
        /// </summary>
        private void XRechnungWorker_RunWorkerCompleted( object sender , RunWorkerCompletedEventArgs e )
        {
            var returnValues = (KonverterResult)e.Result;
            Completed?.Invoke( this , returnValues );
        }

        private void XRechnungWorker_Progress( object sender , ProgressChangedEventArgs e )
        {
            ProgressChanged?.Invoke( this , e );
        }

        /// <summary>
        /// Runs the validator on one file, writes its reports into ReportFolder, then judges the
        /// XML report. Report names are expected as name-report.html and name-report.xml, with
        /// spaces written as %20. On success both reports are deleted. On failure only the HTML
        /// report is kept, and a spaced name is moved to its unescaped form, replacing any existing
        /// file: "Rechnung 1.xml" leaves "Rechnung 1-report.html".
        /// </summary>
        private bool CheckInvoiceWithScheme(string FilePath, out XRechnungType invoiceType)
        {
            String fileNameWithoutExtension = Path.GetFileNameWithoutExtension(FilePath);
            fileNameWithoutExtension = fileNameWithoutExtension.Replace(" ", "%20");

            String htmlreport = Path.Combine(Settings.ReportFolder, fileNameWithoutExtension + "-report.html");
            String xmlreport = Path.Combine(Settings.ReportFolder, fileNameWithoutExtension + "-report.xml");
            // Any standard-error output from the validator throws here, before a report is read,
            // and DoWork records it as Error rather than NotValid.
            var ret_validator = RunJava("-jar validationtool-1.5.0-standalone.jar " +
                                        "-r \"" + AppDataPath.Value + "\\validator\" " +
                                        "-s scenarios.xml " +
                                        "-h \"" + FilePath + "\" " +
                                        "-o \"" + Settings.ReportFolder + "\"", AppDataPath.Value + "\\validator").Result;

            if (!CheckValidationResult(FilePath, xmlreport, out invoiceType))
            {
                // XMLReport löschen
                File.Delete(xmlreport);
                if (fileNameWithoutExtension != Path.GetFileNameWithoutExtension(FilePath))
                {
                    String xmlreportbackup = Path.Combine(Settings.ReportFolder,
                        Path.GetFileNameWithoutExtension(FilePath) + "-report.html");
                    // Vorhandenen HTML-Report löschen
                    if (File.Exists(xmlreportbackup))
                        File.Delete(xmlreportbackup);
                    // HTML-Report umbenennen
                    File.Move(htmlreport, xmlreportbackup);
                }
                return false;
            }

            // Alle Files löschen
            File.Delete(htmlreport);
            File.Delete(xmlreport);

            return true;
        }

        /// <summary>
        /// Check Validationresult, place scenario name into result
        /// </summary>
        /// <param name="invoiceFileName"></param>
        /// <param name="validationReportFileNameXML"></param>
        /// <returns></returns>
        public bool CheckValidationResult(String invoiceFileName, String validationReportFileNameXML, out XRechnungType invoiceType )
        {
            // Left as None on every false return.
            invoiceType = XRechnungType.None;

            // The report must exist, or XDocument.Load throws. No caller in this class catches
            // that before DoWork.
            XDocument doc = XDocument.Load( validationReportFileNameXML );
            Logger.LogDebug( "------------------------------------------------------------------------------------------------" );
            Logger.LogDebug( "Validation Result (Kosit) from " + invoiceFileName + ":" );
            Logger.LogDebug( doc.ToString() );
            Logger.LogDebug( "------------------------------------------------------------------------------------------------" );

            XNamespace ns;

            XNamespace nsv = "http://www.xoev.de/de/validator/varl/1";
            ns = "http://www.xoev.de/de/validator/framework/1/scenarios";

            if ( doc.Root.Elements(nsv + "noScenarioMatched").FirstOrDefault() != null)
            {
                Logger.LogInformation("XRechnung not valid, no scenario matched " + invoiceFileName, MethodBase.GetCurrentMethod().Name);
                return false;
            }

            // Collects the local names of the assessment's child elements; any one named reject
            // fails the invoice.
            var resulttoken = doc.Root.Elements(nsv + "assessment").FirstOrDefault()?.Elements().Select(xml => xml.Name.LocalName).ToList();
            foreach (string result in resulttoken)
            {
                if( result == "reject" )
                {
                    Logger.LogInformation("XRechnung not valid, rejected " + invoiceFileName, MethodBase.GetCurrentMethod().Name);
                    return false;
                }
            }

            // Scenario names decide the syntax: a name with UBL and Creditnote gives
            // UBL_Creditnote, UBL alone gives UBL_Invoice, and anything else gives CII. With
            // several matched scenarios, the last one wins.
            var scenario = doc.Root.Elements(nsv + "scenarioMatched").FirstOrDefault()?.Elements(ns + "scenario").Select( n => n.Element( ns + "name" ).Value).ToList();
            foreach (String sc in scenario)
            {
                if (sc.Contains("UBL"))
                {
                    if (sc.Contains("Creditnote"))
                    {
                        invoiceType = XRechnungType.UBL_Creditnote;
                    }
                    else
                    {
                        invoiceType = XRechnungType.UBL_Invoice;
                    }
                }
                else
                {
                    invoiceType = XRechnungType.CII;
                }
            }

            return true;
        }
    }
}
