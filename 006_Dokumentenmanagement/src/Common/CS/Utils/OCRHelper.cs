/*
 * Runs Tesseract OCR through Syncfusion's OCRProcessor on a PDF or image file and returns the
 * recognised text. The constructor works out the binary and language-pack folders under the
 * executing assembly's directory from the chosen Tesseract version and the process bitness.
 * PerformOCR then picks one of three paths: PDFs are OCR'ed in place, images without an output
 * path are OCR'ed as a bitmap, and images with an output path are first drawn onto a one-page PDF
 * in memory. Where a PDF is saved, it is marked with the custom metadata entry "OCR" = "True".
 */
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using Syncfusion.OCRProcessor;
using Syncfusion.Pdf.Parsing;

namespace Common.CS.Utils {
    public class OCRHelper {
        public enum TesseractVersion {
            Version3_02,
            Version3_05,
            Version4_0
        }
        /// <summary>
        /// Kept in uppercase, but PerformOCR compares extensions ignoring case, so ".jpg" also
        /// matches.
        /// </summary>
        private static readonly string[] _SupportedImageFileExtensions = new string[] { ".BMP", ".GIF", ".EXIF", ".JPG", ".JPEG", ".PNG", ".TIF", ".TIFF" };

        public string TessBinDir { get; }
        public string TessLangDir { get; }
        public TesseractVersion TessVer { get; }
        public static string[] SupportedImageFileExtensions => _SupportedImageFileExtensions;


        public OCRHelper() : this(TesseractVersion.Version4_0) {
        }

        /// <summary>
        /// Both paths are built only from the assembly location, so the runtimes folder must sit
        /// next to the loaded DLL.
        /// </summary>
        public OCRHelper(TesseractVersion tessVer) {
            TessVer = tessVer;

            var assembly = Assembly.GetExecutingAssembly();
            if (assembly == null) {
                throw new NullReferenceException("assembly == null");
            }
            var assemblyDir = Path.GetDirectoryName(assembly.Location);
            var tesseractBaseDir = $@"{assemblyDir}\runtimes\TesseractBinaries";
            TessLangDir = $@"{assemblyDir}\runtimes\LanguagePack";
            // The enum name becomes the folder name; for example, Version4_0 gives "4.0" and
            // Version3_05 gives "3.05".
            var versionDirName = tessVer.ToString().Replace("Version", "").Replace("_", ".");
            var os = Environment.Is64BitProcess ? "x64" : "x86";

            // Version3_02 has no bitness subfolder. For example, Version4_0 in a 64-bit process
            // gives "<assemblyDir>\runtimes\TesseractBinaries\4.0\x64".
            TessBinDir = tesseractBaseDir + "\\" + versionDirName + (tessVer == TesseractVersion.Version3_02 ? "" : "\\" + os);
        }


        /// <summary>
        /// performs an OCR on the provided input and returns the output text
        /// </summary>
        /// <param name="inFilePath">PDF or image file (raw image file will be converted on the fly)</param>
        /// <param name="outPdfFilePath">OCR'ed text will also be added to this file</param>
        /// <returns></returns>
        public string PerformOCR(string inFilePath, string outPdfFilePath = "") {
            using (var ocrObj = new OCRProcessor(TessBinDir)) {
                ocrObj.Settings.Language = "deu";
                ocrObj.Settings.AutoDetectRotation = true;
                // The cast maps by underlying value (Version3_02 = 0, Version3_05 = 1, Version4_0
                // = 2), so the member order here must line up with Syncfusion's enum.
                ocrObj.Settings.TesseractVersion = (Syncfusion.OCRProcessor.TesseractVersion)TessVer;

                var outText = string.Empty;
                var fileExt = Path.GetExtension(inFilePath);
                // Any input that is neither a PDF nor a listed image type skips both branches, and
                // the method returns an empty string.
                if (string.Equals(fileExt, ".PDF", StringComparison.OrdinalIgnoreCase)) {
                    using (var pdfDoc = new PdfLoadedDocument(inFilePath)) {
                        outText = ocrObj.PerformOCR(pdfDoc, TessLangDir, true);

                        // The OCR'ed PDF is written out only when an output path is given; without
                        // one, only the text is returned.
                        if (!string.IsNullOrEmpty(outPdfFilePath)) {
                            /* To check whether a document is already processed */
                            pdfDoc.DocumentInformation.CustomMetadata["OCR"] = "True";
                            pdfDoc.Save(outPdfFilePath);
                        }
                        pdfDoc.Close(true);
                    }
                } else if (SupportedImageFileExtensions.Any(ext => string.Equals(fileExt, ext, StringComparison.OrdinalIgnoreCase))) {
                    // Without an output path, no PDF is needed, so the image is OCR'ed directly as
                    // a bitmap.
                    if (string.IsNullOrEmpty(outPdfFilePath)) {
                        using (var bitmapImg = new System.Drawing.Bitmap(inFilePath)) {
                            outText = ocrObj.PerformOCR(bitmapImg, TessLangDir);
                        }
                    } else {
                        //  For OCR'ing de image file inputs, we need to convert them into a PDF 
                        //  because `Syncfusion's OCRProcessor` expects the inputs to be so
                        var tmpPdfFileStream = new MemoryStream();
                        using (var pdfDoc = new Syncfusion.Pdf.PdfDocument()) {
                            var page = pdfDoc.Pages.Add();
                            var graphics = page.Graphics;
                            var img = new Syncfusion.Pdf.Graphics.PdfBitmap(inFilePath);
                            // The image is stretched to fill the whole client area of a single
                            // default-sized page.
                            graphics.DrawImage(img, 0, 0, page.GetClientSize().Width, page.GetClientSize().Height);
                            pdfDoc.Save(tmpPdfFileStream);
                        }

                        // The PDF held in memory is loaded back so that it can be OCR'ed and saved
                        // like a PDF input.
                        using (var pdfDoc = new PdfLoadedDocument(tmpPdfFileStream)) {
                            outText = ocrObj.PerformOCR(pdfDoc, TessLangDir, true);
                            /* To check whether a document is already processed */
                            pdfDoc.DocumentInformation.CustomMetadata["OCR"] = "True";
                            pdfDoc.Save(outPdfFilePath);
                            pdfDoc.Close(true);
                        }
                    }
                }

                return outText;
            }
        }
    }
}
