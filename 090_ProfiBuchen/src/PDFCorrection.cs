using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.IO;
using System.Reflection;
using System.Text.RegularExpressions;
using Aspose.Pdf;
using Aspose.Pdf.Facades;
using Aspose.Pdf.Operators;
using Aspose.Pdf.Text;
using NLog;
using Syncfusion.OCRProcessor;
using Syncfusion.Pdf;
using Syncfusion.Pdf.Graphics;
using Syncfusion.Pdf.Parsing;
using Syncfusion.PdfToImageConverter;
using Image = System.Drawing.Image;
using Matrix = System.Drawing.Drawing2D.Matrix;

namespace ProfiBuchen
{
    /// <summary>
    /// Kümmert sich um die Fehler der vom Lieferanten erstellten PDFs. 
    /// Versucht sie zu korrigieren, wo es notwenig ist.
    /// </summary>
    /// Zuerst wird geprüft, ob es sich um eine gültige PDF-Datei handelt.
    /// Falls ein Fehler aufgetreten ist, wird versucht, die PDF 
    /// Datei zu reparieren. 
    /// 
    /// Fehler in PDF Dateien können bestehen, wenn ein Problem (wie z.B: ein beschädigter bzw. ein Nicht verfügbarer 
    /// Zeichensatz in den PDF-Metadaten) in den Metadaten vorkommt. Beim reparieren wird versucht,
    /// dieses Problem zu beheben, in dem die Metadaten weggeschnitten bzw. gelöscht werden.
    ///
    /// Ist das PDF nach dem Reparieren immer noch defekt, wird es aus Bildern der Seiten neu erstellt.
    /// Darüber hinaus wird geprüft, ob das PDF eine Auflösung von mindestens 280 DPI hat.
    /// Enthält die erste Seite keinen verwertbaren Text, wird OCR durchgeführt.
    /// 
    internal class PDFCorrection
    {
        #region Private Fields

        /// <summary>
        /// Checks and repairs supplier invoice PDFs in this order: readability, removing metadata,
        /// rebuilding from page images, resolution of the first page, then OCR of the first page.
        /// </summary>
        private static readonly Logger Logger = LogManager.GetCurrentClassLogger();
        /// <summary>
        /// All three callbacks may be null; the invokes below then do nothing.
        /// </summary>
        private readonly Action<bool> _showHideCorrectionMessage;
        private readonly Action<bool> _showHideResolutionMessage;
        private readonly Action _progressNextStep;
        private readonly string _appPath;

        /// <summary>
        /// Anzeigen der Auflösungs-Meldung
        /// </summary>
        private bool ShowResolutionMessage
        {
            set { _showHideResolutionMessage?.Invoke(value); }
        }

        /// <summary>
        /// Anzeigen des Korrektur-Fensters
        /// </summary>
        private bool ShowMessageWhileCorrection
        {
            set { _showHideCorrectionMessage?.Invoke(value); }
        }

        /// <summary>
        /// Fortschrittsbalken weiterschalten
        /// </summary>
        private void ProgressNextStep()
        {
            _progressNextStep?.Invoke();
        }

        #endregion Private Fields

        #region Public Constructors

        public PDFCorrection(Action<bool> showHideCorrectionMessage, Action<bool> showHideResolutionMessage, Action progressNextStep) : this(showHideCorrectionMessage, showHideResolutionMessage, progressNextStep, "")
        { }

        /// <summary>
        /// An empty appPath makes OCR look for its files next to the executing assembly.
        /// </summary>
        public PDFCorrection(Action<bool> showHideCorrectionMessage, Action<bool> showHideResolutionMessage, Action progressNextStep, string appPath)
        {
            _showHideCorrectionMessage = showHideCorrectionMessage;
            _showHideResolutionMessage = showHideResolutionMessage;
            _progressNextStep = progressNextStep;
            _appPath = appPath;
        }

        #endregion Public Constructors

        #region Public Methods

