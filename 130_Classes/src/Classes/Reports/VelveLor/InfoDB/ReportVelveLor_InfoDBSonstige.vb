Namespace Classes.Reports.VelveLor.InfoDB


	''' <summary>
	''' Info-database report for the Sonstige area. Only the area and its formula settings come from
	''' here.
	''' </summary>
	Public Class ReportVelveLor_InfoDBSonstige
		Inherits ReportVelvelor_InfoDBBaseClass


		#Region "Public Properties"

		Public Overrides ReadOnly Property Bereich() As Global.Common.VB.Data.Entities.EnumInfoDBBereich
			Get
				Return Global.Common.VB.Data.Entities.EnumInfoDBBereich.Sonstige
			End Get
		End Property


		' Formeln-Defaulteinträge (Standardeinträge - können benutzerdefiniert nicht gelöscht werden)
		''' <summary>
		''' 	''' Returns (Create if not exists) the default-entries of the formulas
		''' </summary>
		Private _FormulaDefaultEntries As List(Of Global.Common.VB.Classes.Reporting.ReportFile)
		''' <summary>
		''' Created on first read and reused. The report file stays empty because Print generates
		''' the PDF form.
		''' </summary>
		Public Overrides ReadOnly Property FormulaDefaultEntries() As List(Of Global.Common.VB.Classes.Reporting.ReportFile)
			Get

				If IsNothing(_FormulaDefaultEntries) Then
					_FormulaDefaultEntries = New List(Of Global.Common.VB.Classes.Reporting.ReportFile)

					_FormulaDefaultEntries.Add(New Global.Common.VB.Classes.Reporting.ReportFile(1, "Standard", "", True, ModulCollection.ModulVelveLor_InfoDBSonstige, FormulaSection))
				End If

				Return _FormulaDefaultEntries

			End Get
		End Property


		''' <summary>
		''' 	''' Returns the formulas section-key for the ini file
		''' </summary>
		Public Overrides ReadOnly Property FormulaSection() As String
			Get
				' The ini section key is this text followed by the module constant.
				Return "VelveLor InfoDBSonstige WinReport" & ModulCollection.ModulVelveLor_InfoDBSonstige
			End Get
		End Property

		#End Region
	End Class
End Namespace
