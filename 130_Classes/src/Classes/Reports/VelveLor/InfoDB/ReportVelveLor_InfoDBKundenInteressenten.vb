Namespace Classes.Reports.VelveLor.InfoDB


	''' <summary>
	''' Info-database report for customers and prospects. It only fixes the area; the base class
	''' builds, fills and prints the form.
	''' </summary>
	Public Class ReportVelveLor_InfoDBKundenInteressenten
		Inherits ReportVelvelor_InfoDBBaseClass


		#Region "Public Properties"

		Public Overrides ReadOnly Property Bereich() As Global.Common.VB.Data.Entities.EnumInfoDBBereich
			Get
				Return Global.Common.VB.Data.Entities.EnumInfoDBBereich.KundenInteressenten
			End Get
		End Property


		' Formeln-Defaulteinträge (Standardeinträge - können benutzerdefiniert nicht gelöscht werden)
		''' <summary>
		''' 	''' Returns (Create if not exists) the default-entries of the formulas
		''' </summary>
		Private _FormulaDefaultEntries As List(Of Global.Common.VB.Classes.Reporting.ReportFile)
		''' <summary>
		''' Built on first read and cached. The single "Standard" entry has id 1 and an empty report
		''' file, because Print generates the PDF form when none is given.
		''' </summary>
		Public Overrides ReadOnly Property FormulaDefaultEntries() As List(Of Global.Common.VB.Classes.Reporting.ReportFile)
			Get

				If IsNothing(_FormulaDefaultEntries) Then
					_FormulaDefaultEntries = New List(Of Global.Common.VB.Classes.Reporting.ReportFile)

					_FormulaDefaultEntries.Add(New Global.Common.VB.Classes.Reporting.ReportFile(1, "Standard", "", True, ModulCollection.ModulVelveLor_InfoDBKundenInteressenten, FormulaSection))
				End If

				Return _FormulaDefaultEntries

			End Get
		End Property


		''' <summary>
		''' 	''' Returns the formulas section-key for the ini file
		''' </summary>
		Public Overrides ReadOnly Property FormulaSection() As String
			Get
				' Fixed text followed by the module constant, so this area keeps its own ini
				' section.
				Return "VelveLor InfoDBKundenInteressenten WinReport" & ModulCollection.ModulVelveLor_InfoDBKundenInteressenten
			End Get
		End Property

		#End Region
	End Class
End Namespace