        /// <summary>
        /// Startet die PDF-Korrektur.
        /// </summary>
        /// <param name="str">Zu korrigierender PDF-Stream</param>
        /// <returns>Korrigierter Stream, muss von der Methode zurückgegeben werden, da die Objekt-Referenz neu gesetzt wurde.</returns>
        public Stream CheckPDF(Stream str, int recognizerLevel, out bool pdfok)
        {
            try
            {
                // Erkennungsstufe 3 ist die höchste Stufe, 
                //bei dieser wird das PDF immer aus Bildern neu erstellt.
                if (recognizerLevel == 3)
                {
                    ShowMessageWhileCorrection = true;
                    CreatePDFNewFromImages(ref str);

                    // The readability check can throw; that counts as unreadable instead of
                    // aborting the correction.
                    try
                    { pdfok = CheckIfPdfCanBeProcessed(str); }
                    catch (Exception) { pdfok = false; }   // Exception absicht abfangen

                    if (!pdfok) Logger.Error("PDF could not be proccessed");

                    ProgressNextStep();
                }
                else
                {
                    //prüfen ob die PDF überhaupt gelesen werden kann   
                    try
                    { pdfok = CheckIfPdfCanBeProcessed(str); }
                    catch (Exception) { pdfok = false; }   // Exception absicht abfangen

                    if (!pdfok)
                    {
                        Logger.Debug("Remove metadata from pdf");
                        // A repair step that fails leaves the stream unchanged, so the check after
                        // it sees the same data.
                        RemoveMetadata(ref str);
                        try
                        { pdfok = CheckIfPdfCanBeProcessed(str); }
                        catch (Exception) { pdfok = false; }   // Exception absicht abfangen

                        if (!pdfok)
                        {
                            Logger.Debug("Create pdf new from images");
                            ShowMessageWhileCorrection = true;
                            CreatePDFNewFromImages(ref str);
                        }
                        // Checked again here whether or not the image rebuild ran, so pdfok
                        // reflects the latest stream.
                        try
                        { pdfok = CheckIfPdfCanBeProcessed(str); }
                        catch (Exception) { pdfok = false; }   // Exception absicht abfangen

                        if (!pdfok) Logger.Error("PDF could not be proccessed");
                    }
                    ProgressNextStep();
                }

                //prüfen, ob die Auflösung min. 280 DPI ist
                if (pdfok)
                    CheckPDFResolution(str);

                if (pdfok)
                {
                    pdfok = CheckPDFForOCR(str);
                    if (!pdfok)
                    {
                        Logger.Debug("OCR needed");
                        ShowMessageWhileCorrection = true;
                        OCR(ref str, _appPath);
                    }

                    // Checked again without checking first whether OCR ran; when the text was
                    // already enough, the result is the same true.
                    pdfok = CheckPDFForOCR(str);
                    if (!pdfok) Logger.Error("OCR without success");
                }
                ProgressNextStep();
            }
            catch (Exception ex)
            {
                pdfok = false;
                Logger.Error(ex, MethodInfo.GetCurrentMethod().Name);
            }
            ShowMessageWhileCorrection = false;
            return str;
        }

