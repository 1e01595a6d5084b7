' Defines the weekly column overview report in an A3 and an A4 layout. The abstract base class
' takes the inherited DataSet and adds a relation from each Kolonne record to its MitarbProjekte
' records, joining Nr to KolonneNr. The two subclasses each supply their own formula section and a
' cached default report entry, and both read the same default XML file. Only the A3 variant
' switches to a separate PDF export layout in export mode.
Imports System.Windows
Imports Common.VB.Classes.Reporting
Imports Common.VB.Dialogs


Namespace Classes.Reports.WinPlaner.KolonnenUebersicht_Woche

	Public MustInherit Class ReportWinPlaner_KolonnenUebersicht_WocheBaseClass
		Inherits LLReportBaseClass

#Region "Methods"

		''' <summary>
		''' Shared by both layouts; on error the message is shown and an empty DataSet is returned
		''' instead of the base data.
		''' </summary>
		Public Overrides Function GetFields() As Object

			Dim objReturn As Object = New DataSet

			Try

				' DataSet bilden
				Dim myDataSet As DataSet = CType(MyBase.GetFields, DataSet)

				' DataViewRelations bilden
				Dim myDataRelation As New DataRelation("Kolonne_MitarbProjekte", myDataSet.Tables("Kolonne").Columns("Nr"), myDataSet.Tables("MitarbProjekte").Columns("KolonneNr"))
				myDataSet.Relations.Add(myDataRelation)

				objReturn = myDataSet
			Catch ex As Exception
				CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
			End Try
			Return objReturn
		End Function

#End Region

	End Class

	Public Class ReportWinPlaner_KolonnenUebersicht_Woche_A3
		Inherits ReportWinPlaner_KolonnenUebersicht_WocheBaseClass

#Region "Properties"

		Public Overrides ReadOnly Property FormulaSection As String
			Get
				Return "WinPlaner KolonnenUebersicht_Woche_A3 WinReport" & ReportBaseClass.ModulCollection.ModulWinPlaner_KolonnenUebersicht_Woche_A3
			End Get
		End Property

		''' <summary>
		''' Created on first access and reused afterwards; holds one Standard entry for the A3
		''' layout.
		''' </summary>
		Private _FormulaDefaultEntries As List(Of Global.Common.VB.Classes.Reporting.ReportFile)
		Public Overrides ReadOnly Property FormulaDefaultEntries As List(Of Global.Common.VB.Classes.Reporting.ReportFile)
			Get

				If IsNothing(_FormulaDefaultEntries) Then

					_FormulaDefaultEntries = New List(Of Global.Common.VB.Classes.Reporting.ReportFile)
					_FormulaDefaultEntries.Add(New Global.Common.VB.Classes.Reporting.ReportFile(1, "Standard", IO.Path.Combine(DefaultReportFilePath, "WinPlaner\KolonnenUebersicht_Woche_A3.lst"), True, ReportBaseClass.ModulCollection.ModulWinPlaner_KolonnenUebersicht_Woche_A3, FormulaSection))
				End If
				Return _FormulaDefaultEntries
			End Get
		End Property

#End Region

#Region "Methods"

		''' <summary>
		''' In export mode a layout named like the default, with "_PDFExport" before the extension,
		''' is preferred if it exists: "...\KolonnenUebersicht_Woche_A3.lst" becomes
		''' "...\KolonnenUebersicht_Woche_A3_PDFExport.lst". Otherwise the base default is kept.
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
			' A3 and A4 read this same data file.
			Return IO.Path.Combine(DefaultXMLFilePath, "WinPlaner\KolonnenUebersicht_Woche.xml")
		End Function

#End Region

	End Class

	Public Class ReportWinPlaner_KolonnenUebersicht_Woche_A4
		Inherits ReportWinPlaner_KolonnenUebersicht_WocheBaseClass

#Region "Properties"

		Public Overrides ReadOnly Property FormulaSection As String
			Get
				Return "WinPlaner KolonnenUebersicht_Woche_A4 WinReport" & ReportBaseClass.ModulCollection.ModulWinPlaner_KolonnenUebersicht_Woche_A4
			End Get
		End Property

		Private _FormulaDefaultEntries As List(Of Global.Common.VB.Classes.Reporting.ReportFile)
		Public Overrides ReadOnly Property FormulaDefaultEntries As List(Of Global.Common.VB.Classes.Reporting.ReportFile)
			Get

				' Cached like the A3 list, but pointing at the A4 layout.
				If IsNothing(_FormulaDefaultEntries) Then

					_FormulaDefaultEntries = New List(Of Global.Common.VB.Classes.Reporting.ReportFile)
					_FormulaDefaultEntries.Add(New Global.Common.VB.Classes.Reporting.ReportFile(1, "Standard", IO.Path.Combine(DefaultReportFilePath, "WinPlaner\KolonnenUebersicht_Woche_A4.lst"), True, ReportBaseClass.ModulCollection.ModulWinPlaner_KolonnenUebersicht_Woche_A4, FormulaSection))
				End If
				Return _FormulaDefaultEntries
			End Get
		End Property

#End Region

#Region "Methods"

		''' <summary>
		''' The A4 class does not override GetDefaultReportFile, so export mode keeps the normal
		''' layout.
		''' </summary>
		Public Overrides Function GetDefaultXML() As String
			Return IO.Path.Combine(DefaultXMLFilePath, "WinPlaner\KolonnenUebersicht_Woche.xml")
		End Function

#End Region

	End Class

End Namespace
