' Styles each day button of a Telerik calendar from the holiday list and the day's workload
' percentage, and overwrites the button's text to match. Holidays get "FT" and the holiday style;
' other days are looked up in AuswertungAuslastung.DataSource and given one of three level styles
' by comparing the percentage with two company thresholds. Styles left unassigned through the
' properties come back as Nothing.
Imports CommonPlanBZP.CommonSettings
Imports CommonPlanBZP.DataObjects
Imports WinBZP.AppSettings.CompSettings.Page.AuswerungAuslastung
Imports System.Windows
Imports Common.VB.Dialogs
Imports Telerik.Windows.Controls.Calendar


Public Class DayButtonStyleSelector
	Inherits System.Windows.Controls.StyleSelector
	Private m_SpecialStyleStufe1 As Style
	Private m_SpecialStyleStufe2 As Style
	Private m_SpecialStyleStufe3 As Style
	Private m_SpecialStyleFeiertag As Style

	Public Property SpecialStyleStufe1() As Style
		Get
			Return m_SpecialStyleStufe1
		End Get
		Set(ByVal value As Style)
			m_SpecialStyleStufe1 = value
		End Set
	End Property

	Public Property SpecialStyleStufe2() As Style
		Get
			Return m_SpecialStyleStufe2
		End Get
		Set(ByVal value As Style)
			m_SpecialStyleStufe2 = value
		End Set
	End Property

	Public Property SpecialStyleStufe3() As Style
		Get
			Return m_SpecialStyleStufe3
		End Get
		Set(ByVal value As Style)
			m_SpecialStyleStufe3 = value
		End Set
	End Property

	Public Property SpecialStyleFeiertag() As Style
		Get
			Return m_SpecialStyleFeiertag
		End Get
		Set(ByVal value As Style)
			m_SpecialStyleFeiertag = value
		End Set
	End Property

	Public Overrides Function SelectStyle(ByVal item As Object, ByVal container As DependencyObject) As Style
		Try
			' Without loaded workload data no style is returned at all, not even the base
			' selector's.
			If IsNothing(AuswertungAuslastung.DataSource) Then
				Return Nothing
			End If

			Dim styleButton As CalendarButtonContent = TryCast(item, CalendarButtonContent)

			If styleButton.ButtonType = CalendarButtonType.Day Then
				' Rebuilding from year, month and day drops any time part so the workload lookup
				' matches whole days; the holiday check compares the original date.
				Dim datum As New Date(DatePart(DateInterval.Year, styleButton.Date), DatePart(DateInterval.Month, styleButton.Date), DatePart(DateInterval.Day, styleButton.Date))

				If styleButton IsNot Nothing Then
					' Feiertag ja oder nein
					If Not IsNothing(AppSettings.Feiertage.Find(Function(fc As DataObjectFeiertag) fc.Datum = styleButton.Date)) Then
						styleButton.Text = "FT"
						Return SpecialStyleFeiertag
					End If

					Dim tagesAuslastung As DataObjects.DataObjectAuswertungAuslastung = AuswertungAuslastung.DataSource.Find(Function(fc As DataObjects.DataObjectAuswertungAuslastung) fc.Datum = datum)

					If Not IsNothing(tagesAuslastung) Then
						' A zero workload blanks the text and falls through to the base style.
						If tagesAuslastung.AuslastungProz = 0 Then
							styleButton.Text = String.Empty
						Else
							' Auswertung einsetzen
							styleButton.Text = tagesAuslastung.AuslastungProz.ToString

							' The first true case wins: with thresholds 50 and 80, a value of 50
							' gives level 1, 65 level 2 and 81 level 3.
							Select Case True
								Case tagesAuslastung.AuslastungProz <= AppSettings.EinstellungenFirma.AuslastungWert1
									Return SpecialStyleStufe1
								Case tagesAuslastung.AuslastungProz > AppSettings.EinstellungenFirma.AuslastungWert1 And tagesAuslastung.AuslastungProz <= AppSettings.EinstellungenFirma.AuslastungWert2
									Return SpecialStyleStufe2
								Case tagesAuslastung.AuslastungProz > AppSettings.EinstellungenFirma.AuslastungWert2
									Return SpecialStyleStufe3
							End Select
						End If


					End If

				End If
			End If

			' Reached by non-day buttons, days without a workload entry and zero-workload days.
			Return MyBase.SelectStyle(item, container)
		Catch ex As Exception
			' After the error is shown the function ends without a Return, so it yields Nothing.
			CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
		End Try
	End Function
End Class
