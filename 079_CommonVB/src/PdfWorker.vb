' Wraps Syncfusion and Xfinium PDF operations in shared helpers that keep no state between calls.
' The helpers extract text, convert HTML, lay a background image or PDF page over every page,
' merge files, embed and export attachments, export form data, and build a PDF/A-3B invoice with
' an embedded factur-x.xml. Each method opens its own documents and streams from file paths and
' closes them at the end. Where files are embedded, their streams are closed only after the
' document has been saved. Both attachment methods use the same extension-to-MIME table and throw
' on any other extension.
Imports Common.VB.Classes
Imports Syncfusion.Pdf
Imports Syncfusion.Pdf.Graphics
Imports Syncfusion.Pdf.Parsing
Imports System.IO
Imports Syncfusion.Pdf.Interactive
Imports System.Text
Imports Xfinium.Pdf
Imports Xfinium.Pdf.Forms
Imports System.Drawing

Public Class PdfWorker

    ''' <summary>
    ''' File.WriteAllText replaces any existing file at the combined output path.
    ''' </summary>
    Public Shared Sub ConvertPdfToText(pstrPdfFilePath As String, pstrOutputDirectory As String, pstrTextFileName As String)

        Dim strExtractedText As String = ExtractPdfText(pstrPdfFilePath)

        File.WriteAllText(Path.Combine(pstrOutputDirectory, pstrTextFileName), strExtractedText)

    End Sub

    Public Shared Function ExtractPdfText(pstrPdfFilePath As String) As String

        Dim doc As New PdfLoadedDocument(pstrPdfFilePath)

        Dim pages As PdfLoadedPageCollection = doc.Pages
        Dim sb As New StringBuilder

        For Each page As PdfLoadedPage In pages

            ' Each page's text ends with a line break, so pages stay separated and a page without
            ' text still adds an empty line.
            sb.AppendLine(page.ExtractText(True))

        Next

        ' Closing is safe here because the text has already been copied into the StringBuilder.
        doc.Close(True)

        Return sb.ToString

    End Function

    ''' <summary>
    ''' The output path is the directory joined with the file name, and the rendering is left to the
    ''' Blink-based converter from Common.VB.Classes.
    ''' </summary>
    Public Shared Sub ConvertHtmlToPdf(pstrHtmlFilePath As String, pstrOutputDirectory As String, pstrPdfFileName As String)

        Dim strOutputPdfFilePath As String
        Dim converter As HtmlToPdfConverter

        strOutputPdfFilePath = Path.Combine(pstrOutputDirectory, pstrPdfFileName)

        'Instantiate the HTML converter. 
        converter = New Common.VB.Classes.HtmlToPdfConverter(Common.VB.Classes.HtmlToPdfConverter.HtmlRenderingEngine.Blink)

        converter.Convert(pstrHtmlFilePath, strOutputPdfFilePath, False)

    End Sub

    ''' <summary>
    ''' Copies all pages into a new document and overlays the image at full page size. The result is
    ''' always written as Output.pdf in the output directory, and the input file is left unchanged.
    ''' </summary>
    Public Shared Sub SetPageAsBackgroundJPG(pstrPdfFilePath As String, pstrBackgroundFilePath As String, pstrOutputDirectory As String)

        Dim loadPdfDocument As PdfLoadedDocument = New PdfLoadedDocument(pstrPdfFilePath)
        Dim newDoc As PdfDocument = New PdfDocument()
        ' Indexes 0 to Count - 1 cover every page; for example, a 4-page input imports pages 0, 1,
        ' 2 and 3.
        newDoc.ImportPageRange(loadPdfDocument, 0, loadPdfDocument.Pages.Count - 1)

        Dim bitMap As PdfBitmap = New PdfBitmap(pstrBackgroundFilePath)

        'Draw the image PDF.
        For Each loadedPage As Syncfusion.Pdf.PdfPage In newDoc.Pages
            ' Saving the graphics state here and restoring it after drawing keeps the blend
            ' setting from affecting anything drawn later on the page.
            Dim state As PdfGraphicsState = DirectCast(loadedPage, Syncfusion.Pdf.PdfPageBase).Graphics.Save()
            ' Full opacity with Multiply blending multiplies the image colours with the content
            ' below. White parts of the image leave the page unchanged, and dark text stays
            ' visible.
            DirectCast(loadedPage, Syncfusion.Pdf.PdfPageBase).Graphics.SetTransparency(1, 1, PdfBlendMode.Multiply)
            ' The image is stretched from the top-left corner to the page's width and height, so
            ' its aspect ratio follows the page.
            DirectCast(loadedPage, Syncfusion.Pdf.PdfPageBase).Graphics.DrawImage(bitMap, PointF.Empty, New SizeF(loadedPage.Size.Width, loadedPage.Size.Height))
            DirectCast(loadedPage, Syncfusion.Pdf.PdfPageBase).Graphics.Restore(state)
        Next

        'Save the output file.
        newDoc.Save(pstrOutputDirectory & "\" & "Output.pdf")

        'Dispose the document.
        newDoc.Close(True)

        'Dispose the document.
        loadPdfDocument.Close(True)

    End Sub

    ''' <summary>
    ''' Only the first page of the background file becomes a template, and that one template is
    ''' drawn over every imported page at full size. Output goes to Output.pdf in the output
    ''' directory, and all three documents are closed after saving.
    ''' </summary>
    Public Shared Sub SetPageAsBackgroundPDF(pstrPdfFilePath As String, pstrBackgroundFilePath As String, pstrOutputDirectory As String)

        'Load the input PDF document
        Dim loadedDoc As PdfLoadedDocument = New PdfLoadedDocument(pstrPdfFilePath)

        'Create a new PDF document
        Dim newDoc As PdfDocument = New PdfDocument
        newDoc.ImportPageRange(loadedDoc, 0, loadedDoc.Pages.Count - 1)

        'Load the background PDF DOC
        Dim backgroundDoc As PdfLoadedDocument = New PdfLoadedDocument(pstrBackgroundFilePath)

        'Create a template from the background page 
        Dim template As PdfTemplate = (TryCast(backgroundDoc.Pages(0), PdfLoadedPage).CreateTemplate())

        'drawing the template In the PDF document
        For Each page As Syncfusion.Pdf.PdfPage In newDoc.Pages
            'draw template with coordinates and  size of the page
            DirectCast(page, Syncfusion.Pdf.PdfPageBase).Graphics.DrawPdfTemplate(template, PointF.Empty, New SizeF(page.Size.Width, page.Size.Height))
        Next

        'Save the output file  
        newDoc.Save(pstrOutputDirectory & "\" & "Output.pdf")

        'Dispose the document.
        newDoc.Close(True)

        'Dispose the document.
        loadedDoc.Close(True)

        ' Dispose the backgound document
        backgroundDoc.Close(True)

    End Sub

    ''' <summary>
    ''' Merges the named files from the input directory, in array order, into a new file at
    ''' pstrPdfFilePath.
    ''' </summary>
    Public Shared Sub Merge(pstrPdfFilePath As String, pstrInputDirectory As String, parrPdfFileNames As String())

        Dim i As Integer = 0

        Dim arrFileStreams(parrPdfFileNames.Length - 1) As FileStream

        For Each strFileName As String In parrPdfFileNames

            ' The counter i tracks the loop position, so slot i holds the stream for the i-th
            ' name.
            arrFileStreams(i) = File.OpenRead(Path.Combine(pstrInputDirectory, parrPdfFileNames(i)))

            i += 1

        Next

        Dim newDoc As PdfDocument = New PdfDocument()

        PdfDocumentBase.Merge(newDoc, arrFileStreams)

        ' FileMode.CreateNew throws if the target already exists, so an existing file is never
        ' overwritten.
        Dim outputStream As New FileStream(pstrPdfFilePath, FileMode.CreateNew, FileAccess.Write)

        newDoc.Save(outputStream)

        newDoc.Close(True)

        outputStream.Close()

        ' The input streams stay open through merging and saving and are closed only here.
        For Each objStream As FileStream In arrFileStreams
            objStream.Close()
        Next

    End Sub

    ''' <summary>
    ''' Embeds each listed file that exists and saves the PDF back to the same path. Paths that
    ''' don't exist are skipped silently.
    ''' </summary>
    Public Shared Sub AddAttachments(pstrPdfFilePath As String, parrAttachmentFileNames As String())

        Dim lstAttachmentFileNames As List(Of String)

        lstAttachmentFileNames = parrAttachmentFileNames.ToList

        Dim doc As PdfLoadedDocument

        doc = New PdfLoadedDocument(pstrPdfFilePath)

        With lstAttachmentFileNames

            Dim lstAttachmentStreams As New List(Of FileStream)

            Try

                For Each strFilePath As String In lstAttachmentFileNames

                    If File.Exists(strFilePath) Then

                        Dim strMimeType As String

                        ' The stream is kept in the list so the Finally block can close it after
                        ' Save has run.
                        Dim fileStream As New FileStream(strFilePath, FileMode.Open, FileAccess.Read)

                        lstAttachmentStreams.Add(fileStream)

                        Dim attachment As New PdfAttachment(Path.GetFileName(strFilePath), fileStream)

                        attachment.ModificationDate = DateTime.Now
                        attachment.Description = ""
                        attachment.FileName = Path.GetFileName(strFilePath)

                        ' UCase makes the comparison case-insensitive; for example, "scan.Jpeg"
                        ' gives ".JPEG" and maps to image/jpeg. A file with no extension falls to
                        ' Case Else.
                        Select Case UCase(Path.GetExtension(strFilePath))

                            Case ".PDF"

                                strMimeType = "application/pdf"

                            Case ".JPG", ".JPEG"

                                strMimeType = "image/jpeg"

                            Case ".PNG"

                                strMimeType = "image/png"

                            Case ".CSV"

                                strMimeType = "text/csv"

                            Case ".XLS"

                                strMimeType = "application/vnd.ms-excel"

                            Case ".XLSX"

                                strMimeType = "application/vnd.openxmlformats-officedocument.spreadsheetml.sheet"

                            Case ".ODS"

                                strMimeType = "application/vnd.oasis.opendocument.spreadsheet"

                            Case Else

                                ' Throwing here skips Save, and the Finally block closes the
                                ' document, so attachments added earlier in the loop are not
                                ' written.
                                Throw New NotSupportedException("Das Dateiformat des Anhangs " & Path.GetFileName(strFilePath) & " wird nicht unterstützt.")

                        End Select

                        attachment.MimeType = strMimeType

                        attachment.Relationship = PdfAttachmentRelationship.Unspecified

                        ' Falls keine Anhänge existieren, erzeuge eine Anhangsliste
                        If doc.Attachments Is Nothing Then

                            ' A document with no attachment collection gets one before the first
                            ' Add.
                            doc.CreateAttachment()

                        End If

                        doc.Attachments.Add(attachment)

                    End If

                Next

                doc.Save(pstrPdfFilePath)

            Finally

                ' Runs on both success and failure: the document is closed first, then every
                ' stream opened so far.
                doc.Close(True)

                For Each objStream As FileStream In lstAttachmentStreams
                    objStream.Close()
                Next

            End Try

        End With

    End Sub

    ''' <summary>
    ''' Translates the caller's FormFieldFormat into Xfinium's PdfFormDataFormat, then writes the
    ''' form values to the named file in the output directory.
    ''' </summary>
    Public Shared Sub ExportFormFields(pstrPdfFilePath As String, pstrOutputDirectory As String, pstrXmlFileName As String, penuFormFieldFormat As FormFieldFormat)

        Dim strXMLFilePath As String = Path.Combine(pstrOutputDirectory, pstrXmlFileName)

        Dim xfinDoc As New PdfFixedDocument(pstrPdfFilePath)

        Dim enuFormDataFormat As PdfFormDataFormat

        Select Case penuFormFieldFormat
            Case FormFieldFormat.XML
                enuFormDataFormat = PdfFormDataFormat.Xml

            Case FormFieldFormat.XFDF
                enuFormDataFormat = PdfFormDataFormat.Xfdf

            Case FormFieldFormat.FDF
                enuFormDataFormat = PdfFormDataFormat.Fdf

        End Select

        xfinDoc.Form.ExportData(strXMLFilePath, enuFormDataFormat, pstrPdfFilePath)

    End Sub

    ''' <summary>
    ''' Returns the number of attachments left after the optional name filter. Files are written to
    ''' disk only when an output directory is given.
    ''' </summary>
    Public Shared Function ExportAttachments(pstrPdfFilePath As String, pstrOutputDirectory As String, parrAttachmentFileNames As String()) As Integer

        Dim fDoc As New PdfFixedDocument(pstrPdfFilePath)

        Dim lstAttachments As List(Of PdfDocumentFileAttachment) = fDoc.FileAttachments.ToList

        ' Das FileName-Merkmal soll nur den Dateinamen, nicht aber den Pfad enthalten

        For Each objAttachment As PdfDocumentFileAttachment In lstAttachments

            ' Slash and backslash both count as separators. For example, "docs/sub\a.pdf" becomes
            ' "docs\sub\a.pdf", LastIndexOf returns 8, and Substring(9) gives "a.pdf". A name
            ' without a separator gives -1 + 1 = 0 and stays whole. Replace swaps one character
            ' for one, so the index also fits the original string.
            objAttachment.FileName = objAttachment.FileName.Substring(objAttachment.FileName.Replace("/", "\").LastIndexOf("\") + 1)

        Next

        ' An empty name array means no filter, so all attachments are kept. Otherwise names match
        ' case-insensitively, so "INVOICE.PDF" selects "invoice.pdf".
        If parrAttachmentFileNames.Count > 0 Then

            ' Überprüfe, ob die Dateinamen der Anhänge in der FileAttachments-Collection existieren 
            ' Wenn ja, erstelle eine Liste dieser Dateinamen
            lstAttachments = lstAttachments.Where(Function(x) parrAttachmentFileNames.Contains(x.FileName, StringComparer.InvariantCultureIgnoreCase)).ToList

        End If


        ' With a null or empty directory nothing is written, and the method only counts
        ' attachments.
        If Not String.IsNullOrEmpty(pstrOutputDirectory) Then

            ' Extrahiere die Anhänge
            For Each objAttachment As PdfDocumentFileAttachment In lstAttachments

                File.WriteAllBytes(Path.Combine(pstrOutputDirectory, objAttachment.FileName), objAttachment.Payload)

            Next

        End If

        Return lstAttachments.Count

    End Function

    ''' <summary>
    ''' Builds a PDF/A-3B copy with ZUGFeRD settings and embeds the XML plus any extra files. It
    ''' saves the result as output.pdf beside the input, then copies that file over the input.
    ''' </summary>
    Public Shared Sub CreateZugferdPdf(pstrPdfFilePath As String, pstrZugferdXmlFilePath As String, parrAttachmentFilesPath As String())

        Dim lstAdditionalAttachmentFilesPath As List(Of String)

        Dim lstAttachmentStreams As New List(Of FileStream)

        Dim loadedDoc As New PdfLoadedDocument(pstrPdfFilePath)

        Dim pdfDoc As New PdfDocument(PdfConformanceLevel.Pdf_A3B)

        ' Konformitätsgrad einstellen
        pdfDoc.ZugferdConformanceLevel = ZugferdConformanceLevel.EN16931

        ' Version einstellen
        pdfDoc.ZugferdVersion = ZugferdVersion.Xrechnung1p2

        ' Copy all pages from original PDF to the output PDF document that is PDFA_3B conformance
        pdfDoc.Append(loadedDoc)

        ' Attach the ZUGFeRD XML file into the Pdf_A3B Doc.
        Dim zugFerdStream As FileStream = New FileStream(pstrZugferdXmlFilePath, FileMode.Open, FileAccess.Read)

        ' The embedded name is always factur-x.xml, whatever the source file is called. Its
        ' relationship is Alternative, while the extra attachments are Unspecified.
        Dim attachment As PdfAttachment = New PdfAttachment("factur-x.xml", zugFerdStream)

        ' factur-x.xml file specification
        attachment.Relationship = PdfAttachmentRelationship.Alternative
        attachment.ModificationDate = DateTime.Now
        attachment.Description = "ZUGFeRD-Rechnung"
        attachment.MimeType = "application/xml"
        attachment.FileName = "factur-x.xml"

        pdfDoc.Attachments.Add(attachment)

        ' Add all secondary attachments
        lstAdditionalAttachmentFilesPath = parrAttachmentFilesPath.ToList

        ' Uses the same MIME table as AddAttachments, and missing paths are skipped. An
        ' unsupported extension throws before Save, so no output file is produced.
        For Each strFilePath As String In lstAdditionalAttachmentFilesPath

            If File.Exists(strFilePath) Then

                Dim strMimeType As String

                Dim fileStream As New FileStream(strFilePath, FileMode.Open, FileAccess.Read)

                lstAttachmentStreams.Add(fileStream)

                Dim objAttachment As New PdfAttachment(Path.GetFileName(strFilePath), fileStream)

                With objAttachment

                    .ModificationDate = DateTime.Now
                    .Description = ""
                    .FileName = Path.GetFileName(strFilePath)

                    Select Case UCase(Path.GetExtension(strFilePath))

                        Case ".PDF"

                            strMimeType = "application/pdf"

                        Case ".JPG", ".JPEG"

                            strMimeType = "image/jpeg"

                        Case ".PNG"

                            strMimeType = "image/png"

                        Case ".CSV"

                            strMimeType = "text/csv"

                        Case ".XLS"

                            strMimeType = "application/vnd.ms-excel"

                        Case ".XLSX"

                            strMimeType = "application/vnd.openxmlformats-officedocument.spreadsheetml.sheet"

                        Case ".ODS"

                            strMimeType = "application/vnd.oasis.opendocument.spreadsheet"

                        Case Else

                            Throw New NotSupportedException("Das Dateiformat des Anhangs " & Path.GetFileName(strFilePath) & " wird nicht unterstützt.")

                    End Select

                    .MimeType = strMimeType

                    .Relationship = PdfAttachmentRelationship.Unspecified

                End With

                pdfDoc.Attachments.Add(objAttachment)

            End If

        Next

        ' Save the final Pdf_A3B document for ZUGFeRD
        pdfDoc.Save(Path.Combine(Path.GetDirectoryName(pstrPdfFilePath), "output.pdf"))

        ' Documents and streams are closed only after Save, so the attachment data is still
        ' readable while the file is written.
        pdfDoc.Close(True)

        loadedDoc.Close(True)

        zugFerdStream.Close()

        For Each objStream As FileStream In lstAttachmentStreams
            objStream.Close()
        Next

        ' The overwrite flag True replaces the original file, and output.pdf stays in the
        ' directory beside it.
        File.Copy(Path.Combine(Path.GetDirectoryName(pstrPdfFilePath), "output.pdf"), pstrPdfFilePath, True)

    End Sub

End Class
