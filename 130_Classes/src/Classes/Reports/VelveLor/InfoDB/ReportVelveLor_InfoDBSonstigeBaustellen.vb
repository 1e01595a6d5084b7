Namespace Classes.Reports.VelveLor.InfoDB


	''' <summary>
	''' Info-database report for Sonstige building sites. The base class builds and prints the form;
	''' this class only chooses the area.
	''' </summary>
	Public Class ReportVelveLor_InfoDBSonstigeBaustellen
		Inherits ReportVelvelor_InfoDBBaseClass


		#Region "Public Properties"

		Public Overrides ReadOnly Property Bereich() As Global.Common.VB.Data.Entities.EnumInfoDBBereich
			Get
				Return Global.Common.VB.Data.Entities.EnumInfoDBBereich.SonstigeBaustellen
			End Get
		End Property


		' Formeln-Defaulteinträge (Standardeinträge - können benutzerdefiniert nicht gelöscht werden)
		''' <summary>
		''' 	''' Returns (Create if not exists) the default-entries of the formulas
		''' </summary>
		Private _FormulaDefaultEntries As List(Of Global.Common.VB.Classes.Reporting.ReportFile)
		''' <summary>
		''' Lazily created and cached. The empty report file makes Print generate the PDF form.
		''' </summary>
		Public Overrides ReadOnly Property FormulaDefaultEntries() As List(Of Global.Common.VB.Classes.Reporting.ReportFile)
			Get

				If IsNothing(_FormulaDefaultEntries) Then
					_FormulaDefaultEntries = New List(Of Global.Common.VB.Classes.Reporting.ReportFile)

					_FormulaDefaultEntries.Add(New Global.Common.VB.Classes.Reporting.ReportFile(1, "Standard", "", True, ModulCollection.ModulVelveLor_InfoDBSonstigeBaustellen, FormulaSection))
				End If

				Return _FormulaDefaultEntries

			End Get
		End Property


		''' <summary>
		''' 	''' Returns the formulas section-key for the ini file
		''' </summary>
		Public Overrides ReadOnly Property FormulaSection() As String
			Get
				' Ini section key: fixed text plus the module constant.
				Return "VelveLor InfoDBSonstigeBaustellen WinReport" & ModulCollection.ModulVelveLor_InfoDBSonstigeBaustellen
			End Get
		End Property

		#End Region
	End Class
End Namespace
