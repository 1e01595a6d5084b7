' Shows a report's PDF form in a viewer so the user can fill its fields, and reports back to the
' caller what should happen next. Report must be set before the window loads. On load, the form is
' copied into a temp folder and optionally prefilled from an XML file, and the field values are
' captured as XML. On closing, the edited fields are captured again, the user is asked about
' saving only when they differ, and the temp copy is deleted. The caller then reads DoPDFExport,
' DoPrint, DoXMLExport and XMLOutText.
Imports System.ComponentModel
Imports System.IO
Imports System.Windows
Imports System.Windows.Input
Imports PdfLib
Imports Telerik.Windows.Controls

Namespace Windows
Partial Public Class PdfFormFillerWindow

   Private _DoPDFExport As Boolean
   Private _DoPrint As Boolean
   ''' <summary>
   ''' Set by the caller before the window loads, and read by the load, close and tooltip code.
   ''' </summary>
   Private _Report As Classes.Reports.PDFFormReportBaseClass

   Public Property DoPDFExport As Boolean
      Get
         Return _DoPDFExport
      End Get
      Private Set(value As Boolean)
         _DoPDFExport = value
      End Set
   End Property

   Public Property DoPrint As Boolean
      Get
         Return _DoPrint
      End Get
      Private Set(value As Boolean)
         _DoPrint = value
      End Set
   End Property

   Public Property DoXMLExport As Boolean

   ''' <summary>
   ''' Only the setter is public, so the caller hands in the report but cannot read it back through
   ''' this window.
   ''' </summary>
   Public Property Report As Classes.Reports.PDFFormReportBaseClass
      Private Get
         Return _Report
      End Get
      Set(value As Classes.Reports.PDFFormReportBaseClass)
         _Report = value
      End Set
   End Property

   ''' <summary>
   ''' Field values captured on load, after any XML prefill. Used as the baseline for spotting edits
   ''' on close.
   ''' </summary>
   Private ReadOnly Property XMLOrigText As String

   ''' <summary>
   ''' Field values read from the viewer's document on close, for the caller to use.
   ''' </summary>
   Public ReadOnly Property XMLOutText As String


