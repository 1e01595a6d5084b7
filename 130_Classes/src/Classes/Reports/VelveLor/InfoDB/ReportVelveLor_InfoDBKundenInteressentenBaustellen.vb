Namespace Classes.Reports.VelveLor.InfoDB


	''' <summary>
	''' Info-database report for building sites of customers and prospects. It only selects the
	''' area; form creation and printing are inherited.
	''' </summary>
	Public Class ReportVelveLor_InfoDBKundenInteressentenBaustellen
		Inherits ReportVelvelor_InfoDBBaseClass


		#Region "Public Properties"

		Public Overrides ReadOnly Property Bereich() As Global.Common.VB.Data.Entities.EnumInfoDBBereich
			Get
				Return Global.Common.VB.Data.Entities.EnumInfoDBBereich.KundenInteressentenBaustellen
			End Get
		End Property


		' Formeln-Defaulteinträge (Standardeinträge - können benutzerdefiniert nicht gelöscht werden)
		''' <summary>
		''' 	''' Returns (Create if not exists) the default-entries of the formulas
		''' </summary>
		Private _FormulaDefaultEntries As List(Of Global.Common.VB.Classes.Reporting.ReportFile)
		''' <summary>
		''' Built once, then cached. The "Standard" entry with id 1 has no report file, because the
		''' PDF form is generated at print time.
		''' </summary>
		Public Overrides ReadOnly Property FormulaDefaultEntries() As List(Of Global.Common.VB.Classes.Reporting.ReportFile)
			Get

				If IsNothing(_FormulaDefaultEntries) Then
					_FormulaDefaultEntries = New List(Of Global.Common.VB.Classes.Reporting.ReportFile)

					_FormulaDefaultEntries.Add(New Global.Common.VB.Classes.Reporting.ReportFile(1, "Standard", "", True, ModulCollection.ModulVelveLor_InfoDBKundenInteressentenBaustellen, FormulaSection))
				End If

				Return _FormulaDefaultEntries

			End Get
		End Property


		''' <summary>
		''' 	''' Returns the formulas section-key for the ini file
		''' </summary>
		Public Overrides ReadOnly Property FormulaSection() As String
			Get
				' Fixed text plus the module constant gives this area its own ini section.
				Return "VelveLor InfoDBKundenInteressentenBaustellen WinReport" & ModulCollection.ModulVelveLor_InfoDBKundenInteressentenBaustellen
			End Get
		End Property

		#End Region
	End Class
End Namespace
