' Turns an exception and its inner-exception chain into one readable text. GetExceptions lists the
' chain outermost first, and GetMessages, GetSources and GetStackTraces each read that list.
' GetErrMsg joins the message blocks, the distinct sources and the condensed traces in that order.
' TruncateErrMsg cuts such text at its first blank line, which keeps the first message block
' unless a message itself holds a blank line.
Imports System.IO

Namespace Common.VB.Classes
Public Class ErrorHelper

	''' <summary>
	''' Any failure while building the text is caught and turned into a short text naming this
	''' method. A Nothing exception gives just the headings with empty parts.
	''' </summary>
	Public Shared Function GetErrMsg(pEx As Exception, pbolLimitMsg As Boolean) As String
		Dim res As String = ""
		Try
			' StackTrace string ermitteln
			Dim strStackTrace As String = String.Join(vbCrLf & "--- Ende der internen Ausnahmestapelüberwachung ---" & vbCrLf, GetStackTraces(pEx))

			' max. 15 Zeilen übernehmen
			Dim lstCommands As List(Of String) = strStackTrace.Replace(vbCrLf, vbCr).Replace(vbLf, vbCr).Split(vbCr).ToList
			' With the limit on, 40 lines lose their first 25 and "[...]" goes in front, giving
			' 16. As the innermost trace comes first, the kept tail lies at the outer end of the
			' chain.
			If pbolLimitMsg And lstCommands.Count > 15 Then
				lstCommands = lstCommands.Skip(lstCommands.Count - 15).ToList
				lstCommands.Insert(0, "[...]")
			End If
			strStackTrace = String.Join(vbCrLf, lstCommands)

			' Fehlermeldungen und Code zusammenstellen
			res = String.Join(vbCrLf & vbCrLf, GetMessages(pEx)) &
				vbCrLf & vbCrLf & "Der Fehler ist an folgender Stelle aufgetaucht:" &
				vbCrLf & String.Join(", ", GetSources(pEx)) & vbCrLf & vbCrLf & strStackTrace
		Catch ex As Exception
			res = ex.Message & vbCrLf & vbCrLf & "Der Fehler ist an folgender Stelle aufgetaucht:" & vbCrLf & "ErrorHelper.GetErrMsg"
		End Try
		Return res
	End Function

	''' <summary>
	''' Walks along InnerException, outermost first, and returns an empty list for Nothing.
	''' </summary>
	Private Shared Function GetExceptions(pEx As Exception) As List(Of Exception)
		Dim res As New List(Of Exception)
		If IsNothing(pEx) = False Then
			' Exceptions ermitteln
			Dim lstExceptions As New List(Of Exception)
			Dim ex As Exception = pEx
			Do While IsNothing(ex) = False
				lstExceptions.Add(ex)
				ex = ex.InnerException
			Loop
			res = lstExceptions
		End If
		Return res
	End Function

	Private Shared Function GetMessages(pEx As Exception) As List(Of String)
		Dim res As New List(Of String)

		' ermitteln
		Dim lstMessages As New List(Of String)
		Dim lstExceptions As List(Of Exception) = GetExceptions(pEx)
		Dim intCount As Integer = lstExceptions.Count - 1
		' Each block is the type name, marked as inner after the first, then the message and, for
		' file load or not-found errors, the file path. Identical blocks are kept once.
		For intIndex As Integer = 0 To intCount
			Dim ex As Exception = lstExceptions(intIndex)

			' Typenname
			Dim strMsg As String = ex.GetType.Name
			If intIndex > 0 Then strMsg = strMsg & " (Inner Exception)"

			' Meldung hinzufügen
			strMsg = strMsg & vbCrLf & ex.Message

			' FileNotFound-Informationen
			If TypeOf ex Is FileNotFoundException Then
				Dim strFileName As String = DirectCast(ex, FileNotFoundException).FileName
				If String.IsNullOrEmpty(strFileName) = False Then
					strMsg &= vbCrLf & "Dateipfad: " & vbCrLf & strFileName
				End If
			End If

			' FileLoad-Informationen
			If TypeOf ex Is FileLoadException Then
				Dim strFileName As String = DirectCast(ex, FileLoadException).FileName
				If String.IsNullOrEmpty(strFileName) = False Then
					strMsg &= vbCrLf & "Dateipfad: " & vbCrLf & strFileName
				End If
			End If

			' Meldungen nur einmal hinzufügen
			If lstMessages.IndexOf(strMsg) < 0 Then lstMessages.Add(strMsg)
		Next

		' Ergebnis übergeben
		res = lstMessages

		Return res
	End Function

	Private Shared Function GetSources(pEx As Exception) As List(Of String)
		Dim res As New List(Of String)

		' ermitteln
		Dim lstSources As New List(Of String)
		Dim lstExceptions As List(Of Exception) = GetExceptions(pEx)
		For Each ex As Exception In lstExceptions
			' Each source is kept once, in chain order. A Nothing Source is kept too and joins as
			' empty.
			If lstSources.IndexOf(ex.Source) < 0 Then lstSources.Add(ex.Source)
		Next
		res = lstSources
		Return res
	End Function

	''' <summary>
	''' Stacktrace aus einer Exception extrahieren und für die Ausgabe formatisieren
	''' </summary>
	''' <param name="pEx">die Exception</param>
	''' <returns>Stacktrace</returns>
	Private Shared Function GetStackTrace(pEx As Exception) As String
		Dim res As String = ""
		If IsNothing(pEx) = False AndAlso String.IsNullOrEmpty(pEx.StackTrace) = False Then
			' Zeilen Array ausgeben
			Dim strLines() As String = pEx.StackTrace.Replace(vbCrLf, vbCr).Replace(vbLf, vbCr).Split(vbCr)

			' Daten sammeln und mit Context verknüpfen
			Dim lstStackTrace As New List(Of String)
			For Each strLine As String In strLines

				' Zeile splitten in Prozedur und Zeilennummer
				' vor "(" abschneiden (falls möglich)
				Dim strProcLine As String = strLine
				' Left keeps what comes before the parameter list, and InStrRev then drops the
				' leading word such as "at".
				Dim intPos As Integer = InStr(strProcLine, "(")
				If intPos > 0 Then strProcLine = Left(strLine, intPos - 1)
				' vor letzten Leerzeichen abschneiden (falls möglich)
				intPos = InStrRev(strProcLine, " ")
				If intPos > 0 Then strProcLine = Mid(strProcLine, intPos + 1)

				' Namespace entfernen
				Dim arrTypes() As String = strProcLine.Split(".")
				Dim strProc As String = ""
				' Three or more parts keep the first and the last two. Two parts give Type.Method,
				' and one part stays as it is.
				If arrTypes.Length > 2 Then strProc = arrTypes(0) & " - "
				If arrTypes.Length > 1 Then strProc = strProc & arrTypes(arrTypes.Length - 2) & "."
				If arrTypes.Length > 0 Then strProc = strProc & arrTypes(arrTypes.Length - 1)

				' Zeilennummer ermitteln
				Dim strLineNo As String = ""
				intPos = InStrRev(strLine, ":")
				' A backslash after the last colon means that colon belongs to a drive letter, so
				' no number is taken. Trailing dots are trimmed.
				If intPos > 0 And InStr(Mid(strLine, intPos + 1), "\") <= 0 Then strLineNo = Mid(strLine, intPos + 1).TrimEnd(".")

				' zusammenfügen und zum Ergebnis hinzufügen
				Dim strAdd As String = strProc
				If String.IsNullOrEmpty(strLineNo) = False Then strAdd = strAdd & ": " & strLineNo
				lstStackTrace.Add(strAdd)
			Next

			' Stacktrace zusammenfügen
			res = String.Join(vbCrLf, lstStackTrace)
		End If
		Return res
	End Function

	''' <summary>
	''' Stacktrace aus allen Exceptions zusammenstellen
	''' </summary>
	''' <param name="pEx">die Exception</param>
	''' <returns>StackTrace</returns>
	Private Shared Function GetStackTraces(pEx As Exception) As List(Of String)
		Dim res As New List(Of String)

		' Daten und Stacktraces ermitteln
		Dim lstStackTraces As New List(Of String)
		Dim lstExceptions As List(Of Exception) = GetExceptions(pEx)
		' Goes innermost first, so in GetErrMsg the deepest trace leads. Empty traces and exact
		' repeats are skipped.
		For intIndex As Integer = lstExceptions.Count - 1 To 0 Step -1
			' Stacktrace eintragen
			Dim strStackTrace As String = GetStackTrace(lstExceptions(intIndex))
			If String.IsNullOrEmpty(strStackTrace) = False And lstStackTraces.IndexOf(strStackTrace) < 0 Then
				lstStackTraces.Add(strStackTrace)
			End If
		Next

		' Ergebnis zusammenstellen
		res = lstStackTraces

		Return res
	End Function
	''' <summary>
	''' Returns the text before the first CRLF CRLF. Null, empty or single-block text comes back
	''' unchanged.
	''' </summary>
	Public Shared Function TruncateErrMsg(pstrErrMsg As String) As String

		If String.IsNullOrEmpty(pstrErrMsg) = True Then Return pstrErrMsg
		If pstrErrMsg.Contains(vbCrLf & vbCrLf) = False Then Return pstrErrMsg

		Return pstrErrMsg.Substring(0, pstrErrMsg.IndexOf(vbCrLf & vbCrLf))

	End Function

End Class
End Namespace
