' Fills and outputs PDF form templates. Init reads the flattening and window-size parameters.
' Print has three paths: it merges several report files and reruns itself on the merged PDF, or it
' opens a form-filling window whose result goes to a temporary XML, or, in export mode, it writes
' field values from an XML file straight into the template. The form path reuses the export path
' by starting a second report run in export mode, then prints the resulting PDF through a generic
' A4 PDF print-preview report. Temporary files live in a PDFForm subfolder of the temp path and
' are removed in Finally.
Imports Common.VB.Classes.Reporting
Imports Common.VB.Classes
Imports Common.VB.Dialogs
Imports System.Windows

Namespace Classes.Reports
  Public MustInherit Class PDFFormReportBaseClass
    Inherits ReportBaseClass

#Region "Constants"

    ''' <summary>
    ''' These are parameter keys read by Init. The export run started from form mode passes
    ''' ParaFormFlattening on, so the nested run flattens the same way.
    ''' </summary>
    Public Const ParaFormFlattening As String = "FormFlattening"
    Public Const ParaWinHeight As String = "WinHeight"
    Public Const ParaWinWidth As String = "WinWidth"

#End Region ' Constants

#Region "Fields"

    Private _FormFlattening As Boolean
    Private _SupportedModes As String()

#End Region ' Fields

#Region "Properties"

    Public Property FormFlattening As Boolean
      Get
        FormFlattening = _FormFlattening
      End Get
      Set(ByVal pFormFlattening As Boolean)
        _FormFlattening = pFormFlattening
      End Set
    End Property
    ''' <summary>
    ''' The array is built on first read and cached in _SupportedModes, so every later read returns
    ''' the same array instance.
    ''' </summary>
    Public Overrides ReadOnly Property SupportedModes As String()
      Get
        If IsNothing(_SupportedModes) Then
          _SupportedModes = {ModusCollection.ModusExport, ModusCollection.ModusForm, ModusCollection.ModusGetFormulaEntries, ModusCollection.ModusUpdateFormula}
        End If
        Return _SupportedModes
      End Get
    End Property
    ''' <summary>
    ''' Window size from the parameters; it is 0 when the key is absent or its value is not an
    ''' integer.
    ''' </summary>
    Public Property WinHeight As Integer
    Public Property WinWidth As Integer

#End Region ' Properties

