' Turns an exception and its chain of inner exceptions into one German-language report text.
' GetExceptions flattens the chain outermost first. GetMessages, GetSources and GetStackTraces
' each walk that list and drop exact duplicates. GetErrMsg joins their results as message blocks,
' a source line and a shortened stack trace. TruncateErrMsg cuts such a report back to the text
' before the first blank line, which is the outermost exception's type name and message when that
' message holds no blank line itself.
Imports System.IO

Namespace Common.VB.Classes
Public Class ErrorHelper

  Public Shared Function GetErrMsg(pEx As Exception, Optional pbolLimitMsg As Boolean = False) As String
    Dim strErrMsg As String = ""
    Try
      ' StackTraces der Exception und der Inner-Exceptions ermitteln
      Dim strStackTraces As String = String.Join(vbCrLf + "--- Ende der internen Ausnahmestapelüberwachung ---" + vbCrLf, ErrorHelper.GetStackTraces(pEx))

      ' StackTraces als Liste formatieren
      strStackTraces = strStackTraces.Replace(vbCrLf, vbCr).Replace(vbLf, vbCr)
      Dim lisStackTraces As List(Of String) = strStackTraces.Split(vbCr).ToList

      ' Zu viele Zeilen abschneiden
      If pbolLimitMsg And lisStackTraces.Count > 15 Then
        lisStackTraces = lisStackTraces.Skip(lisStackTraces.Count - 15).ToList
        lisStackTraces.Insert(0, "[...]")
      End If

      ' Liste zusammen führen
      strStackTraces = String.Join(vbCrLf, lisStackTraces)

      ' Messages der Exception und der Inner-Exceptions ermitteln
      ' Sources der Exception und der Inner-Exceptions ermitteln
      strErrMsg = String.Join(vbCrLf + vbCrLf, ErrorHelper.GetMessages(pEx)) + vbCrLf + vbCrLf +
                  "Der Fehler ist an folgender Stelle aufgetaucht:" + vbCrLf +
                  String.Join(", ", ErrorHelper.GetSources(pEx)) + vbCrLf + vbCrLf +
                  strStackTraces

    Catch obEx As Exception
      strErrMsg = obEx.Message + vbCrLf + vbCrLf +
                  "Der Fehler ist an folgender Stelle aufgetaucht:" + vbCrLf +
                  "ErrorHelper.GetErrMsg"
    End Try

    Return strErrMsg
  End Function

  ''' <summary>
  ''' Returns the exception followed by each inner exception down to the innermost; a null argument
  ''' gives an empty list, so the callers need no null check.
  ''' </summary>
  Private Shared Function GetExceptions(pEx As Exception) As List(Of Exception)
    Dim lisExeptions As List(Of Exception) = New List(Of Exception)
    If IsNothing(pEx) = False Then

      Dim lisExeptionsTemp As List(Of Exception) = New List(Of Exception)
      Dim objException As Exception = pEx
      Do Until IsNothing(objException)
        lisExeptionsTemp.Add(objException)
        objException = objException.InnerException
      Loop
      lisExeptions = lisExeptionsTemp
    End If
    Return lisExeptions
  End Function

  ''' <summary>
  ''' Each entry is the type name, marked "(Inner Exception)" after the first, then the message and,
  ''' for file-not-found or file-load exceptions, the file name; an entry equal to an earlier one is
  ''' skipped.
  ''' </summary>
  Private Shared Function GetMessages(pEx As Exception) As List(Of String)
    Dim lisMessages As List(Of String) = New List(Of String)
    Dim lisMessagesTemp As List(Of String) = New List(Of String)
    Dim lisExeptions As List(Of Exception) = ErrorHelper.GetExceptions(pEx)
    For intFor As Integer = 0 To lisExeptions.Count - 1
      Dim objException As Exception = lisExeptions(intFor)

      Dim strMessage As String = objException.GetType().Name
      If intFor > 0 Then strMessage += " (Inner Exception)"
      strMessage = strMessage + vbCrLf + objException.Message

      Dim objFileNotFound As FileNotFoundException = TryCast(objException, FileNotFoundException)
      If objFileNotFound IsNot Nothing Then
        Dim strFileName As String = CType(objException, FileNotFoundException).FileName
        If (Not String.IsNullOrEmpty(strFileName)) Then
          strMessage = strMessage + vbCrLf + "Dateipfad: " + vbCrLf + strFileName
        End If
      End If

      Dim objFileLoad As FileLoadException = TryCast(objException, FileLoadException)
      If objFileLoad IsNot Nothing Then
        Dim strFileName As String = CType(objException, FileLoadException).FileName
        If (Not String.IsNullOrEmpty(strFileName)) Then
          strMessage = strMessage + vbCrLf + "Dateipfad: " + vbCrLf + strFileName
        End If
      End If

      If lisMessagesTemp.IndexOf(strMessage) < 0 Then lisMessagesTemp.Add(strMessage)
    Next
    lisMessages = lisMessagesTemp
    Return lisMessages
  End Function

  ''' <summary>
  ''' Keeps the Source of each exception in chain order, once each, so a source shared by several
  ''' exceptions appears once in the report's comma-separated line.
  ''' </summary>
  Private Shared Function GetSources(pEx As Exception) As List(Of String)
    Dim lisSources As List(Of String) = New List(Of String)
    Dim lisSourcesTemp As List(Of String) = New List(Of String)
    Dim lisExeptions As List(Of Exception) = ErrorHelper.GetExceptions(pEx)
    For Each ex As Exception In lisExeptions
      If lisSourcesTemp.IndexOf(ex.Source) < 0 Then lisSourcesTemp.Add(ex.Source)
    Next
    lisSources = lisSourcesTemp
    Return lisSources
  End Function

  Private Shared Function GetStackTrace(pEx As Exception) As String
    Dim strStackTrace As String = ""
    If Not IsNothing(pEx) Then
      If Not String.IsNullOrEmpty(pEx.StackTrace) Then
        ' StackTrace formatieren
        Dim byTraceLines() As String = pEx.StackTrace.Replace(vbCrLf, vbCr).Replace(vbLf, vbCr).Split(vbCr)

        Dim lisTraceLines As List(Of String) = New List(Of String)
        For Each strLine As String In byTraceLines
          Dim strTraceLine As String = strLine
          ' Evtl. Code-Pfad abschneiden
          Dim intPos As Integer = InStr(strTraceLine, "(")
          If intPos > 0 Then strTraceLine = Left(strLine, intPos - 1)
          ' Evtl. Parameterpfad abschneiden
          intPos = InStrRev(strTraceLine, " ")
          If intPos > 0 Then strTraceLine = Mid(strTraceLine, intPos + 1)
          ' Namespace abschneiden (stattdessen ggf. Projektnamen voranstellen)
          Dim byTemp() As String = strTraceLine.Split(".")
          Dim strTemp As String = ""
          If byTemp.Length > 2 Then strTemp = byTemp(0) + " - "
          If byTemp.Length > 1 Then strTemp = strTemp + byTemp(byTemp.Length - 2) + "."
          If byTemp.Length > 0 Then strTemp = strTemp + byTemp(byTemp.Length - 1)
          strTraceLine = strTemp
          ' Evtl. Code-Datei und Zeilennummer ermitteln
          Dim strCodeFileAndLine As String = ""
          intPos = InStrRev(strLine, ":", , CompareMethod.Binary)
          ' The text after the last colon counts as a position only when it contains no backslash,
          ' so the colon of a drive path such as "C:\..." is not taken for one.
          If intPos > 0 And InStr(Mid(strLine, intPos + 1), "\") <= 0 Then
            strCodeFileAndLine = Mid(strLine, intPos + 1).TrimEnd(".")
          End If
          ' Code-Datei und Zeilennummer an Ablaufverfolgung anhängen
          Dim strTraceLine_New As String = strTraceLine
          If Not String.IsNullOrEmpty(strCodeFileAndLine) Then strTraceLine_New = strTraceLine_New + ": " + strCodeFileAndLine
          lisTraceLines.Add(strTraceLine_New)
        Next
        strStackTrace = String.Join(vbCrLf, lisTraceLines)
      End If
    End If
    Return strStackTrace
  End Function

  Private Shared Function GetStackTraces(pEx As Exception) As List(Of String)
    Dim lisStackTraces As List(Of String) = New List(Of String)

    Dim lisStackTracesTemp As List(Of String) = New List(Of String)
    Dim lisExeptions As List(Of Exception) = ErrorHelper.GetExceptions(pEx)
    ' Walks the chain from the innermost exception outward, so the report lists the deepest trace
    ' first; empty traces and repeats of an earlier trace are left out.
    For intFor As Integer = lisExeptions.Count - 1 To 0 Step -1
      Dim strStackTrace As String = ErrorHelper.GetStackTrace(lisExeptions(intFor))
      If Not String.IsNullOrEmpty(strStackTrace) And lisStackTracesTemp.IndexOf(strStackTrace) < 0 Then lisStackTracesTemp.Add(strStackTrace)
    Next
    lisStackTraces = lisStackTracesTemp
    Return lisStackTraces
  End Function

  ''' <summary>
  ''' Returns null or empty input unchanged and returns text without a blank line whole; otherwise
  ''' it returns everything before the first CRLF CRLF pair, which in a GetErrMsg report is the
  ''' first message block.
  ''' </summary>
  Public Shared Function TruncateErrMsg(pstrErrMsg As String) As String
    If String.IsNullOrEmpty(pstrErrMsg) OrElse Not pstrErrMsg.Contains(vbCrLf & vbCrLf) Then
      Return pstrErrMsg
    Else
      Return pstrErrMsg.Substring(0, pstrErrMsg.IndexOf(vbCrLf & vbCrLf))
    End If

  End Function

End Class
End Namespace
