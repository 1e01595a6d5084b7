' Configures the WinControl GeraeteBarcodeListe report on LLReportBaseClass with a section key,
' one default layout and a default XML path. It does not override GetFields, so field data comes
' from the base class unchanged.
Imports System.IO
Imports Common.VB.Classes.Reporting


Namespace Classes.Reports.WinControl
Public Class ReportWinControl_GeraeteBarcodeListe
    Inherits LLReportBaseClass

    Public Overrides ReadOnly Property FormulaSection As String
        Get
            ' The two literals join to "WinControl GeraeteBarcodeListe WinReport", and the module
            ' value is then appended with no separator.
            Return "WinControl GeraeteBarcodeListe" & " WinReport" & ModulCollection.ModulWinControl_GeraeteBarcodeListe
        End Get
    End Property

    Private _FormulaDefaultEntries As List(Of ReportFile)

    Public Overrides ReadOnly Property FormulaDefaultEntries As List(Of ReportFile)
        Get
            ' The list is created on the first access and reused afterwards.
            If IsNothing(_FormulaDefaultEntries) Then
                _FormulaDefaultEntries = New List(Of ReportFile)
                _FormulaDefaultEntries.Add(New ReportFile(1, "Standard", Path.Combine(DefaultReportFilePath, "WinControl\GeraeteBarcodeListe.lst"), True, ModulCollection.ModulWinControl_GeraeteBarcodeListe, FormulaSection))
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
        Return Path.Combine(DefaultXMLFilePath, "WinControl\GeraeteBarcodeListe.xml")
    End Function

End Class
End Namespace
