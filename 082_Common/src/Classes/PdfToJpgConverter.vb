' Renders pages of a PDF file to JPEG images through the Syncfusion PDF viewer control and returns
' the paths of the written files in page order. Convert must run on the WPF application's
' dispatcher thread. When it is called from another thread, it runs itself again there through
' Invoke and blocks until that call finishes.
Imports System.IO
Imports System.Windows.Media.Imaging
Imports Syncfusion.Windows.PdfViewer
Imports Syncfusion.Pdf.Parsing

Namespace Classes

Public Class PdfToJpgConverter
    Public Shared Function Convert(pstrInputPdfFilePath As String, pstrOutputDir As String, Optional pintStartPageNo As Integer = 0, Optional pintEndPageNo As Integer = 0, Optional pintResolutionDPI As Integer = 0) As List(Of String)
        If Not System.Windows.Application.Current.Dispatcher.CheckAccess() Then
            Return System.Windows.Application.Current.Dispatcher.Invoke(Function() PdfToJpgConverter.Convert(pstrInputPdfFilePath, pstrOutputDir, pintStartPageNo, pintEndPageNo, pintResolutionDPI))
        Else
            Dim bitmapList As BitmapSource() = Nothing
            Using document As PdfLoadedDocument = New PdfLoadedDocument(pstrInputPdfFilePath)
                Dim pdfVieweControl = New PdfViewerControl()
                pdfVieweControl.Load(document)

                ' Page numbers are one-based and 0 leaves a bound open. Start 3 and end 5 export
                ' indices 2 to 4, while start 0 and end 0 export every page.
                Dim _startPageIndex As Integer = If(pintStartPageNo > 0, pintStartPageNo - 1, 0)
                Dim _endPageIndex As Integer = If(pintEndPageNo > 0, pintEndPageNo - 1, document.Pages.Count - 1)

                ' A DPI of 0 or less uses the control's default export resolution. A positive
                ' value is used for both axes.
                If pintResolutionDPI > 0 Then
                    bitmapList = pdfVieweControl.ExportAsImage(_startPageIndex, _endPageIndex, pintResolutionDPI, pintResolutionDPI)
                Else
                    bitmapList = pdfVieweControl.ExportAsImage(_startPageIndex, _endPageIndex)
                End If
            End Using


            Dim lstRet As New List(Of String)
            If Not IsNothing(bitmapList) Then
                Dim lastCount As Integer = bitmapList.Length - 1
                Dim strFileName As String = ""
                Dim strFilePath As String = ""
                For Index As Integer = 0 To lastCount
                    ' A new encoder is created for each page, so each JPEG file holds exactly one
                    ' frame.
                    Dim encoder = New JpegBitmapEncoder() With {
                        .QualityLevel = 100
                    }
                    encoder.Frames.Add(BitmapFrame.Create(bitmapList(Index)))

                    ' Each file is named after the input file plus a five-digit counter that
                    ' starts at 1, so Plan.pdf gives Plan00001.jpg, Plan00002.jpg and so on. The
                    ' counter starts at 1 even when the start page is later. FileMode.Create
                    ' overwrites any existing file with the same name.
                    strFileName = String.Format("{0}{1:00000}.jpg", System.IO.Path.GetFileNameWithoutExtension(pstrInputPdfFilePath), Index + 1)
                    strFilePath = IO.Path.Combine(pstrOutputDir, strFileName)

                    Using fileStream As FileStream = New FileStream(strFilePath, FileMode.Create)
                        encoder.Save(fileStream)
                    End Using

                    lstRet.Add(strFilePath)

                Next
            End If

            Return lstRet
        End If
    End Function


End Class

End Namespace
