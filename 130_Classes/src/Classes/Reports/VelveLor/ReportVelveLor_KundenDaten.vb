' Configures the customer-data report as a PDF-form report with a fixed form file and default XML
' file, both located relative to the base default paths.
Imports System.IO

Namespace Classes.Reports.VelveLor


	Public Class ReportVelveLor_KundenDaten
		Inherits PDFFormReportBaseClass


		#Region "Public Properties"

		Public Overrides ReadOnly Property FormulaSection() As String
			Get
				' The section key is the fixed text followed directly by the module constant, with
				' no separator between them.
				Return "VelveLor KundenDaten WinReport" & ModulCollection.ModulVelveLor_KundenDaten
			End Get
		End Property

		' Formeln-Defaulteinträge (Standardeinträge - können benutzerdefiniert nicht gelöscht werden)
		''' <summary>
		''' 	''' Returns (Create if not exists) the default-entries of the formulas
		''' </summary>
		Private _FormulaDefaultEntries As List(Of Global.Common.VB.Classes.Reporting.ReportFile)
		Public Overrides ReadOnly Property FormulaDefaultEntries() As List(Of Global.Common.VB.Classes.Reporting.ReportFile)
			Get

				' The default entry list is built on first access, and the same list is returned
				' afterwards, so changes to it persist for this instance.
				If IsNothing(_FormulaDefaultEntries) Then
					_FormulaDefaultEntries = New List(Of Global.Common.VB.Classes.Reporting.ReportFile)

					_FormulaDefaultEntries.Add(New Global.Common.VB.Classes.Reporting.ReportFile(1, "Standard", IO.Path.Combine(DefaultReportFilePath, "VelveLor\KundenDaten.pdf"), True, ModulCollection.ModulVelveLor_KundenDaten, FormulaSection))
				End If

				Return _FormulaDefaultEntries

			End Get
		End Property

		#End Region


		#Region "Public Methods"

		''' <summary>
		''' 	Returns the XML-Default-File Path with filename
		''' </summary>
		Public Overrides Function GetDefaultXML() As String
			Return IO.Path.Combine(DefaultXMLFilePath, "VelveLor\KundenDaten.xml")
		End Function

		#End Region

	End Class
End Namespace
