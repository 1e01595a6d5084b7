Imports System.IO
Imports System.Security.Permissions


Namespace Common.Classes
    Public Class ErrorHelper
		''' <summary>
		''' Joins the messages of the exception and its inner exceptions, their sources, and the
		''' condensed stack traces. It never throws; on its own failure it returns just that
		''' failure's message.
		''' </summary>
		Public Shared Function GetErrMsg(ByVal pEx As Exception, ByVal pbolLimitMsg As Boolean) As String
			'Gibt alle benötigten Fehlerinformationen eines Fehlers zurück
			Dim strErrMsg As String

			strErrMsg = ""
			Try
				'Kompletten Fehler zusammensetzen
				Dim strStackTrace As String
				' GetStackTraces delivers the innermost trace first, and the separator line sits
				' between the traces.
				strStackTrace = String.Join(vbCrLf & "--- Ende der internen Ausnahmestapelüberwachung ---" & vbCrLf, GetStackTraces(pEx))
				' All line-break styles become vbCr, so the Split gives one entry per line.
				strStackTrace = strStackTrace.Replace(vbCrLf, vbCr).Replace(vbLf, vbCr)
				Dim lstStackTrace As List(Of String)
				lstStackTrace = strStackTrace.Split(vbCr).ToList
				' Keeps only the last 15 lines, separator lines included. For example, 40 lines
				' skip 25, keep 15 and gain a leading "[...]", giving 16.
				If pbolLimitMsg And lstStackTrace.Count > 15 Then
					lstStackTrace = lstStackTrace.Skip(lstStackTrace.Count - 15).ToList
					lstStackTrace.Insert(0, "[...]")
				End If
				strStackTrace = String.Join(vbCrLf, lstStackTrace)
				strErrMsg = String.Concat(String.Join(vbCrLf & vbCrLf, GetMessages(pEx)), vbCrLf & vbCrLf & "Der Fehler ist an folgender Stelle aufgetaucht:" & vbCrLf, String.Join(", ", GetSources(pEx)), vbCrLf & vbCrLf, strStackTrace)
			Catch ex As Exception
				strErrMsg = ex.Message & vbCrLf & vbCrLf & "Der Fehler ist an folgender Stelle aufgetaucht:" & vbCrLf & "ErrorHelper.GetErrMsg"
			End Try

			Return strErrMsg
		End Function

		''' <summary>
		''' Returns the outer exception first, then each InnerException in order. The list is empty
		''' for Nothing.
		''' </summary>
		Private Shared Function GetExceptions(ByVal pEx As Exception) As List(Of Exception)
			Dim lstExceptions As New List(Of Exception)
			If IsNothing(pEx) Then Return lstExceptions
			Dim ex As Exception
			Dim pEx_mod As New List(Of Exception)
			ex = pEx
			While Not IsNothing(ex)
				pEx_mod.Add(ex)
				ex = ex.InnerException
			End While
			lstExceptions = pEx_mod
			Return lstExceptions
		End Function

		Private Shared Function GetMessages(ByVal pEx As Exception) As List(Of String)
			'Errechnet die Fehler-Meldungen. Die Rückgabe erfolgt als Liste (enthält evtl. auch innere Fehler)
			Dim lstErrMsgs As New List(Of String)
			Dim lstMessages As New List(Of String)
			Dim lstExceptions As List(Of Exception)
			lstExceptions = GetExceptions(pEx)
			For i As Integer = 0 To lstExceptions.Count - 1
				Dim ex As Exception
				ex = lstExceptions(i)

				Dim strMessage As String
				strMessage = ex.GetType.Name
				' Index 0 is the outer exception; every later entry is marked as inner.
				If i > 0 Then strMessage += " (Inner Exception)"
				strMessage += vbCrLf & ex.Message
				If TypeOf (ex) Is IO.FileNotFoundException Then
					Dim strFileName As String = DirectCast(ex, IO.FileNotFoundException).FileName
					If Not String.IsNullOrEmpty(strFileName) Then
						strMessage += vbCrLf & "Dateipfad: " & vbCrLf & strFileName
					End If
				End If
				If TypeOf (ex) Is IO.FileLoadException Then
					Dim strFileName As String = DirectCast(ex, IO.FileLoadException).FileName
					If Not String.IsNullOrEmpty(strFileName) Then
						strMessage += vbCrLf & "Dateipfad: " & vbCrLf & strFileName
					End If
				End If

				' Identical text, meaning the same type, message and file, is listed once.
				If lstMessages.IndexOf(strMessage) < 0 Then
					lstMessages.Add(strMessage)
				End If
			Next

			lstErrMsgs = lstMessages
			Return lstErrMsgs
		End Function

		Private Shared Function GetSources(ByVal pEx As Exception) As List(Of String)
			'Errechnet die Source der Exceptions.
			'Die Rückgabe erfolgt als Liste (enthält evtl. auch innere Fehler)
			Dim lstErrMsgs As New List(Of String)
			Dim lstSources As New List(Of String)
			Dim lstExceptions As List(Of Exception)
			lstExceptions = GetExceptions(pEx)
			For Each ex As Exception In lstExceptions
				' Repeated sources are listed once.
				If lstSources.IndexOf(ex.Source) < 0 Then
					lstSources.Add(ex.Source)
				End If
			Next

			lstErrMsgs = lstSources
			Return lstErrMsgs
		End Function

		Private Shared Function GetStackTraces(ByVal pEx As Exception) As List(Of String)
			'Die StackTraces beginnen beim letzten inneren Fehler
			'Duplikate (=mehrfache StackTraces) sollen nicht auftreten
			Dim lstErrMsgs As New List(Of String)
			Dim lstStackTraces As New List(Of String)
			Dim lstExceptions As List(Of Exception)
			lstExceptions = GetExceptions(pEx)
			' Walks from the innermost exception outwards. Empty and repeated traces are skipped.
			For i As Integer = lstExceptions.Count - 1 To 0 Step -1
				Dim ex As Exception
				ex = lstExceptions(i)

				Dim strStackTrace As String
				strStackTrace = GetStackTrace(ex)
				If Not String.IsNullOrEmpty(strStackTrace) And lstStackTraces.IndexOf(strStackTrace) < 0 Then
					lstStackTraces.Add(strStackTrace)
				End If
			Next

			lstErrMsgs = lstStackTraces
			Return lstErrMsgs
		End Function
		Private Shared Function GetStackTrace(ByVal pEx As Exception) As String
			Dim strStackTrace As String
			strStackTrace = ""
			If IsNothing(pEx) Then Return (strStackTrace)
			If String.IsNullOrEmpty(pEx.StackTrace) Then Return (strStackTrace)
			Dim strStackTrace1 As String = pEx.StackTrace.Replace(vbCrLf, vbCr).Replace(vbLf, vbCr)
			Dim tempStack As String() = strStackTrace1.Split(New Char() {CChar(vbCr)})
			Dim stackLines As New List(Of String)
			For Each strLine As String In tempStack
				Dim strLineMethod As String
				strLineMethod = strLine
				Dim i As Integer

				'Sprachabhängige Fehlermeldungen (englisch, ...)
				'en-EN:  "  at ModuleName.FunctionName(params(*))"
				'de-DE:  "  bei ModuleName.FunctionName(params(*))"

				'Die Parameterliste ab "(" abschneiden
				i = InStr(strLineMethod, "(")
				' The parameter list is cut first, so spaces inside it cannot affect the
				' last-space search below.
				If i > 0 Then
					strLineMethod = Left(strLine, i - 1) 'Das, was links vom "(" steht übernehmen
				End If

				'Alle führenden Leerzeichen und den Text "  bei " entfernen (bei sprachabhängige ERR-Meldungen)
				i = InStrRev(strLineMethod, " ")
				' The text after the last space drops the indentation and the language-dependent
				' "at"/"bei" prefix.
				If i > 0 Then
					strLineMethod = Mid(strLineMethod, i + 1)
				End If

				'523 Die Namensteile (Module) auflösen
				Dim stack As String() = strLineMethod.Split(New Char() {"."c})

				'524 Die letzten Namensteile wählen, z.B. Module.FunkionName, entsprechend der neuen Struktur
				Dim strStackMethod As String
				strStackMethod = ""
				' The first part becomes a prefix only with three or more parts, and the parts
				' between are dropped.
				If stack.Length > 2 Then
					strStackMethod = stack(0) & " - "	'Port-Namen voranstellen
				End If
				If stack.Length > 1 Then
					strStackMethod = strStackMethod & stack(stack.Length - 2) & "." 'Modul-Name (Klasse). evtl. vorhandene Port-Namen beachten
				End If
				If stack.Length > 0 Then
					strStackMethod = strStackMethod & stack(stack.Length - 1) 'Methoden-Name (Eigenschaft). evtl. vorhandene Port-Namen beachten
				End If

				'Pfadkomponenten, rechts nahe "(" befindlich werden abgeschnitten, nur der Dateiname bleibt übrig
				Dim strStackInfo As String
				strStackInfo = ""
				i = InStrRev(strLine, ":")
				' Taken only when no backslash follows the last colon. Frames without file
				' information get no suffix.
				If i > 0 And InStr(Mid(strLine, i + 1), "\") <= 0 Then
					strStackInfo = Mid(strLine, i + 1).TrimEnd("."c)  'Dateiname, Zeilennummer. evtl. vorhandene Port-Namen beachten
				End If

				Dim strStackLine As String
				strStackLine = strStackMethod
				If Not String.IsNullOrEmpty(strStackInfo) Then
					strStackLine = strStackLine & ": " & strStackInfo
				End If

				stackLines.Add(strStackLine)
			Next

			strStackTrace = String.Join(vbCrLf, stackLines)
			Return (strStackTrace)
		End Function

	End Class
End Namespace