        /// <summary>
        /// Prüft ob das PDF min. die vorgegebenen Std-Werte hat. 
        /// WENN NICHT: löst eine Message aus, welche von der Methode die sie aufruft
        /// interpretiert wird.
        /// </summary>
        /// <param name="pdfStream"></param>
        private void CheckPDFResolution(Stream pdfStream)
        {
            using (var document = new Document(pdfStream))
            {
                // PDF user space has 72 units per inch, so pixels * 72 / drawn size gives DPI.
                int resDPI = 72;
                var stack = new Stack();
                var grafic = new ArrayList(document.Pages[1].Resources.Images.Names);
                // Starts from the identity matrix; q pushes a copy and Q pops it, mirroring PDF
                // graphics-state nesting.
                stack.Push(new Matrix(1, 0, 0, 1, 0, 0));

                foreach (var op in document.Pages[1].Contents)
                {
                    var pdfOpOpen = op as GSave;
                    var pdfOpClose = op as GRestore;
                    var pdfcm = op as ConcatenateMatrix;
                    var dgrafic = op as Do;

                    if (pdfOpOpen != null)
                    {
                        stack.Push(((Matrix)stack.Peek()).Clone());
                    }
                    else if (pdfOpClose != null)
                    {
                        stack.Pop();
                    }
                    else if (pdfcm != null)
                    {
                        var m = new Matrix((Single)pdfcm.Matrix.A, (Single)pdfcm.Matrix.B, (Single)pdfcm.Matrix.C, (Single)pdfcm.Matrix.D, (Single)pdfcm.Matrix.E, (Single)pdfcm.Matrix.F);
                        ((Matrix)stack.Peek()).Multiply(m);
                    }
                    else if (dgrafic != null && grafic.Contains(dgrafic.Name))
                    {
                        var m = (Matrix)stack.Peek();
                        var image = document.Pages[1].Resources.Images[dgrafic.Name];
                        // The lengths of the matrix column vectors give the drawn width and height
                        // in points, and these stay correct under rotation.
                        var x = Math.Sqrt(Math.Pow((double)m.Elements[0], 2) + Math.Pow((double)m.Elements[1], 2));
                        var y = Math.Sqrt(Math.Pow((double)m.Elements[2], 2) + Math.Pow((double)m.Elements[3], 2));
                        // Only images covering the page to within 50 points are judged, as scans
                        // of the whole page; logos and other small images are skipped.
                        if ((document.Pages[1].Rect.Width - 50) <= x && (document.Pages[1].Rect.Height - 50) <= y)
                        {
                            var w = image.Width;
                            var h = image.Height;
                            // Example: 2480 px drawn across 595 pt gives 2480*72/595 ≈ 300 DPI,
                            // which passes; 1654 px gives ≈ 200, which raises the warning.
                            var widthref = w * resDPI / x;
                            var heigtref = h * resDPI / y;
                            if (widthref < 280 || heigtref < 280) ShowResolutionMessage = true;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Prüft, ob die erste Seite des PDFs genügend erkennbaren Text enthält.
        /// </summary>
        /// <param name="pdfStream">PDF-Stream zum prüfen</param>
        /// <returns>true falls genügend Text im PDF vorkommt. Ansonsten false</returns>
        private bool CheckPDFForOCR(Stream pdfStream)
        {
            try
            {
                using (Document document = new Document(pdfStream))
                {
                    using (PdfContentEditor pdfContentEditor = new PdfContentEditor(document))
                    {
                        TextAbsorber absorber = new TextAbsorber();

                        document.Pages[1].Accept(absorber);

                        if (!string.IsNullOrEmpty(absorber.Text))
                        {
                            // Text counts as usable only with more than 50 word tokens and at
                            // least one run of five letters, so scattered symbols or digits are
                            // rejected.
                            if (Regex.Matches(absorber.Text, @"\w+").Count > 50 && Regex.Match(absorber.Text, "(?i)[a-z]{5,}").Success)
                            {
                                return true;
                            }
                            else
                                return false;
                        }
                        else
                            return false;
                    }
                }
            }
            catch (Exception ex)
            {
                Logger.Error(ex, MethodInfo.GetCurrentMethod().Name);
                throw ex;
            }
        }

        /// <summary>
        /// Feststellen ob das PDF lesbar ist
        /// </summary>
        /// <param name="pdfStream">PDF-Stream das zu prüfen ist.</param>
        /// <returns>true falls lesbar, ansonsten false.</returns>
        private bool CheckIfPdfCanBeProcessed(Stream pdfStream)
        {
            // Two passes: the first extracts the text of all pages, the second saves the document.
            // Either failing marks the PDF as unreadable.
            try
            {
                using (Document document = new Document(pdfStream))
                {
                    using (PdfContentEditor pdfContentEditor = new PdfContentEditor(document))
                    {
                        TextAbsorber absorber = new TextAbsorber();

                        document.Pages.Accept(absorber);
                    }
                }
            }
            catch (Exception ex)
            {
                Logger.Info("Problems with metadata", ex);
                return false;
            }
            try
            {
                // The save pass surfaces faults, such as broken fonts in the metadata, that text
                // extraction alone does not reveal.
                using (Document document = new Document(pdfStream))
                {
                    using (PdfContentEditor pdfContentEditor = new PdfContentEditor(document))
                    {
                        try
                        {
                            pdfContentEditor.Save(new MemoryStream());
                        }
                        catch (Exception ex)
                        {
                            Logger.Info("Problems with metadata", ex);
                            return false;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Logger.Error(ex, MethodInfo.GetCurrentMethod().Name);
                return false;
            }
            return true;
        }

        /// <summary>
        /// Entfernt die Metadaten der Datei (Pseudo Repair).
        /// </summary>
        /// <param name="pdfStream">Zu reparierender PDF-Stream</param>
        private void RemoveMetadata(ref Stream pdfStream)
        {
            try
            {
                PdfLoadedDocument loadedDocument;
                loadedDocument = new PdfLoadedDocument(pdfStream, true);

                //Entfernt die Metadaten aus der PDF-Datei durch Setzen der Property
                var options = new PdfCompressionOptions();
                options.RemoveMetadata = true;
                loadedDocument.CompressionOptions = options;

                //Produziert eine neue Datei ohne Metadaten
                MemoryStream tempMemStream = new MemoryStream();
                loadedDocument.Save(tempMemStream);
                loadedDocument.Close(true);
                // The new stream is positioned at its end after Save. Later loads depend on the
                // library reading it regardless of position.
                pdfStream = tempMemStream;
            }
            catch (Exception ex)
            {
                Logger.Error(ex, MethodInfo.GetCurrentMethod().Name);
            }
        }

        /// <summary>
        /// Wandelt die Seiten der übergebenen pdf in ein neues Image.
        /// Anschließend wird ein PDF aus allen Bilder erzielt.
        /// </summary>
        /// <param name="pdfStream">PDF-Stream der konvertiert werden muss.</param>
        private void CreatePDFNewFromImages(ref Stream pdfStream)
        {
            try
            {
                Logger.Debug("Correction mode");
                PdfToImageConverter converter = new PdfToImageConverter();
                converter.Load(pdfStream);

                PdfDocument document = new PdfDocument();
                // Every page is rendered at 300 DPI, above the 280 DPI threshold, so the rebuilt
                // PDF passes the resolution check.
                foreach (Stream imageStream in converter.Convert(0, converter.PageCount - 1, 300, 300, false, false))
                {
                    PdfBitmap bitmap = new PdfBitmap(new Bitmap(imageStream));
                    // Zero margins let each image start at the page corner.
                    document.PageSettings.SetMargins(0);

                    PdfPage page = document.Pages.Add();
                    page.Graphics.DrawImage(bitmap, 0, 0);
                }

                MemoryStream tempStream = new MemoryStream();
                document.Save(tempStream);
                document.Close(true);
                pdfStream = tempStream;
            }
            catch (Exception ex)
            {
                Logger.Error(ex, MethodInfo.GetCurrentMethod().Name);
            }
        }

        /// <summary>
        /// Führt OCR im PDF-Stream durch.
        /// </summary>
        /// <param name="pdfStream">PDF-Stream der per OCR zu verarbeiten ist.</param>
        private void OCR(ref Stream pdfStream, string appPath)
        {
            try
            {
                if (string.IsNullOrEmpty(appPath))
                {
                    appPath = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
                }

                // The Tesseract binaries and the tessdata language files are expected in an OCR
                // subfolder of appPath.
                string strTesseractpath = Path.Combine(appPath, "OCR" + Path.DirectorySeparatorChar + "Tesseractbinaries");
                using (OCRProcessor processor = new OCRProcessor(strTesseractpath))
                {
                    PdfLoadedDocument loadDocument = new PdfLoadedDocument(pdfStream);

                    //Set tesseract version
                    processor.Settings.TesseractVersion = TesseractVersion.Version4_0;

                    //Sets the OCR language.
                    processor.Settings.Language = "deu";

                    //Set language data path
                    string strLangDataPath = Path.Combine(appPath, @"OCR\Tessdata");

                    //Load or create the loaded document and perform OCR	

                    processor.PerformOCR(loadDocument, strLangDataPath);

                    //Create a pdf document to save the result.	
                    pdfStream = new MemoryStream();
                    loadDocument.Save(pdfStream);

                    //Close the documents.
                    loadDocument.Close(true);
                }
            }
            catch (Exception ex)
            {
                Logger.Error(ex, MethodInfo.GetCurrentMethod().Name);
            }
        }

        #endregion Public Methods
    }
}