#Region "EVENTS"

   Private Sub Evt_chkExport_CheckedChanged(sender As Object, e As RoutedEventArgs) Handles chkExport.Checked, chkExport.Unchecked
      SetButtonToolTips()
   End Sub

   Private Sub Evt_PdfFormFillerWindow_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing

      Try

         ' IsChecked is nullable, and comparing with True turns an unset state into False.
         DoPDFExport = chkExport.IsChecked = True
         DoXMLExport = Not String.IsNullOrEmpty(Report.XMLOut)

         ' The document is saved to a unique side file so the fields as they are now, including
         ' the user's edits, can be read back as XML.
         Dim tmpFilePath = Common.VB.Classes.PathHelper.CreateUniqueFilePath(PDFPageView.Document.FilePath)
         PDFPageView.Document.Save(tmpFilePath)
         Dim content As New PdfFileContent
         content.ReadPdfFile(tmpFilePath)
         File.Delete(tmpFilePath)
         _XMLOutText = content.WriteXmlText

         ' DialogResult is still Nothing only when the window is closed without the Close or Print
         ' buttons, since both set it. Only then is the user asked.
         If (DoXMLExport Or DoPDFExport) AndAlso IsNothing(Me.DialogResult) Then
            Dim dr = MessageBoxResult.No
            ' If the fields equal the load-time baseline, dr stays No and both export flags are
            ' cleared with no prompt.
            If Not String.Equals(XMLOutText, XMLOrigText) Then
               dr = MessageBox.Show("Dokument speichern?", "Fenster schließen", MessageBoxButton.YesNoCancel, MessageBoxImage.Question, MessageBoxResult.Yes)
            End If
            If dr = MessageBoxResult.No Then
               DoPDFExport = False
               DoXMLExport = False
            End If
            ' Cancel stops the window from closing, and the working copy is kept open.
            If dr = MessageBoxResult.Cancel Then
               e.Cancel = True
               Return
            End If
         End If

         ' Runs once closing is certain. It removes the temp working copy made on load.
         Dim filePath = PDFPageView.Document.FilePath
         PDFPageView.Document.Close()
         File.Delete(filePath)

      Catch ex As Exception
         Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      End Try

   End Sub

   Private Sub Evt_PdfFormFillerWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

      Try

         ' Runs first because it sizes and sets up the window from Report.
         InitControls()

         PDFPageView.Document = New O2S.Components.PDFView4NET.PDFDocument() With {
            .SerialNumber = "YOUR-PDFVIEW4NET-SERIAL-NUMBER"
         }

         Dim tmpDirPath = IO.Path.Combine(Common.VB.Classes.PathHelper.GetTempPath, "PDFForm")
         Directory.CreateDirectory(tmpDirPath)
         Dim errInf As String = ""
         ' Clears files older than one day from the shared temp folder, left over from earlier
         ' sessions.
         Common.VB.Classes.FileHelper.DeleteObsoleteFilesInDir(tmpDirPath, New TimeSpan(1, 0, 0, 0), "*.*", errInf)
         If Not String.IsNullOrEmpty(errInf) Then
            Dim msg As String = $"Fehler beim Löschen temporärer Dateien in Modul Evt_PdfFormFillerWindow_Loaded"
            Common.VB.Dialogs.CdMsgBox.ShowMsg($"{msg}", "Fehlermeldung", $"{msg}" & vbNewLine & vbNewLine & errInf, "Details", MessageBoxButton.OK, MessageBoxImage.Hand, MessageBoxResult.None)
         End If

         ' The viewer works on a unique copy, so the report file itself is never edited.
         Dim tmpFilePath = Path.Combine(tmpDirPath, Path.GetFileName(Report.ReportFile))
         tmpFilePath = Common.VB.Classes.PathHelper.CreateUniqueFilePath(tmpFilePath)
         File.Copy(Report.ReportFile, tmpFilePath)

         Dim content As New PdfFileContent
         ' Report.XML is a file path. Its values are written into the temp copy, which serves as
         ' both input and output.
         If Not String.IsNullOrEmpty(Report.XML) Then
            Dim xml = File.ReadAllText(Report.XML)
            content.ReadXmlText(xml)
            content.WritePdfFile(tmpFilePath, tmpFilePath, False)
         End If

         ' Read after any prefill, so prefilled values alone do not count as edits on close.
         content.ReadPdfFile(tmpFilePath)
         _XMLOrigText = content.WriteXmlText

         PDFPageView.Document.FilePath = tmpFilePath

         PDFPageView.ZoomMode = O2S.Components.PDFView4NET.PDFZoomMode.Width100

      Catch ex As Exception
         Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      End Try

   End Sub

   Private Sub Evt_PdfFormFillerWindow_PreviewMouseWheel(sender As Object, e As MouseWheelEventArgs) Handles Me.PreviewMouseWheel

      ' Ctrl+wheel steps the zoom slider by 10 from its whole-number value. For example, 87.6
      ' becomes 97 on wheel-up, and a result past the slider's limits is clamped to the limit.
      If Keyboard.Modifiers.HasFlag(ModifierKeys.Control) Then
         Dim zoom As Double = Fix(radsldZoom.Value)
         If e.Delta > 0 Then zoom += 10
         If e.Delta < 0 Then zoom -= 10
         If zoom > radsldZoom.Maximum Then
            radsldZoom.Value = radsldZoom.Maximum
         ElseIf zoom < radsldZoom.Minimum Then
            radsldZoom.Value = radsldZoom.Minimum
         Else
            radsldZoom.Value = zoom
         End If
         ' Marks the event handled so the viewer does not also scroll.
         e.Handled = True
      End If

   End Sub

   Private Sub Evt_radbtnClose_Click(sender As Object, e As RoutedEventArgs) Handles radbtnClose.Click
      Me.DialogResult = True
   End Sub

   Private Sub Evt_radbtnPageSize_Click(sender As Object, e As RoutedEventArgs) Handles radbtnPageSize.Click
      PDFPageView.ZoomMode = O2S.Components.PDFView4NET.PDFZoomMode.Width100
   End Sub

   Private Sub Evt_radbtnPrint_Click(sender As Object, e As RoutedEventArgs) Handles radbtnPrint.Click
      Me.DoPrint = True
      Me.DialogResult = True
   End Sub

#End Region ' EVENTS

#Region "METHODS"

   Public Sub New()

      ' Dieser Aufruf ist für den Designer erforderlich.
      InitializeComponent()

      ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

   End Sub

   Private Sub InitControls()

      Try

         Me.Title = Report.WinTitle

         ' A size of zero or less keeps the default. For example, width 800 and height 0 sets only
         ' the width but still gives a normal window. Both zero maximizes it.
         If Report.WinWidth > 0 Then
            Me.Width = Report.WinWidth
         End If
         If Report.WinHeight > 0 Then
            Me.Height = Report.WinHeight
         End If
         If Report.WinWidth > 0 Or Report.WinHeight > 0 Then
            Me.WindowState = WindowState.Normal
         Else
            Me.WindowState = WindowState.Maximized
         End If

         ' The export checkbox is shown, and checked by default, only when the report names an
         ' export file.
         chkExport.IsChecked = Not String.IsNullOrEmpty(Report.ExportFile)
         chkExport.Visibility = If(Not String.IsNullOrEmpty(Report.ExportFile), Visibility.Visible, Visibility.Collapsed)

         SetButtonToolTips()

      Catch ex As Exception
         Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      End Try

   End Sub

   Private Sub SetButtonToolTips()

      Try

         ' The "and save document" suffix is added when XML output is configured or PDF export is
         ' checked.
         Dim DoExport = Not String.IsNullOrEmpty(Report.XMLOut) Or chkExport.IsChecked = True
         Dim add As String = ""
         If DoExport Then add = If(DoExport, " und Dokument speichern", "")

         radbtnClose.ToolTip = $"Fenster schließen{add}."
         radbtnPrint.ToolTip = $"Druckvorschau anzeigen{add}."

      Catch ex As Exception
         Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      End Try

   End Sub

#End Region ' METHODS

End Class
End Namespace
