' Declares three PDF-form reports numbered 1 to 3 that share PDFFormReportBaseClass. They differ
' only in formula section, module constant, PDF template and sample XML. Each builds its single
' "Standard" entry lazily on the first read and returns that same list afterwards. Each names its
' template and sample data by joining a fixed relative path to DefaultReportFilePath or
' DefaultXMLFilePath.
Imports Common.VB.Classes.Reporting

Namespace Classes.Reports.WinPlaner.Bautagebuch
    Public Class ReportWinPlaner_Bautagebuch1
        Inherits PDFFormReportBaseClass

        ''' <summary>
        ''' Stays Nothing until FormulaDefaultEntries is first read; the list is then kept for the
        ''' lifetime of the object.
        ''' </summary>
        Private _FormulaDefaultEntries As List(Of ReportFile)

        Public Overrides ReadOnly Property FormulaSection As String
            Get
                ' The section name is fixed text followed by the module constant, so it changes
                ' whenever that constant does.
                Return "WinPlaner Bautagebuch1 WinReport" & ModulCollection.ModulWinPlaner_Bautagebuch1
            End Get
        End Property

        Public Overrides ReadOnly Property FormulaDefaultEntries As List(Of ReportFile)
            Get
                If IsNothing(_FormulaDefaultEntries) Then
                    _FormulaDefaultEntries = New List(Of ReportFile)
                    ' The only entry, number 1, points to a .pdf template and carries this class's
                    ' module and section.
                    _FormulaDefaultEntries.Add(New ReportFile(1, "Standard", IO.Path.Combine(DefaultReportFilePath, "WinPlaner\Bautagebuch1.pdf"), True, ModulCollection.ModulWinPlaner_Bautagebuch1, FormulaSection))
                End If
                Return _FormulaDefaultEntries
            End Get
        End Property

        Public Sub New()
            MyBase.New()
        End Sub

        Public Overrides Function GetDefaultXML() As String
            ' The sample data path is relative to DefaultXMLFilePath.
            Return IO.Path.Combine(DefaultXMLFilePath, "WinPlaner\Bautagebuch1.xml")
        End Function
    End Class

    ''' <summary>
    ''' Same pattern as Bautagebuch1, using Bautagebuch2.pdf, Bautagebuch2.xml and its own module
    ''' constant.
    ''' </summary>
    Public Class ReportWinPlaner_Bautagebuch2
        Inherits PDFFormReportBaseClass

        Private _FormulaDefaultEntries As List(Of ReportFile)

        Public Overrides ReadOnly Property FormulaSection As String
            Get
                Return "WinPlaner Bautagebuch2 WinReport" & ModulCollection.ModulWinPlaner_Bautagebuch2
            End Get
        End Property

        Public Overrides ReadOnly Property FormulaDefaultEntries As List(Of ReportFile)
            Get
                If IsNothing(_FormulaDefaultEntries) Then
                    _FormulaDefaultEntries = New List(Of ReportFile)
                    ' Single entry number 1, built once and reused like the others.
                    _FormulaDefaultEntries.Add(New ReportFile(1, "Standard", IO.Path.Combine(DefaultReportFilePath, "WinPlaner\Bautagebuch2.pdf"), True, ModulCollection.ModulWinPlaner_Bautagebuch2, FormulaSection))
                End If
                Return _FormulaDefaultEntries
            End Get
        End Property

        Public Sub New()
            MyBase.New()
        End Sub

        Public Overrides Function GetDefaultXML() As String
            Return IO.Path.Combine(DefaultXMLFilePath, "WinPlaner\Bautagebuch2.xml")
        End Function
    End Class

    ''' <summary>
    ''' Same pattern again, using Bautagebuch3.pdf, Bautagebuch3.xml and its own module constant.
    ''' </summary>
    Public Class ReportWinPlaner_Bautagebuch3
        Inherits PDFFormReportBaseClass

        Private _FormulaDefaultEntries As List(Of ReportFile)

        Public Overrides ReadOnly Property FormulaSection As String
            Get
                Return "WinPlaner Bautagebuch3 WinReport" & ModulCollection.ModulWinPlaner_Bautagebuch3
            End Get
        End Property

        Public Overrides ReadOnly Property FormulaDefaultEntries As List(Of ReportFile)
            Get
                If IsNothing(_FormulaDefaultEntries) Then
                    _FormulaDefaultEntries = New List(Of ReportFile)
                    ' Single entry number 1, built once and reused.
                    _FormulaDefaultEntries.Add(New ReportFile(1, "Standard", IO.Path.Combine(DefaultReportFilePath, "WinPlaner\Bautagebuch3.pdf"), True, ModulCollection.ModulWinPlaner_Bautagebuch3, FormulaSection))
                End If
                Return _FormulaDefaultEntries
            End Get
        End Property

        Public Sub New()
            MyBase.New()
        End Sub

        Public Overrides Function GetDefaultXML() As String
            Return IO.Path.Combine(DefaultXMLFilePath, "WinPlaner\Bautagebuch3.xml")
        End Function
    End Class
End Namespace
