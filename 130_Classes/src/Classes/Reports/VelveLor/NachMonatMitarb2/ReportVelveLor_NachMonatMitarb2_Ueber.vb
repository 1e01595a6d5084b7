Namespace Classes.Reports.VelveLor.NachMonatMitarb2


	''' <summary>
	''' Monthly employee report, Ueber variant. It uses the same NachMonatMitarb2.lst layout as the
	''' Projekte variant but its own module, ini section and default XML.
	''' </summary>
	Public Class ReportVelveLor_NachMonatMitarb2_Ueber
		Inherits ReportVelveLor_NachMonatMitarb2BaseClass


		#Region "Public Properties"

		' Formeln-Defaulteinträge (Standardeinträge - können benutzerdefiniert nicht gelöscht werden)
		''' <summary>
		''' 	''' Returns (Create if not exists) the default-entries of the formulas
		''' </summary>
		Private _FormulaDefaultEntries As List(Of Global.Common.VB.Classes.Reporting.ReportFile)
		Public Overrides ReadOnly Property FormulaDefaultEntries() As List(Of Global.Common.VB.Classes.Reporting.ReportFile)
			Get

				If IsNothing(_FormulaDefaultEntries) Then
					_FormulaDefaultEntries = New List(Of Global.Common.VB.Classes.Reporting.ReportFile)

					' Created on first read and reused. The layout is shared with the Projekte
					' variant.
					_FormulaDefaultEntries.Add(New Global.Common.VB.Classes.Reporting.ReportFile(1, "Standard", IO.Path.Combine(DefaultReportFilePath, "VelveLor\NachMonatMitarb2.lst"), True, ModulCollection.ModulVelveLor_NachMonatMitarb2_Ueber, FormulaSection))
				End If

				Return _FormulaDefaultEntries

			End Get
		End Property


		''' <summary>
		''' 	''' Returns the formulas section-key for the ini file
		''' </summary>
		Public Overrides ReadOnly Property FormulaSection() As String
			Get
				Return "VelveLor NachMonatMitarb2_Ueber WinReport" & ModulCollection.ModulVelveLor_NachMonatMitarb2_Ueber
			End Get
		End Property

		#End Region

		#Region "Public Methods"

		''' <summary>
		''' 	Returns the XML-Default-File Path with filename
		''' </summary>
		Public Overrides Function GetDefaultXML() As String
			' Default data file for this variant. It must hold the tables the base class relates.
			Return IO.Path.Combine(DefaultXMLFilePath, "VelveLor\NachMonatMitarb2_Ueber.xml")
		End Function

		#End Region

	End Class
End Namespace
