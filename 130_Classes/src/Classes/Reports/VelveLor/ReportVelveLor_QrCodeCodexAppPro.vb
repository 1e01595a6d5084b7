' Defines a report that needs no XML input and supplies no data itself. XMLRequired is False, the
' default XML path is empty, and GetFields and GetVariables return empty collections, so the
' layout receives no fields or variables from this class.
Imports Common.VB.Classes.Reporting

Namespace Classes.Reports.VelveLor
  Public Class ReportVelveLor_QrCodeCodexAppPro
    Inherits LLReportBaseClass

#Region "Fields"

    Private _FormulaDefaultEntries As List(Of ReportFile)

#End Region ' Fields

#Region "Properties"

    Public Overrides ReadOnly Property FormulaSection As String
      Get
        Return "VelveLor QrCodeCodexAppPro WinReport" & ModulCollection.ModulVelveLor_QrCodeCodexAppPro
      End Get
    End Property
    Public Overrides ReadOnly Property FormulaDefaultEntries As List(Of ReportFile)
      Get
        If IsNothing(_FormulaDefaultEntries) Then
          _FormulaDefaultEntries = New List(Of ReportFile)
          ' A single default layout, numbered 1 and flagged True, built on first read and cached.
          _FormulaDefaultEntries.Add(New ReportFile(1, "Standard", IO.Path.Combine(DefaultReportFilePath, "VelveLor\QrCodeCodexAppPro.lst"), True, ModulCollection.ModulVelveLor_QrCodeCodexAppPro, FormulaSection))
        End If

        Return _FormulaDefaultEntries
      End Get
    End Property
    Public Overrides ReadOnly Property XMLRequired As Boolean
      Get
        Return False
      End Get
    End Property

#End Region ' Properties

#Region "Methods"

    Public Overrides Function GetDefaultXML() As String
      Return ""
    End Function
    Public Overrides Function GetFields() As Object
      'ReportFields
      Dim lResult As New List(Of Object)

      Return lResult
    End Function
    Public Overrides Function GetVariables() As Dictionary(Of String, Object)
      'Variablen
      Dim lResult As New Dictionary(Of String, Object)
      Return lResult
    End Function

#End Region ' Methods

  End Class

End Namespace
