' Builds a readable German error report from an exception and its chain of inner exceptions.
' GetErrMsg walks the chain through GetExceptions and joins three parts: the deduplicated messages
' (outermost first), the distinct Source values, and simplified stack traces ordered innermost
' first. A German separator line divides the stack traces. TruncateErrMsg later cuts such a report
' back to its first block.
Imports System.IO

Namespace Common.VB.Classes

Public Class ErrorHelper

  Public Sub New()
  End Sub

  Public Shared Function GetErrMsg(ByVal pEx As System.Exception, ByVal pbolLimitMsg As Boolean) As String
    Dim strErrMsg As String = ""

    Try
      Dim strStackTrace As String = String.Join(vbNewLine & "--- Ende der internen Ausnahmestapelüberwachung ---" & vbNewLine, ErrorHelper.GetStackTraces(pEx))
      ' CRLF and lone LF are both turned into CR, so the split yields one entry per line whatever
      ' line endings the traces used. The separator text also becomes its own line and counts
      ' toward the 15.
      strStackTrace = strStackTrace.Replace(vbNewLine, vbCr).Replace(vbLf, vbCr)
      Dim listStackTraceIters As List(Of String) = strStackTrace.Split(vbCr).ToList()
      If pbolLimitMsg And listStackTraceIters.Count > 15 Then
        listStackTraceIters = listStackTraceIters.Skip(listStackTraceIters.Count - 15).ToList()
        listStackTraceIters.Insert(0, "[...]")
      End If
      strStackTrace = String.Join(vbNewLine, listStackTraceIters)

      strErrMsg = String.Join(vbNewLine & vbNewLine, ErrorHelper.GetMessages(pEx)) + vbNewLine + vbNewLine & "Der Fehler ist an folgender Stelle aufgetaucht:" & vbNewLine & String.Join(", ", ErrorHelper.GetSources(pEx)) & vbNewLine & vbNewLine & strStackTrace
    Catch ex As Exception
      ' The fallback shows the helper's own failure message, not the original exception.
      strErrMsg = ex.Message + vbNewLine + vbNewLine & "Der Fehler ist an folgender Stelle aufgetaucht:" & vbNewLine & "ErrorHelper.GetErrMsg"
    End Try

    Return strErrMsg
  End Function

  ''' <summary>
  ''' Returns the exception followed by each InnerException in turn, with the outermost at index 0;
  ''' Nothing gives an empty list. Only the single InnerException chain is followed.
  ''' </summary>
  Private Shared Function GetExceptions(ByVal pEx As System.Exception) As List(Of System.Exception)
    Dim listExceptions As New List(Of System.Exception)()

    If IsNothing(pEx) Then Return listExceptions

    Dim listExceptionsTemp As New List(Of System.Exception)()
    Dim expCurrent As System.Exception = pEx
    Do While Not IsNothing(expCurrent)
      listExceptionsTemp.Add(expCurrent)
      expCurrent = expCurrent.InnerException
    Loop
    listExceptions = listExceptionsTemp

    Return listExceptions
  End Function

  ''' <summary>
  ''' Each entry is the type name, marked "(Inner Exception)" for all but the outermost, then a
  ''' newline and the message. The file path is added for file-not-found and file-load errors.
  ''' </summary>
  Private Shared Function GetMessages(ByVal pEx As System.Exception) As List(Of String)
    Dim listMessages As New List(Of String)()

    Dim listMessagesTemp As New List(Of String)()
    Dim listExceptions As List(Of System.Exception) = ErrorHelper.GetExceptions(pEx)
    For intIter As Integer = 0 To listExceptions.Count - 1
      Dim expCurrent As System.Exception = listExceptions(intIter)
      Dim strMsg As String = expCurrent.[GetType]().Name
      If intIter > 0 Then
        strMsg &= " (Inner Exception)"
      End If
      strMsg &= vbNewLine & expCurrent.Message
      If TypeOf expCurrent Is System.IO.FileNotFoundException Then
        Dim fileExcp As IO.FileNotFoundException = DirectCast(expCurrent, IO.FileNotFoundException)
        Dim strFilePath As String = fileExcp.FileName
        If Not String.IsNullOrEmpty(strFilePath) Then strMsg = strMsg & vbNewLine & "Dateipfad: " & vbNewLine & strFilePath
      End If
      If TypeOf expCurrent Is System.IO.FileLoadException Then
        Dim fileExcp As IO.FileLoadException = DirectCast(expCurrent, IO.FileLoadException)
        Dim strFilePath As String = fileExcp.FileName
        If Not String.IsNullOrEmpty(strFilePath) Then strMsg = strMsg & vbNewLine & "Dateipfad: " & vbNewLine & strFilePath
      End If
      ' Entries with the same type, message and path are kept once, at their first position.
      If listMessagesTemp.IndexOf(strMsg) < 0 Then listMessagesTemp.Add(strMsg)
    Next
    listMessages = listMessagesTemp

    Return listMessages
  End Function

  ''' <summary>
  ''' A null Source is added at most once, because IndexOf finds an earlier Nothing entry.
  ''' </summary>
  Private Shared Function GetSources(ByVal pEx As System.Exception) As List(Of String)
    Dim listSources As New List(Of String)()

    Dim listSourcesTemp As New List(Of String)()
    Dim listExceptions As List(Of System.Exception) = ErrorHelper.GetExceptions(pEx)
    For Each expItem As System.Exception In listExceptions
      If listSourcesTemp.IndexOf(expItem.Source) < 0 Then listSourcesTemp.Add(expItem.Source)
    Next
    listSources = listSourcesTemp

    Return listSources
  End Function

  Private Shared Function GetStackTrace(ByVal pEx As System.Exception) As String
    Dim strStackTraceSimplified As String = ""

    If IsNothing(pEx) Then Return strStackTraceSimplified
    If String.IsNullOrEmpty(pEx.StackTrace) Then Return strStackTraceSimplified

    Dim strStackTrace As String = pEx.StackTrace.Replace(vbNewLine, vbCr).Replace(vbLf, vbCr)
    Dim arrTraceIters() As String = strStackTrace.Split(vbCr)
    Dim listTraceIters As New List(Of String)()
    For Each strItem As String In arrTraceIters
      Dim strIter As String = strItem
      Dim intPosA As Integer = InStr(strIter, "(")
      If intPosA > 0 Then strIter = Microsoft.VisualBasic.Left(strItem, (intPosA - 1))
      Dim intPosB As Integer = InStrRev(strIter, " ")
      If intPosB > 0 Then strIter = Mid(strIter, intPosB + 1)
      Dim arrTraceIterParts() As String = strIter.Split(New Char() {"."c})
      Dim strClassMeth As String = ""
      ' Only the first segment and the last two are kept, so middle namespace segments drop out.
      If arrTraceIterParts.Length > 2 Then strClassMeth = arrTraceIterParts(0) & " - "
      If arrTraceIterParts.Length > 1 Then strClassMeth = strClassMeth & arrTraceIterParts(arrTraceIterParts.Length - 2) & "."
      If arrTraceIterParts.Length > 0 Then strClassMeth = strClassMeth & arrTraceIterParts(arrTraceIterParts.Length - 1)
      Dim strFileLineNo As String = ""
      Dim intPosFile As Integer = InStrRev(strItem, ":")        'C:\xyz\abc.vb:line 800
      ' The backslash test rejects a colon that belongs to a drive letter; a line ending in
      ' "C:\x.vb" leaves "\x.vb", so no suffix is added. TrimEnd removes a trailing period.
      If intPosFile > 0 And InStr(Mid(strItem, intPosFile + 1), "\") <= 0 Then strFileLineNo = Mid(strItem, intPosFile + 1).TrimEnd(".")
      Dim strStackIter As String = strClassMeth
      If Not String.IsNullOrEmpty(strFileLineNo) Then strStackIter = strStackIter & ": " & strFileLineNo
      listTraceIters.Add(strStackIter)
    Next
    strStackTraceSimplified = String.Join(vbNewLine, listTraceIters)

    Return strStackTraceSimplified
  End Function

  ''' <summary>
  ''' Runs from the innermost exception outward, so the report starts where the error arose. Empty
  ''' or repeated traces are skipped.
  ''' </summary>
  Private Shared Function GetStackTraces(ByVal pEx As System.Exception) As List(Of String)
    Dim listStackTraces As New List(Of String)()

    Dim listStackTracesTemp As New List(Of String)()
    Dim listExceptions As List(Of System.Exception) = ErrorHelper.GetExceptions(pEx)
    For intIter As Integer = listExceptions.Count - 1 To 0 Step -1
      Dim expCurrent As System.Exception = listExceptions(intIter)
      Dim strStackTrace As String = ErrorHelper.GetStackTrace(expCurrent)
      If Not String.IsNullOrEmpty(strStackTrace) And listStackTracesTemp.IndexOf(strStackTrace) < 0 Then listStackTracesTemp.Add(strStackTrace)
    Next
    listStackTraces = listStackTracesTemp

    Return listStackTraces
  End Function

  ''' <summary>
  ''' Returns the text before the first blank line, which for a GetErrMsg report is the outermost
  ''' exception's type and message. Null, empty, or text without a blank line comes back unchanged.
  ''' A message that itself contains a blank line is cut there.
  ''' </summary>
  Public Shared Function TruncateErrMsg(ByVal pstrErrMsg As String) As String
    Dim strMsg As String = pstrErrMsg
    If String.IsNullOrEmpty(strMsg) Then Return strMsg
    If Not strMsg.Contains(vbNewLine & vbNewLine) Then Return strMsg
    Return strMsg.Substring(0, strMsg.IndexOf(vbNewLine & vbNewLine))
  End Function

End Class

End Namespace
