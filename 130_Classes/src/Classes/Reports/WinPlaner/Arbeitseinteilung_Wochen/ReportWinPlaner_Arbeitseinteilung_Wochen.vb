' Declares the weekly Arbeitseinteilung reports in A3 and A4. They differ only in formula section,
' module constant and template, and they share the sample file Arbeitseinteilung_Wochen.xml. Both
' build their single default entry lazily and return the same list afterwards. Only the A3 report
' switches to a separate template when it runs in export mode.
Imports Common.VB.Classes.Reporting

Namespace Classes.Reports.WinPlaner.Arbeitseinteilung_Wochen

    Public Class ReportWinPlaner_Arbeitseinteilung_Wochen_A3
        Inherits LLReportBaseClass

        ''' <summary>
        ''' Stays Nothing until the first read of FormulaDefaultEntries.
        ''' </summary>
        Private _FormulaDefaultEntries As List(Of ReportFile)

        Public Overrides ReadOnly Property FormulaSection As String
            Get
                Return "WinPlaner Arbeitseinteilung_Wochen_A3 WinReport" & ModulCollection.ModulWinPlaner_Arbeitseinteilung_Wochen_A3
            End Get
        End Property

        Public Overrides ReadOnly Property FormulaDefaultEntries As List(Of ReportFile)
            Get
                If IsNothing(_FormulaDefaultEntries) Then
                    _FormulaDefaultEntries = New List(Of ReportFile)
                    _FormulaDefaultEntries.Add(New ReportFile(1, "Standard", IO.Path.Combine(DefaultReportFilePath, "WinPlaner\Arbeitseinteilung_Wochen_A3.lst"), True, ModulCollection.ModulWinPlaner_Arbeitseinteilung_Wochen_A3, FormulaSection))
                End If
                Return _FormulaDefaultEntries
            End Get
        End Property

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' In export mode, the base template is replaced by a sibling with _PDFExport inserted
        ''' before the extension, but only if that file exists. For example,
        ''' ...\Arbeitseinteilung_Wochen_A3.lst becomes
        ''' ...\Arbeitseinteilung_Wochen_A3_PDFExport.lst; otherwise the base result is returned
        ''' unchanged.
        ''' </summary>
        Public Overrides Function GetDefaultReportFile() As String
            Dim str = MyBase.GetDefaultReportFile()

            If Modus = ModusCollection.ModusExport Then
                ' Left keeps everything before the last dot, so the base path must contain one;
                ' with no dot, LastIndexOf gives -1 and Left throws.
                Dim strPDFExportLST As String = Left(str, str.LastIndexOf("."c)) & "_PDFExport.lst"
                If IO.File.Exists(strPDFExportLST) Then
                    str = strPDFExportLST
                End If
            End If

            Return str
        End Function


        Public Overrides Function GetDefaultXML() As String
            Return IO.Path.Combine(DefaultXMLFilePath, "WinPlaner\Arbeitseinteilung_Wochen.xml")
        End Function
    End Class


    ''' <summary>
    ''' Same as the A3 report except that it has no export template switch.
    ''' </summary>
    Public Class ReportWinPlaner_Arbeitseinteilung_Wochen_A4
        Inherits LLReportBaseClass

        Private _FormulaDefaultEntries As List(Of ReportFile)

        Public Overrides ReadOnly Property FormulaSection As String
            Get
                Return "WinPlaner Arbeitseinteilung_Wochen_A4 WinReport" & ModulCollection.ModulWinPlaner_Arbeitseinteilung_Wochen_A4
            End Get
        End Property

        Public Overrides ReadOnly Property FormulaDefaultEntries As List(Of ReportFile)
            Get
                If IsNothing(_FormulaDefaultEntries) Then
                    _FormulaDefaultEntries = New List(Of ReportFile)
                    _FormulaDefaultEntries.Add(New ReportFile(1, "Standard", IO.Path.Combine(DefaultReportFilePath, "WinPlaner\Arbeitseinteilung_Wochen_A4.lst"), True, ModulCollection.ModulWinPlaner_Arbeitseinteilung_Wochen_A4, FormulaSection))
                End If
                Return _FormulaDefaultEntries
            End Get
        End Property

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Shares the A3 report's sample XML.
        ''' </summary>
        Public Overrides Function GetDefaultXML() As String
            Return IO.Path.Combine(DefaultXMLFilePath, "WinPlaner\Arbeitseinteilung_Wochen.xml")
        End Function
    End Class

End Namespace
