Namespace Classes.Reports.VelveLor.InfoDB


	''' <summary>
	''' Info-database report for suppliers. Only the area and its formula settings are set here;
	''' printing is done by the base class.
	''' </summary>
	Public Class ReportVelveLor_InfoDBLieferanten
		Inherits ReportVelvelor_InfoDBBaseClass


		#Region "Public Properties"

		Public Overrides ReadOnly Property Bereich() As Global.Common.VB.Data.Entities.EnumInfoDBBereich
			Get
				Return Global.Common.VB.Data.Entities.EnumInfoDBBereich.Lieferanten
			End Get
		End Property


		' Formeln-Defaulteinträge (Standardeinträge - können benutzerdefiniert nicht gelöscht werden)
		''' <summary>
		''' 	''' Returns (Create if not exists) the default-entries of the formulas
		''' </summary>
		Private _FormulaDefaultEntries As List(Of Global.Common.VB.Classes.Reporting.ReportFile)
		''' <summary>
		''' Created once and reused. The report file stays empty because the PDF form is generated
		''' for each print.
		''' </summary>
		Public Overrides ReadOnly Property FormulaDefaultEntries() As List(Of Global.Common.VB.Classes.Reporting.ReportFile)
			Get

				If IsNothing(_FormulaDefaultEntries) Then
					_FormulaDefaultEntries = New List(Of Global.Common.VB.Classes.Reporting.ReportFile)

					_FormulaDefaultEntries.Add(New Global.Common.VB.Classes.Reporting.ReportFile(1, "Standard", "", True, ModulCollection.ModulVelveLor_InfoDBLieferanten, FormulaSection))
				End If

				Return _FormulaDefaultEntries

			End Get
		End Property


		''' <summary>
		''' 	''' Returns the formulas section-key for the ini file
		''' </summary>
		Public Overrides ReadOnly Property FormulaSection() As String
			Get
				' The ini section key is this text plus the module constant.
				Return "VelveLor InfoDBLieferanten WinReport" & ModulCollection.ModulVelveLor_InfoDBLieferanten
			End Get
		End Property

		#End Region
	End Class
End Namespace
