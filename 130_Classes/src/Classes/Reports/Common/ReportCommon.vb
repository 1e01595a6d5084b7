' Three report classes, each deriving from a different base class, supply those base classes with
' empty formula settings and their default file locations. All three return an empty
' FormulaSection and Nothing for FormulaDefaultEntries, so none offers selectable template
' entries. Only ReportCommon_PDF_A4 points at real files, which it builds under the base class's
' default report and XML folders. The other two return empty strings for both paths.
Imports Common.VB.Classes.Reporting
Imports evrilix.Reporting
Imports System.Xml.Serialization
Imports System.IO
Imports Common.VB.Dialogs

Namespace Classes.Reports.Common
    Public Class ReportCommon_LLView : Inherits LLViewBaseClass

#Region "Report Properties"

        Public Overrides ReadOnly Property FormulaSection() As String
            Get
                Return ""
            End Get
        End Property

        Public Overrides ReadOnly Property FormulaDefaultEntries() As List(Of ReportFile)
            Get
                Return Nothing
            End Get
        End Property

#End Region

        Public Overrides Function GetDefaultReportFile() As String
            Return ""
        End Function

    End Class

    Public Class ReportCommon_PDF_A4 : Inherits LLReportBaseClass

#Region "Report Properties"

        Public Overrides ReadOnly Property FormulaSection() As String
            Get
                Return ""
            End Get
        End Property

        Public Overrides ReadOnly Property FormulaDefaultEntries() As List(Of ReportFile)
            Get
                Return Nothing
            End Get
        End Property

#End Region

        Public Overrides Function GetDefaultReportFile() As String
            ' Joins the base class's DefaultReportFilePath with a relative subfolder path, so a
            ' folder of C:\Rep gives C:\Rep\Common\PDF_A4.lst.
            Return System.IO.Path.Combine(Me.DefaultReportFilePath, "Common\PDF_A4.lst")
        End Function

        Public Overrides Function GetDefaultXML() As String
            Return System.IO.Path.Combine(Me.DefaultXMLFilePath, "Common\PDF_A4.xml")
        End Function

    End Class

    Public Class ReportCommon_PDFForm : Inherits PDFFormReportBaseClass

#Region "Report Properties"

        Public Overrides ReadOnly Property FormulaSection() As String
            Get
                Return ""
            End Get
        End Property

        Public Overrides ReadOnly Property FormulaDefaultEntries() As List(Of ReportFile)
            Get
                Return Nothing
            End Get
        End Property

#End Region

        Public Overrides Function GetDefaultReportFile() As String
            ' An empty path means this class names no default template file.
            Return ""
        End Function


        Public Overrides Function GetDefaultXML() As String
            Return ""
        End Function

    End Class

End Namespace
