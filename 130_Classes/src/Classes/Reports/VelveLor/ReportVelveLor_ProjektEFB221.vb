' Configures the VelveLor ProjektEFB221 report on PDFFormReportBaseClass: a section key, one PDF
' form as the default layout, and a default XML path. Its ModifyPDFContent override has an empty
' body, so no changes are made to the PDF content here.
Imports Common.VB.Classes.Reporting
Imports PdfLib
Imports System.IO

Namespace Classes.Reports.VelveLor
Public Class ReportVelveLor_ProjektEFB221
    Inherits PDFFormReportBaseClass

    Public Overrides ReadOnly Property FormulaSection As String
        Get
            Return "VelveLor ProjektEFB221 WinReport" & ModulCollection.ModulVelvelor_ProjektEFB221
        End Get
    End Property

    Private _FormulaDefaultEntries As List(Of ReportFile)

    Public Overrides ReadOnly Property FormulaDefaultEntries As List(Of ReportFile)
        Get
            If IsNothing(_FormulaDefaultEntries) Then
                _FormulaDefaultEntries = New List(Of ReportFile)
                ' The layout is a PDF file rather than a .lst. The list is created on the first
                ' read and reused afterwards.
                _FormulaDefaultEntries.Add(New ReportFile(1, "Standard", Path.Combine(DefaultReportFilePath, "VelveLor\ProjektEFB221.pdf"), True, ModulCollection.ModulVelvelor_ProjektEFB221, FormulaSection))
            End If

            Return _FormulaDefaultEntries
        End Get

    End Property

#Region "Constructor"
    Public Sub New()
        MyBase.New()
    End Sub
#End Region

    Public Overrides Function GetDefaultXML() As String
        Return Path.Combine(DefaultXMLFilePath, "VelveLor\ProjektEFB221.xml")
    End Function

    ''' <summary>
    ''' With an empty body, pPdfFileContent is left exactly as it was passed in.
    ''' </summary>
    Protected Overrides Sub ModifyPDFContent(pPdfFileContent As PdfFileContent)

    End Sub

End Class

'Namespace Classes.Reports.VelveLor
End Namespace
