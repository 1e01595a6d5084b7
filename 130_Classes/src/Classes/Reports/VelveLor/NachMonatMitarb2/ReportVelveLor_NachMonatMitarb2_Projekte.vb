Namespace Classes.Reports.VelveLor.NachMonatMitarb2


	''' <summary>
	''' Monthly employee report for projects. It shares NachMonatMitarb2.lst with the Ueber variant;
	''' only the module, the ini section and the default XML differ.
	''' </summary>
	Public Class ReportVelveLor_NachMonatMitarb2_Projekte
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

					' Built once and cached. The layout file is resolved under
					' DefaultReportFilePath.
					_FormulaDefaultEntries.Add(New Global.Common.VB.Classes.Reporting.ReportFile(1, "Standard", IO.Path.Combine(DefaultReportFilePath, "VelveLor\NachMonatMitarb2.lst"), True, ModulCollection.ModulVelveLor_NachMonatMitarb2_Projekte, FormulaSection))
				End If

				Return _FormulaDefaultEntries

			End Get
		End Property


		''' <summary>
		''' 	''' Returns the formulas section-key for the ini file
		''' </summary>
		Public Overrides ReadOnly Property FormulaSection() As String
			Get
				Return "VelveLor NachMonatMitarb2_Projekte WinReport" & ModulCollection.ModulVelveLor_NachMonatMitarb2_Projekte
			End Get
		End Property

		#End Region

		#Region "Public Methods"

		''' <summary>
		''' 	Returns the XML-Default-File Path with filename
		''' </summary>
		Public Overrides Function GetDefaultXML() As String
			' Default data file for this variant. Its tables must match the relation built in the
			' base class.
			Return IO.Path.Combine(DefaultXMLFilePath, "VelveLor\NachMonatMitarb2_Projekte.xml")
		End Function

		#End Region

	End Class
End Namespace
