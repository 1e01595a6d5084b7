' Builds a readable German error text from an exception and its chain of inner exceptions.
' GetExceptions flattens the chain from outer to inner; GetMessages, GetSources and GetStackTraces
' each walk that list and drop duplicate entries, and GetStackTrace shortens every frame to
' namespace, class and method plus its line information. GetErrMsg joins messages, sources and
' traces, can keep only the last 15 trace lines, and returns a short fallback text instead of
' throwing when formatting fails.
Imports System.IO

Namespace Common.Classes
Public Class ErrorHelper

	Public Shared Function GetErrMsg(pEx As Exception, pbolLimitMsg As Boolean) As String
		Dim strRet As String = ""
		Dim strStackTraceLines As List(Of String)
		Dim strStackTrace As String
		Dim ex As Exception

		Try
			' Traces arrive innermost first and are separated by a German end-of-inner-trace
			' marker line.
			strStackTrace = String.Join(vbCrLf & "--- Ende der internen Ausnahmestapelüberwachung ---" & vbCrLf, GetStackTraces(pEx))

			' Normalising CRLF and LF to CR lets a single Split yield one entry per line.
			strStackTrace = strStackTrace.Replace(vbCrLf, vbCr).Replace(vbLf, vbCr)
			strStackTraceLines = strStackTrace.Split(vbCr).ToList()
			' Example: 40 lines with the limit on skips 25, keeps the last 15 and puts "[...]" in
			' front, giving 16 lines.
			If pbolLimitMsg And strStackTraceLines.Count > 15 Then
				strStackTraceLines = strStackTraceLines.Skip(strStackTraceLines.Count - 15).ToList()
				strStackTraceLines.Insert(0, "[...]")
			End If
			strStackTrace = String.Join(vbCrLf, strStackTraceLines)

			strRet = String.Join(vbCrLf & vbCrLf, GetMessages(pEx))
			strRet &= vbCrLf & vbCrLf & "Der Fehler ist an folgender Stelle aufgetaucht:" & vbCrLf
			strRet &= String.Join(", ", GetSources(pEx))
			strRet &= vbCrLf & vbCrLf & strStackTrace

		Catch oEx As Exception
			ex = oEx
			' Any error during formatting yields only its own message, naming GetErrMsg as the
			' location.
			strRet = ex.Message & vbCrLf & vbCrLf & "Der Fehler ist an folgender Stelle aufgetaucht:" & vbCrLf & "ErrorHelper.GetErrMsg"
		End Try

		Return strRet
	End Function

	Private Shared Function GetExceptions(pEx As Exception) As List(Of Exception)
		Dim lstRet As New List(Of Exception)
		Dim lst As New List(Of Exception)
		Dim ex As Exception

		' Nothing gives an empty list, so the other helpers also return empty lists.
		If IsNothing(pEx) Then
			Return lstRet
		End If

		ex = pEx

		' Following InnerException until Nothing puts the outermost exception at index 0.
		While Not IsNothing(ex)
			lst.Add(ex)
			ex = ex.InnerException
		End While

		lstRet = lst

		Return lstRet
	End Function

	Private Shared Function GetMessages(pEx As Exception) As List(Of String)
		Dim lstRet As New List(Of String)
		Dim lst As New List(Of String)
		Dim lstExc As List(Of Exception)
		Dim ex As Exception
		Dim strRet As String
		Dim i As Integer

		lstExc = GetExceptions(pEx)

		For i = 0 To lstExc.Count - 1
			ex = lstExc.Item(i)
			strRet = ex.GetType.Name
			' Every exception after the first is marked as inner.
			If i > 0 Then strRet &= " (Inner Exception)"
			strRet &= vbCrLf & ex.Message

			' File exceptions also report their FileName when one is set.
			If TypeOf ex Is FileNotFoundException Then
				Dim strPath As String = CType(ex, FileNotFoundException).FileName
				If Not String.IsNullOrEmpty(strPath) Then
					strRet &= vbCrLf & "Dateipfad: " & vbCrLf & strPath
				End If
			End If

			If TypeOf ex Is FileLoadException Then
				Dim strPath As String = CType(ex, FileLoadException).FileName
				If Not String.IsNullOrEmpty(strPath) Then
					strRet &= vbCrLf & "Dateipfad: " & vbCrLf & strPath
				End If
			End If

			' Identical texts, e.g. the same message repeated down the chain, are kept once.
			If lst.IndexOf(strRet) < 0 Then
				lst.Add(strRet)
			End If

		Next
		lstRet = lst

		Return lstRet
	End Function

	Private Shared Function GetSources(pEx As Exception) As List(Of String)
		Dim lstRet As New List(Of String)
		Dim lst As New List(Of String)
		Dim lstExc As List(Of Exception)
		Dim ex As Exception

		lstExc = GetExceptions(pEx)

		For Each ex In lstExc
			' Sources are listed in outer-to-inner order without repeats.
			If lst.IndexOf(ex.Source) < 0 Then
				lst.Add(ex.Source)
			End If
		Next
		lstRet = lst

		Return lstRet
	End Function

	Private Shared Function GetStackTraces(pEx As Exception) As List(Of String)
		Dim lstRet As New List(Of String)
		Dim lst As New List(Of String)
		Dim lstExc As List(Of Exception)
		Dim strSt As String

		lstExc = GetExceptions(pEx)

		' Walking backwards puts the innermost trace, where the error began, first; empty traces
		' are skipped.
		For i As Integer = lstExc.Count - 1 To 0 Step -1
			Dim ex As Exception = lstExc(i)
			strSt = GetStackTrace(ex)
			If Not String.IsNullOrEmpty(strSt) And lst.IndexOf(strSt) < 0 Then
				lst.Add(strSt)
			End If
		Next

		lstRet = lst

		Return lstRet
	End Function

	Private Shared Function GetStackTrace(pEx As Exception) As String
		Dim strRet As String = ""
		Dim strTraces() As String
		Dim strTrace, strC As String
		Dim i As Integer
		Dim strL() As String
		Dim lst As List(Of String)
		Dim strM, strN As String

		If IsNothing(pEx) Then Return strRet
		If String.IsNullOrEmpty(pEx.StackTrace) Then Return strRet

		strTrace = pEx.StackTrace.Replace(vbCrLf, vbCr).Replace(vbLf, vbCr)
		strTraces = strTrace.Split(vbCr)
		lst = New List(Of String)

		For Each strC In strTraces
			strM = strC
			' InStr is 1-based, so i - 1 characters come before the "(".
			i = InStr(strM, "(")
			If i > 0 Then
				strM = Left(strC, i - 1)
			End If

			i = InStrRev(strM, " ")
			If i > 0 Then
				strM = Mid(strM, i + 1)
			End If

			strL = strM.Split("."c)
			strN = ""
			If strL.Length > 2 Then
				strN = strL(0) & " - "
			End If
			If strL.Length > 1 Then
				strN &= strL(strL.Length - 2) & "."
			End If
			If strL.Length > 0 Then
				strN &= strL(strL.Length - 1)
			End If

			strM = ""
			i = InStrRev(strC, ":")
			' A backslash after the last colon means the colon belongs to a path, so no suffix is
			' added.
			If i > 0 And InStr(Mid(strC, i + 1), "\") <= 0 Then
				strM = Mid(strC, i + 1).TrimEnd("."c)
			End If

			strC = strN
			If Not String.IsNullOrEmpty(strM) Then
				strC &= ": " & strM
			End If
			lst.Add(strC)
		Next strC

		strRet = String.Join(vbCrLf, lst)

		Return strRet
	End Function

End Class
End Namespace
