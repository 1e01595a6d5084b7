Namespace Classes.Reports.VelveLor.InfoDB


	''' <summary>
	''' Info-database report for projects. This class only selects the area; the base class does the
	''' rest.
	''' </summary>
	Public Class ReportVelveLor_InfoDBProjekte
		Inherits ReportVelvelor_InfoDBBaseClass


		#Region "Public Properties"

		Public Overrides ReadOnly Property Bereich() As Global.Common.VB.Data.Entities.EnumInfoDBBereich
			Get
				Return Global.Common.VB.Data.Entities.EnumInfoDBBereich.Projekte
			End Get
		End Property


		' Formeln-Defaulteinträge (Standardeinträge - können benutzerdefiniert nicht gelöscht werden)
		''' <summary>
		''' 	''' Returns (Create if not exists) the default-entries of the formulas
		''' </summary>
		Private _FormulaDefaultEntries As List(Of Global.Common.VB.Classes.Reporting.ReportFile)
		''' <summary>
		''' Lazily built and cached. Id 1 "Standard" has no report file, since Print builds the PDF
		''' form itself.
		''' </summary>
		Public Overrides ReadOnly Property FormulaDefaultEntries() As List(Of Global.Common.VB.Classes.Reporting.ReportFile)
			Get

				If IsNothing(_FormulaDefaultEntries) Then
					_FormulaDefaultEntries = New List(Of Global.Common.VB.Classes.Reporting.ReportFile)

					_FormulaDefaultEntries.Add(New Global.Common.VB.Classes.Reporting.ReportFile(1, "Standard", "", True, ModulCollection.ModulVelveLor_InfoDBProjekte, FormulaSection))
				End If

				Return _FormulaDefaultEntries

			End Get
		End Property


		''' <summary>
		''' 	''' Returns the formulas section-key for the ini file
		''' </summary>
		Public Overrides ReadOnly Property FormulaSection() As String
			Get
				' Section key for the ini file: fixed text plus the module constant.
				Return "VelveLor InfoDBProjekte WinReport" & ModulCollection.ModulVelveLor_InfoDBProjekte
			End Get
		End Property

		#End Region
	End Class
End Namespace