#Region "Methods"

    ''' <summary>
    ''' The base Init runs first. Each option then gets its default before the dictionary is read,
    ''' so values from an earlier Init never carry over. Exceptions are shown and swallowed, and any
    ''' options after the failing step keep their old values.
    ''' </summary>
    Protected Overrides Sub Init(pParamsDict As Dictionary(Of String, String))
      Try
        MyBase.Init(pParamsDict)

        'Setzen der Default-Werte

        'Werte aus dem Dictionary übernehmen
        Dim lstrParaValue As String = ""

        Dim lintParaValue As Integer = 0

        ' Flattening stays on unless the value equals BoolCollection.BoolFalse, ignoring case; any
        ' other value, such as "no", keeps it True.
        FormFlattening = True
        If pParamsDict.TryGetValue(ParaFormFlattening, lstrParaValue) Then
          If lstrParaValue.Equals(BoolCollection.BoolFalse, StringComparison.InvariantCultureIgnoreCase) Then
            FormFlattening = False
          End If
        End If


        ' A value that fails Integer.TryParse, for example "abc" or "12.5", leaves WinHeight at 0.
        WinHeight = 0
        If pParamsDict.TryGetValue(ParaWinHeight, lstrParaValue) Then
          If Integer.TryParse(lstrParaValue, lintParaValue) Then
            WinHeight = lintParaValue
          End If
        End If

        WinWidth = 0
        If pParamsDict.TryGetValue(ParaWinWidth, lstrParaValue) Then
          If Integer.TryParse(lstrParaValue, lintParaValue) Then
            WinWidth = lintParaValue
          End If
        End If

      Catch ex As Exception
        CdMsgBox.ShowErr(ex)
      End Try
    End Sub
    ''' <summary>
    ''' Hook for subclasses, called only on the form path after the window's field XML is parsed and
    ''' before it is written back. Changes made here reach both the XML export and the generated
    ''' PDF. The default does nothing.
    ''' </summary>
    Protected Overridable Sub ModifyPDFContent(pPdfFileContent As PdfLib.PdfFileContent)
      'hier kann der Inhalt des PDF Dokuments angepasst werden
    End Sub
    ''' <summary>
    ''' The result stays Error unless a branch sets it, so an unsupported mode or a caught exception
    ''' returns Error.
    ''' </summary>
    Protected Overrides Function Print() As EnumActionResult

      Dim lenuResult As EnumActionResult = EnumActionResult.Error
      Dim lstrExportXMLFile As String = ""
      Dim lstrPrintPreviewXMLFile As String = ""
      Dim lstrExportPDFFile As String = ""
      Dim lstrMergedPDFFile As String = ""
      Dim lenuCreateReportResult As EnumActionResult = EnumActionResult.Error
      Dim ldicCreateReportParams As New Dictionary(Of String, String)

      Dim lbolDoPrint As Boolean = False
      Dim lbolDoPDFExport As Boolean = False
      Dim lbolDoXMLExport As Boolean = False

      Try

        ' The scratch folder is created if needed, and old files in it are pruned with a one-day
        ' span. A cleanup failure is only reported and does not stop the run.
        Dim lstrTempPath As String = IO.Path.Combine(PathHelper.GetTempPath, "PDFForm")
        IO.Directory.CreateDirectory(lstrTempPath)

        Dim lstrLöschfehler As String = ""
        FileHelper.DeleteObsoleteFilesInDir(lstrTempPath, New TimeSpan(1, 0, 0, 0), "*.*", lstrLöschfehler)
        If Not String.IsNullOrEmpty(lstrLöschfehler) Then
          Dim lstrMessage As String = "Fehler beim Löschen temporärer Dateien in Modul PDFFormReportBaseClass.Print"
          CdMsgBox.ShowMsg(lstrMessage, "Fehlermeldung", lstrMessage & ControlChars.NewLine & ControlChars.NewLine & lstrLöschfehler, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
        End If

        ' Several report files are merged into one uniquely named temp PDF, and Print runs again
        ' with ReportFile pointing at it. That call dispatches to the most-derived override, and
        ' the original ReportFile is restored afterwards.
        If GetReportFiles.Count > 1 Then
          lstrMergedPDFFile = IO.Path.Combine(lstrTempPath, IO.Path.GetFileNameWithoutExtension(GetReportFiles()(0)) & "_PDFMerge.pdf")
          lstrMergedPDFFile = PathHelper.CreateUniqueFilePath(lstrMergedPDFFile)

          PdfLib.PdfFileDef.MergePdfs(GetReportFiles.ToList, lstrMergedPDFFile)

          Dim lstrReportFileBackup As String = ReportFile
          ReportFile = lstrMergedPDFFile
          lenuCreateReportResult = Print()

          ReportFile = lstrReportFileBackup
          IO.File.Delete(lstrMergedPDFFile)
          lenuResult = lenuCreateReportResult
          Exit Try
        End If

        Select Case Modus

          Case ModusCollection.ModusForm

            ' The window gets this report and, once closed, tells which outputs the user chose.
            ' Choosing none counts as success with nothing written.
            Dim lPdfFormFillerWin As New Windows.PdfFormFillerWindow
            lPdfFormFillerWin.Report = Me

            lPdfFormFillerWin.ShowDialog()

            lbolDoPDFExport = lPdfFormFillerWin.DoPDFExport
            lbolDoXMLExport = lPdfFormFillerWin.DoXMLExport
            lbolDoPrint = lPdfFormFillerWin.DoPrint

            If lbolDoXMLExport = False And
                lbolDoPDFExport = False And
                lbolDoPrint = False Then
              lenuResult = EnumActionResult.Ok
              Exit Try
            End If

            ' The dialog's field XML is parsed, passed through ModifyPDFContent and serialised to
            ' a uniquely named temp file that feeds both the XML export and the PDF run.
            lstrExportXMLFile = IO.Path.Combine(lstrTempPath, IO.Path.GetFileNameWithoutExtension(ReportFile) & "_PDFExport.xml")
            lstrExportXMLFile = PathHelper.CreateUniqueFilePath(lstrExportXMLFile)

            Dim lPdfFileContent As New PdfLib.PdfFileContent()
            lPdfFileContent.ReadXmlText(lPdfFormFillerWin.XMLOutText)
            ModifyPDFContent(lPdfFileContent)
            Dim lstrXMLContent As String = lPdfFileContent.WriteXmlText
            IO.File.AppendAllText(lstrExportXMLFile, lstrXMLContent)

            If lbolDoXMLExport Then
              ' File.Copy with overwrite fails on a read-only target, so the attribute is cleared
              ' first.
              If IO.File.Exists(XMLOut) Then
                FileHelper.SetFileAttributeReadOnly(XMLOut, False)
              End If
              IO.File.Copy(lstrExportXMLFile, XMLOut, True)
            End If

            If lbolDoPDFExport = False And
               lbolDoPrint = False Then
              lenuResult = EnumActionResult.Ok
              Exit Try
            End If

            lstrExportPDFFile = IO.Path.Combine(lstrTempPath, IO.Path.GetFileNameWithoutExtension(ReportFile) & "_PrintPreview.pdf")
            lstrExportPDFFile = PathHelper.CreateUniqueFilePath(lstrExportPDFFile)

            ' The PDF comes from a nested report run in export mode, given Modul, the temp XML,
            ' the template, a temp PDF path and the flattening choice. Any result other than Ok
            ' ends Print with that result.
            ldicCreateReportParams.Clear()
            ldicCreateReportParams.Add(ParaModul, Modul)
            ldicCreateReportParams.Add(ParaModus, ModusCollection.ModusExport)
            ldicCreateReportParams.Add(ParaXML, lstrExportXMLFile)
            ldicCreateReportParams.Add(ParaPDF, lstrExportPDFFile)
            ldicCreateReportParams.Add(ParaReportFile, ReportFile)
            ldicCreateReportParams.Add(ParaFormFlattening, If(FormFlattening, BoolCollection.BoolTrue, BoolCollection.BoolFalse))

            lenuCreateReportResult = CreateReport(ldicCreateReportParams).Action(0, 1)

            If lenuCreateReportResult <> EnumActionResult.Ok Then
              lenuResult = lenuCreateReportResult
              Exit Try
            End If

            If lbolDoPDFExport Then
              If IO.File.Exists(ExportFile) Then
                FileHelper.SetFileAttributeReadOnly(ExportFile, False)
              End If
              IO.File.Copy(lstrExportPDFFile, ExportFile, True)
            End If

            If lbolDoPrint = False Then
              lenuResult = EnumActionResult.Ok
              Exit Try
            End If

            ' Printing goes through a separate print-preview report of the common A4 PDF module.
            ' Its only input is a small XML carrying the temp PDF path as the PdfDateipfad
            ' variable, and SecurityElement.Escape keeps characters such as & in the path from
            ' breaking that XML.
            lstrPrintPreviewXMLFile = IO.Path.Combine(lstrTempPath, IO.Path.GetFileNameWithoutExtension(ReportFile) & "_PrintPreview.xml")
            lstrPrintPreviewXMLFile = PathHelper.CreateUniqueFilePath(lstrPrintPreviewXMLFile)

            Dim lstrText As String = "<?xml version=""1.0"" encoding=""utf-8""?>" & ControlChars.NewLine
            lstrText &= "<Report>" & ControlChars.NewLine
            lstrText &= "   <Variablen>" & ControlChars.NewLine
            lstrText &= "      <PdfDateipfad>" & System.Security.SecurityElement.Escape(lstrExportPDFFile) & "</PdfDateipfad>" & ControlChars.NewLine
            lstrText &= "  </Variablen>" & ControlChars.NewLine
            lstrText &= "</Report>" & ControlChars.NewLine

            IO.File.AppendAllText(lstrPrintPreviewXMLFile, lstrText)

            ldicCreateReportParams.Clear()
            ldicCreateReportParams.Add(ParaModul, ModulCollection.ModulCommon_PDF_A4)
            ldicCreateReportParams.Add(ParaModus, ModusCollection.ModusPrintPreview)
            ldicCreateReportParams.Add(ParaXML, lstrPrintPreviewXMLFile)

            lenuCreateReportResult = CreateReport(ldicCreateReportParams).Action(0, 1)

            lenuResult = lenuCreateReportResult

          Case ModusCollection.ModusExport

            ' Without an XML path the template is written with no field values read, and
            ' FormFlattening still applies.
            Dim lPdfFileContent As New PdfLib.PdfFileContent()
            If Not String.IsNullOrEmpty(XML) Then

              'FieldValues aus XML einlesen
              Dim lstrXMLContent As String = IO.File.ReadAllText(XML)
              lPdfFileContent.ReadXmlText(lstrXMLContent)
            End If

            lPdfFileContent.WritePdfFile(ReportFile, ExportFile, FormFlattening)

            lenuResult = EnumActionResult.Ok

          Case Else
            ' An unsupported mode only shows a message, so the result stays Error.
            MessageBox.Show("Der Modus """ & Modus & """ wird von Pdf-Formularen nicht unterstützt.", "Parameter-Prüfung", MessageBoxButton.OK, MessageBoxImage.Error)
        End Select

      Catch ex As Exception
        CdMsgBox.ShowErr(ex)
      Finally
        ' A path stays empty if an early exit skipped its creation, and File.Exists returns False
        ' for an empty path. So only files that were actually assigned are deleted.
        If IO.File.Exists(lstrExportXMLFile) Then
          IO.File.Delete(lstrExportXMLFile)
        End If
        If IO.File.Exists(lstrExportPDFFile) Then
          IO.File.Delete(lstrExportPDFFile)
        End If
        If IO.File.Exists(lstrPrintPreviewXMLFile) Then
          IO.File.Delete(lstrPrintPreviewXMLFile)
        End If
        If IO.File.Exists(lstrMergedPDFFile) Then
          IO.File.Delete(lstrMergedPDFFile)
        End If
      End Try

      Return lenuResult

    End Function
    ''' <summary>
    ''' Returns the base validation text; if an exception is caught, it is shown and an empty string
    ''' is returned.
    ''' </summary>
    Public Overrides Function ValidateParams() As String
      Dim lstrResult As String = ""

      Try
        lstrResult = MyBase.ValidateParams

        If Not String.IsNullOrEmpty(lstrResult) Then
        End If

      Catch ex As Exception
        CdMsgBox.ShowErr(ex)
      End Try

      Return lstrResult
    End Function

#End Region ' Methods

  End Class ' PDFFormReportBaseClass
End Namespace ' Classes.Reports
