' Shared date helpers for scheduling and display: two functions step a start date forward to a
' phase end, GetDauer counts working days between two dates, and the rest give a SQL date string,
' a month's last day, a week's Monday, the calendar week, German month and weekday names and a
' month's working days. Holiday checks go through PlanBZPData.IsFeiertag. No state is shared
' between the methods. Each method with a Try block shows a caught error in a MessageBox and then
' returns its type's default value.
Imports System.Windows
Imports CommonPlanBZP.Classes

Public Class DateTimeFunctions

	''' <summary>
	'''  Bauphasenende anhand des Beginns, der Dauer und dem SamstagArbeitGewünscht prüfen und Datumswert zurückgeben (jedoch nur evtl. Wochenendanteile berechnen, kein Feiertag- Prüfung)
	''' </summary>
	Public Shared Function DateBauphaseEndCheckWeekEnd(pdatBeginn As Date, pintDauer As Int32, pbolSamstagArbeit As Boolean) _
		As Date
		' Takes one step per duration day after the first, so a duration of 1 or less returns the
		' start. Weekend skipping depends on the start's weekday: a weekday start skips Sundays
		' and, without Saturday work, Saturdays; a Saturday start skips only Sundays; a Sunday
		' start skips nothing. Example without Saturday work: a Friday start with duration 3 steps
		' to Saturday, jumps to Monday, then reaches Tuesday.
		Try
			Dim lDatBauphaseEnde As Date = pdatBeginn
			For lintDayCount As Integer = 1 To pintDauer - 1
				lDatBauphaseEnde = DateAdd(DateInterval.Day, 1, lDatBauphaseEnde)
				If Weekday(pdatBeginn) <> vbSaturday AndAlso Not Weekday(pdatBeginn) = vbSunday Then
					If Weekday(lDatBauphaseEnde) = vbSaturday Then
						If pbolSamstagArbeit Then
						Else
							' Saturday plus two days lands on Monday; with Saturday work the
							' Saturday is kept, and the Sunday reached on the next step is skipped
							' by the branch below.
							lDatBauphaseEnde = DateAdd(DateInterval.Day, 2, lDatBauphaseEnde)
						End If
					Else
						If Weekday(lDatBauphaseEnde) = vbSunday Then
							lDatBauphaseEnde = DateAdd(DateInterval.Day, 1, lDatBauphaseEnde)
						End If
					End If
				Else
					If Weekday(pdatBeginn) = vbSaturday Then
						If Weekday(lDatBauphaseEnde) = vbSunday Then
							lDatBauphaseEnde = DateAdd(DateInterval.Day, 1, lDatBauphaseEnde)
						End If
					Else
						If Weekday(pdatBeginn) = vbSunday Then
						End If
					End If
				End If
				' Every stepped day is also checked for a holiday and, on a hit, replaced by the
				' day GetArbeitsTagNachFeiertag returns, from which the next step continues.
				If PlanBZPData.IsFeiertag(lDatBauphaseEnde, "") Then
					lDatBauphaseEnde = BZPData.ProjektData.GetArbeitsTagNachFeiertag(lDatBauphaseEnde)
				End If
			Next
			Return lDatBauphaseEnde
		Catch ex As Exception
			MessageBox.Show("Beschreibung: " & ex.Message & " in DateTimeFunctions.DateBauphaseEndCheckWeekEnd()", "Fehler...")
		End Try
	End Function

	''' <summary>
	'''  Bauphasenende anhand des Beginns, der Dauer und dem SamstagArbeitGewünscht prüfen und Datumswert zurückgeben
	''' </summary>
	Public Shared Function DateBauphaseEnde(pdatBeginn As Date, pintDauer As Int32, pbolSamstagArbeit As Boolean) As Date
		' Same stepping as DateBauphaseEndCheckWeekEnd, but weekends are skipped whatever the
		' start's weekday. Example without Saturday work: a Sunday start with duration 7 reaches
		' Friday after five steps, and the sixth jumps from Saturday to Monday, where the other
		' function stops on Saturday.
		Try
			Dim lDatBauphaseEnde As Date = pdatBeginn
			Dim lintDayCount As Int32 = 0
			While lintDayCount < pintDauer - 1
				lDatBauphaseEnde = DateAdd(DateInterval.Day, 1, lDatBauphaseEnde)
				lintDayCount += 1

				If Weekday(lDatBauphaseEnde) = vbSaturday Then
					If pbolSamstagArbeit Then
					Else
						lDatBauphaseEnde = DateAdd(DateInterval.Day, 2, lDatBauphaseEnde)
					End If
				Else
					If Weekday(lDatBauphaseEnde) = vbSunday Then
						lDatBauphaseEnde = DateAdd(DateInterval.Day, 1, lDatBauphaseEnde)
					End If
				End If
				' Tests auf Feiertage:
				If PlanBZPData.IsFeiertag(lDatBauphaseEnde, "") Then
					lDatBauphaseEnde = BZPData.ProjektData.GetArbeitsTagNachFeiertag(lDatBauphaseEnde)
				End If
			End While
			Return lDatBauphaseEnde

		Catch ex As Exception
			MessageBox.Show("Beschreibung: " & ex.Message & " in DateTimeFunctions.DateBauphaseEnde()", "Fehler...")
		End Try
	End Function

	Public Shared Function GetDateForSQL(pDatIn As Date) As String
		Try
			Dim lDatTest As DateTime
			' If the date's current-culture string parses back, the date is written month first,
			' then day, then four-digit year, joined by literal dots; otherwise the result is an
			' empty string.
			If Date.TryParse(CStr(pDatIn), lDatTest) Then
				GetDateForSQL = pDatIn.ToString("MM.dd.yyyy")
			Else
				GetDateForSQL = ""
			End If
		Catch ex As Exception
			MessageBox.Show("Beschreibung: " & ex.Message & " in DateTimeFunctions.GetDateForSQL()", "Fehler...")
		End Try
	End Function

	Public Shared Function GetDatumLetzterTagMonat(pdatStart As Date) As Date
		Dim ldatCurr As Date = pdatStart
		Try
			' Steps forward until the month changes and then backs up one day, so the result is
			' the month's last day with the start's time of day.
			While DatePart(DateInterval.Month, ldatCurr) = DatePart(DateInterval.Month, pdatStart)
				ldatCurr = DateAdd(DateInterval.Day, 1, ldatCurr)
			End While
			GetDatumLetzterTagMonat = DateAdd(DateInterval.Day, -1, ldatCurr)

		Catch ex As Exception
			MessageBox.Show("Beschreibung: " & ex.Message & " in DateTimeFunctions.GetDatumLetzterTagMonat()", "Fehler...")
		End Try
	End Function

	Public Shared Function GetDatumErsterTagWoche(pdatStart As Date) As Date
		Dim ldatCurr As Date = pdatStart
		Try
			While Weekday(ldatCurr) <> vbMonday
				ldatCurr = DateAdd(DateInterval.Day, -1, ldatCurr)
			End While
			GetDatumErsterTagWoche = ldatCurr

		Catch ex As Exception
			MessageBox.Show("Beschreibung: " & ex.Message & " in DateTimeFunctions.GetDatumLetzterTagMonat()", "Fehler...")
		End Try
	End Function

	''' <summary>
	''' Dauer in Werktagen ohne Feiertage zwischen zwei Daten berechnen.
	''' </summary>
	''' <param name="pdatBeginn">Beginn</param>
	''' <param name="pdatEnde">Ende</param>
	''' <returns>Dauer in Werktagen</returns>
	Public Shared Function GetDauer(pdatBeginn As Date, pdatEnde As Date, Optional pbolWochenendeBerechnen As Boolean _
																= False) As Int32
		' Counts calendar days from start to end inclusively, with rules chosen by the start's
		' weekday: from a weekday, Monday to Friday days that are not holidays count, Saturdays
		' only with pbolWochenendeBerechnen, and a Sunday only if it is the end date and the flag
		' is set; from a weekend day, every day counts, holidays included. Example without
		' holidays: Friday to Monday gives 2, or 3 with the flag; Saturday to Monday gives 3.
		Try
			Dim lintDauer As Int32 = 0
			Dim ldatCurr As Date = pdatBeginn
			While DateTime.Compare(ldatCurr, pdatEnde) <= 0
				If Weekday(pdatBeginn) <> vbSaturday AndAlso Weekday(pdatBeginn) <> vbSunday Then
					If Weekday(ldatCurr) <> vbSaturday AndAlso Weekday(ldatCurr) <> vbSunday _
									 AndAlso Not PlanBZPData.IsFeiertag(ldatCurr, "") Then
						lintDauer += 1
					ElseIf Weekday(ldatCurr) = vbSaturday AndAlso pbolWochenendeBerechnen _
														 OrElse Weekday(ldatCurr) = vbSunday AndAlso _
														 DateTime.Compare(ldatCurr, pdatEnde) = 0 _
														 AndAlso pbolWochenendeBerechnen Then
						lintDauer += 1
					End If
				Else
					lintDauer += 1
				End If
				ldatCurr = DateAdd(DateInterval.Day, 1, ldatCurr)
			End While
			' A count of 0, as for an end before the start, is raised to 1.
			If lintDauer = 0 Then lintDauer = 1
			GetDauer = lintDauer
		Catch ex As Exception
			MessageBox.Show("Beschreibung: " & ex.Message & " in DateTimeFunctions.GetDauer()", "Fehler...")
		End Try
	End Function

	Public Shared Function GetKalenderwoche(pdatDatum As Date) As Int32
		' Weeks start on Monday, and week 1 is the first week with at least four days in the year.
		Return DatePart(DateInterval.WeekOfYear, pdatDatum, vbMonday, FirstWeekOfYear.FirstFourDays)
	End Function

	Public Shared Function GetMonatName(pdatDatum As Date, Optional pbolShortFormat As Boolean = False) As String
		' Month names are German, abbreviated to three letters and a dot on request; May stays Mai
		' in both forms.
		Select Case DatePart(DateInterval.Month, pdatDatum)
			Case 1
				If pbolShortFormat Then
					GetMonatName = "Jan."
				Else
					GetMonatName = "Januar"
				End If
			Case 2
				If pbolShortFormat Then
					GetMonatName = "Feb."
				Else
					GetMonatName = "Februar"
				End If
			Case 3
				If pbolShortFormat Then
					GetMonatName = "Mär."
				Else
					GetMonatName = "März"
				End If
			Case 4
				If pbolShortFormat Then
					GetMonatName = "Apr."
				Else
					GetMonatName = "April"
				End If
			Case 5
				GetMonatName = "Mai"
			Case 6
				If pbolShortFormat Then
					GetMonatName = "Jun."
				Else
					GetMonatName = "Juni"
				End If
			Case 7
				If pbolShortFormat Then
					GetMonatName = "Jul."
				Else
					GetMonatName = "Juli"
				End If
			Case 8
				If pbolShortFormat Then
					GetMonatName = "Aug."
				Else
					GetMonatName = "August"
				End If
			Case 9
				If pbolShortFormat Then
					GetMonatName = "Sep."
				Else
					GetMonatName = "September"
				End If
			Case 10
				If pbolShortFormat Then
					GetMonatName = "Okt."
				Else
					GetMonatName = "Oktober"
				End If
			Case 11
				If pbolShortFormat Then
					GetMonatName = "Nov."
				Else
					GetMonatName = "November"
				End If
			Case 12
				If pbolShortFormat Then
					GetMonatName = "Dez."
				Else
					GetMonatName = "Dezember"
				End If
		End Select
	End Function

	Public Shared Function GetWochentag(pdatDatum As Date, Optional pbolShortFormat As Boolean = False) As String
		' DatePart's default Sunday-first numbering matches the vbMonday to vbSunday constants;
		' short forms are two letters without a dot.
		Select Case DatePart(DateInterval.Weekday, pdatDatum)
			Case vbMonday
				If pbolShortFormat Then
					GetWochentag = "Mo"
				Else
					GetWochentag = "Montag"
				End If
			Case vbTuesday
				If pbolShortFormat Then
					GetWochentag = "Di"
				Else
					GetWochentag = "Dienstag"
				End If
			Case vbWednesday
				If pbolShortFormat Then
					GetWochentag = "Mi"
				Else
					GetWochentag = "Mittwoch"
				End If
			Case vbThursday
				If pbolShortFormat Then
					GetWochentag = "Do"
				Else
					GetWochentag = "Donnerstag"
				End If
			Case vbFriday
				If pbolShortFormat Then
					GetWochentag = "Fr"
				Else
					GetWochentag = "Freitag"
				End If
			Case vbSaturday
				If pbolShortFormat Then
					GetWochentag = "Sa"
				Else
					GetWochentag = "Samstag"
				End If
			Case vbSunday
				If pbolShortFormat Then
					GetWochentag = "So"
				Else
					GetWochentag = "Sonntag"
				End If
		End Select
	End Function

	Public Shared Function GetWochentageMonat(pdatStart As Date) As Int32
		'
		' Anzahl Tage in der Woche welche sich in dem Monat des Datums "pdatStart" befinden.
		' Kein vbSaturday, vbSunday oder Feiertag
		'
		Dim lintCount As Int32 = 0
		Try
			' Any date of a month gives the same count, because counting always starts at the
			' month's first day.
			If DatePart(DateInterval.Day, pdatStart) <> 1 Then
				pdatStart = New Date(DatePart(DateInterval.Year, pdatStart), DatePart(DateInterval.Month, pdatStart), 1)
			End If
			Dim ldatDay As Date = pdatStart
			While DatePart(DateInterval.Month, ldatDay) = DatePart(DateInterval.Month, pdatStart)
				' Counts Monday to Friday days that are not holidays; after an error the result is
				' 0.
				If (DatePart(DateInterval.Weekday, ldatDay) <> vbSaturday) And (DatePart(DateInterval.Weekday, ldatDay) <> vbSunday) AndAlso
					 Not PlanBZPData.IsFeiertag(ldatDay, "") Then
					lintCount += 1
				End If
				ldatDay = DateAdd(DateInterval.Day, 1, ldatDay)
			End While
			Return lintCount
		Catch ex As Exception
			MessageBox.Show("Beschreibung: " & ex.Message & " in DateTimeFunctions.GetWochentageMonat()", "Fehler...")
		End Try
	End Function
End Class
