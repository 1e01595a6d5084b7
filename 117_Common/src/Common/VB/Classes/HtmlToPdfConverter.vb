Imports Syncfusion.Pdf.HtmlToPdf
Imports Common.VB.Classes
Imports Syncfusion.HtmlConverter

Namespace Common.VB.Classes
	''' <summary>
	''' Converts an HTML file to a PDF file with the engine chosen at construction.
	''' </summary>
	Public Class HtmlToPdfConverter

		''' <summary>
		''' Das verwendete Rendering, siehe dazu https://help.syncfusion.com/file-formats/pdf/convert-html-to-pdf#html-conversion-settings
		''' </summary>
		Public ReadOnly Property HtmlRendering As HtmlRenderingEngine

#Region "Definitions"
		Enum HtmlRenderingEngine
			IE = 0
			WebKit = 1
			Blink = 2
		End Enum
#End Region

		''' <summary>
		''' Initialisiert das Converter-Objekt mit der WebKit Rendering Engine
		''' </summary>
		Public Sub New()
			Me.New(HtmlRenderingEngine.WebKit)
		End Sub

		''' <summary>
		''' Initialisiert das Converter-Objekt
		''' </summary>
		''' <param name="htmlRendering">Das HTML Rendering</param>
		Public Sub New(htmlRendering As HtmlRenderingEngine)
			Me._HtmlRendering = htmlRendering
		End Sub

		''' <summary>
		''' Konvertieren der HTML-Datei in eine PDF-Datei
		''' </summary>
		''' <param name="inHtmlFilePath">Pfad zur HTML-Datei</param>
		''' <param name="outPdfFilePath">Pfad der PDF-Datei, die erzeugt wird</param>
		''' <param name="singlePage">True wenn als einzelne Seite konvertiert werden soll, andernfalls als mehrseitige PDF-Datei</param>
		Public Sub Convert(inHtmlFilePath As String, outPdfFilePath As String, singlePage As Boolean)
			' Initialize HTML to PDF converter 
			Dim htmlConverter As Syncfusion.HtmlConverter.HtmlToPdfConverter = Nothing
			' Only the three enum members are handled. Any other value leaves htmlConverter
			' Nothing, and the Convert call below throws.
			Select Case Me.HtmlRendering
				' With singlePage the content is fitted to the width of one page; otherwise
				' single-page layout is turned off. Blink uses the same rule.
				Case HtmlRenderingEngine.WebKit
					' Use WebKit
					htmlConverter = New Syncfusion.HtmlConverter.HtmlToPdfConverter(Syncfusion.HtmlConverter.HtmlRenderingEngine.WebKit) With {
					.ConverterSettings = New WebKitConverterSettings() With {
						.WebKitViewPort = New Drawing.Size(595, 0),
						.SinglePageLayout = If(singlePage, SinglePageLayout.FitWidth, SinglePageLayout.Disable),
						.DisableWebKitWarning = True
				}}
				Case HtmlRenderingEngine.Blink
					' Use Blink
					htmlConverter = New Syncfusion.HtmlConverter.HtmlToPdfConverter(Syncfusion.HtmlConverter.HtmlRenderingEngine.Blink) With {
					.ConverterSettings = New BlinkConverterSettings() With {.ViewPortSize = New Drawing.Size(595, 0), .SinglePageLayout = If(singlePage, SinglePageLayout.FitWidth, SinglePageLayout.Disable)}}
				' The IE engine gets no single-page setting, so singlePage has no effect here.
				Case HtmlRenderingEngine.IE
					' Use Internet Explorer
					htmlConverter = New Syncfusion.HtmlConverter.HtmlToPdfConverter(Syncfusion.HtmlConverter.HtmlRenderingEngine.IE) With {.ConverterSettings = New IEConverterSettings() With {.DisableIEWarning = True}}
			End Select

			' Convert the HTML into the PDF document
			Dim pdfDocument = htmlConverter.Convert(inHtmlFilePath)
			Try
				' Save the PDF document
				pdfDocument.Save(outPdfFilePath)
			Finally
				' Close the PDF document
				pdfDocument.Close(True)
			End Try
		End Sub

	End Class
End Namespace
