' Provides the employee standard project overview report in A3 and A4 layouts as two separate
' classes on the common report base. Each one supplies its formula section, a single default
' report entry created on first access, and the shared default XML file, while the data set comes
' from the inherited GetFields. In export mode the A3 class uses a _PDFExport layout when one
' exists next to the default.
Imports Common.VB.Classes.Reporting


Namespace Classes.Reports.WinPlaner.MitarbeiterStandardprojektuebersicht

	Public Class ReportWinPlaner_MitarbeiterStandardprojektuebersicht_A3
		Inherits LLReportBaseClass

#Region "Properties"

		Public Overrides ReadOnly Property FormulaSection As String
			Get
				Return "WinPlaner MitarbeiterStandardprojektuebersicht_A3 WinReport" & ReportBaseClass.ModulCollection.ModulWinPlaner_MitarbeiterStandardprojektuebersicht_A3
			End Get
		End Property

		Private _FormulaDefaultEntries As List(Of Global.Common.VB.Classes.Reporting.ReportFile)
		Public Overrides ReadOnly Property FormulaDefaultEntries As List(Of Global.Common.VB.Classes.Reporting.ReportFile)
			Get

				' Built once per instance, so repeated calls return the same list.
				If IsNothing(_FormulaDefaultEntries) Then

					_FormulaDefaultEntries = New List(Of Global.Common.VB.Classes.Reporting.ReportFile)
					_FormulaDefaultEntries.Add(New Global.Common.VB.Classes.Reporting.ReportFile(1, "Standard", IO.Path.Combine(DefaultReportFilePath, "WinPlaner\MitarbeiterStandardprojektuebersicht_A3.lst"), True, ReportBaseClass.ModulCollection.ModulWinPlaner_MitarbeiterStandardprojektuebersicht_A3, FormulaSection))
				End If
				Return _FormulaDefaultEntries
			End Get
		End Property

#End Region

#Region "Methods"

		''' <summary>
		''' Keeps everything before the last dot of the base default and appends "_PDFExport.lst";
		''' the result is used only in export mode and only if that file exists.
		''' </summary>
		Public Overrides Function GetDefaultReportFile() As String

			Dim strDefaultReportFile As String = MyBase.GetDefaultReportFile
			If Modus = ModusCollection.ModusExport Then
				Dim strDefaultReportFilePDFExport = Left(strDefaultReportFile, strDefaultReportFile.LastIndexOf("."c)) & "_PDFExport.lst"
				If IO.File.Exists(strDefaultReportFilePDFExport) Then
					strDefaultReportFile = strDefaultReportFilePDFExport
				End If
			End If
			Return strDefaultReportFile
		End Function

		Public Overrides Function GetDefaultXML() As String
			' Both layouts read this XML file.
			Return IO.Path.Combine(DefaultXMLFilePath, "WinPlaner\MitarbeiterStandardprojektuebersicht.xml")
		End Function

#End Region

	End Class

	Public Class ReportWinPlaner_MitarbeiterStandardprojektuebersicht_A4
		Inherits LLReportBaseClass

#Region "Properties"

		Public Overrides ReadOnly Property FormulaSection As String
			Get
				Return "WinPlaner MitarbeiterStandardprojektuebersicht_A4 WinReport" & ReportBaseClass.ModulCollection.ModulWinPlaner_MitarbeiterStandardprojektuebersicht_A4
			End Get
		End Property

		Private _FormulaDefaultEntries As List(Of Global.Common.VB.Classes.Reporting.ReportFile)
		Public Overrides ReadOnly Property FormulaDefaultEntries As List(Of Global.Common.VB.Classes.Reporting.ReportFile)
			Get

				' Built once per instance, like the A3 list, but pointing at the A4 layout.
				If IsNothing(_FormulaDefaultEntries) Then

					_FormulaDefaultEntries = New List(Of Global.Common.VB.Classes.Reporting.ReportFile)
					_FormulaDefaultEntries.Add(New Global.Common.VB.Classes.Reporting.ReportFile(1, "Standard", IO.Path.Combine(DefaultReportFilePath, "WinPlaner\MitarbeiterStandardprojektuebersicht_A4.lst"), True, ReportBaseClass.ModulCollection.ModulWinPlaner_MitarbeiterStandardprojektuebersicht_A4, FormulaSection))
				End If
				Return _FormulaDefaultEntries
			End Get
		End Property

#End Region

#Region "Methods"

		''' <summary>
		''' Without a GetDefaultReportFile override, the A4 class prints its normal layout in export
		''' mode too; the data file is the same as for A3.
		''' </summary>
		Public Overrides Function GetDefaultXML() As String
			Return IO.Path.Combine(DefaultXMLFilePath, "WinPlaner\MitarbeiterStandardprojektuebersicht.xml")
		End Function

#End Region

	End Class

End Namespace
