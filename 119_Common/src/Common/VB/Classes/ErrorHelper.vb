' Builds a readable German error text from an exception and its chain of inner exceptions.
' GetExceptions flattens that chain, starting with the outermost exception. GetMessages,
' GetSources and GetStackTraces each walk the chain and drop exact duplicates. GetErrMsg joins the
' messages, the sources and the condensed stack traces, and it can keep only the last lines of the
' traces. TruncateErrMsg cuts such a text back to its first block.
Namespace Common.VB.Classes

    Public Class ErrorHelper

        Public Shared Function GetErrMsg(ByVal pEx As Exception, ByVal pbolLimitMsg As Boolean) As String
            Dim lstrErr As String = ""
            Try
                Dim listStackTraces As List(Of String) = GetStackTraces(pEx)
                ' GetStackTraces returns the innermost exception's trace first, and a marker line
                ' separates one exception's trace from the next.
                Dim lstrStackTraces As String = String.Join(vbCrLf & "--- Ende der internen Ausnahmestapelüberwachung ---" & vbCrLf, listStackTraces)

                ' Line endings are first normalised to CR alone so that the split gives one entry
                ' per trace line, whether the text used CRLF or LF.
                lstrStackTraces = lstrStackTraces.Replace(vbCrLf, vbCr).Replace(vbLf, vbCr)
                Dim llistStacktrace As List(Of String) = lstrStackTraces.Split(vbCr).ToList()
                Const lintMaxRows As Integer = 15
                ' Keeps only the last 15 lines, which belong to the outer exceptions, and marks
                ' the cut. For example, 40 lines lose the first 25, leaving 15 lines plus "[...]".
                If pbolLimitMsg And llistStacktrace.Count > lintMaxRows Then
                    llistStacktrace = llistStacktrace.Skip(llistStacktrace.Count() - lintMaxRows).ToList()
                    llistStacktrace.Insert(0, "[...]")
                End If
                lstrStackTraces = String.Join(vbCrLf, llistStacktrace)

                lstrErr = String.Join(vbCrLf & vbCrLf, GetMessages(pEx)) & vbCrLf & vbCrLf & "Der Fehler ist an folgender Stelle aufgetaucht:" & vbCrLf & String.Join(", ", GetSources(pEx)) & vbCrLf & vbCrLf & lstrStackTraces
            Catch ex As Exception
                ' If building the full text fails, this fallback reports the failure itself rather
                ' than the original exception.
                lstrErr = ex.Message & vbCrLf & vbCrLf & "Der Fehler ist an folgender Stelle aufgetaucht:" & vbCrLf & "ErrorHelper.GetErrMsg"
            End Try
            Return lstrErr
        End Function

        ''' <summary>
        ''' Follows only the InnerException property, outermost exception first; Nothing gives an
        ''' empty list.
        ''' </summary>
        Private Shared Function GetExceptions(ByVal pEx As Exception) As List(Of Exception)
            Dim llistExeption As New List(Of Exception)

            If Not IsNothing(pEx) Then
                Dim llistTMP As New List(Of Exception)
                Dim lobjTMP As Exception = pEx
                Do Until IsNothing(lobjTMP)
                    llistTMP.Add(lobjTMP)
                    lobjTMP = lobjTMP.InnerException
                Loop

                'Die obersten Einträge sollen möglichst als erstes angezeigt werden.
                llistExeption = llistTMP
            End If
            Return llistExeption
        End Function

        ''' <summary>
        ''' Each entry holds the type name, the message and, for file errors, the file name. The
        ''' outer exception never carries the "(Inner Exception)" marker, so duplicate removal can
        ''' only merge identical inner entries.
        ''' </summary>
        Private Shared Function GetMessages(ByVal pEx As Exception) As List(Of String)
            Dim lstrMessages As New List(Of String)
            Dim llistMessages As New List(Of String)

            Dim llistExceptions As List(Of Exception) = GetExceptions(pEx)
            For lintIndex As Integer = 0 To llistExceptions.Count - 1
                Dim ex As Exception = llistExceptions(lintIndex)
                Dim lstrMsg As String = ex.GetType.Name
                If lintIndex > 0 Then lstrMsg &= " (Inner Exception)"
                lstrMsg &= vbCrLf & ex.Message
                ' FileNotFoundException and FileLoadException are checked separately because
                ' neither type derives from the other.
                If TypeOf ex Is IO.FileNotFoundException = True Then
                    Dim lstrFilePath As String = DirectCast(ex, IO.FileNotFoundException).FileName
                    If Not String.IsNullOrEmpty(lstrFilePath) Then lstrMsg &= vbCrLf & "Dateipfad: " & vbCrLf & lstrFilePath
                End If
                If TypeOf ex Is IO.FileLoadException = True Then
                    Dim lstrFilePath As String = DirectCast(ex, IO.FileLoadException).FileName
                    If Not String.IsNullOrEmpty(lstrFilePath) Then lstrMsg &= vbCrLf & "Dateipfad: " & vbCrLf & lstrFilePath
                End If

                If llistMessages.IndexOf(lstrMsg) < 0 Then llistMessages.Add(lstrMsg)
            Next
            lstrMessages = llistMessages

            Return lstrMessages
        End Function

        Private Shared Function GetSources(ByVal pEx As Exception) As List(Of String)
            Dim llistSources As New List(Of String)
            Dim lliststrSources As New List(Of String)

            Dim llistExceptions As List(Of Exception) = GetExceptions(pEx)
            For Each ex In llistExceptions
                ' Duplicate sources are listed once, in chain order.
                If lliststrSources.IndexOf(ex.Source) < 0 Then lliststrSources.Add(ex.Source)
            Next
            llistSources = lliststrSources

            Return llistSources
        End Function

        Private Shared Function GetStackTrace(pEx As Exception) As String
            Dim lstrStackTrace As String = ""
            If Not IsNothing(pEx) Then
                If Not String.IsNullOrEmpty(pEx.StackTrace) Then
                    Dim args() As String = pEx.StackTrace.Replace(vbCrLf, vbCr).Replace(vbLf, vbCr).Split(vbCr)
                    Dim liststrStacktrace As New List(Of String)
                    For Each arg In args
                        Dim lstrTmp As String
                        'Alles abzwicken, was zwischen sich auszuwerten scheint (Beispiel: "DMS.DLL!DMS.Services.ToolHouse.DMS_DisplayServiceRequest(ref int requestID) + 0x16e bytes")
                        lstrTmp = arg
                        Dim lintPos As Integer = InStr(lstrTmp, "(")
                        If lintPos > 0 Then lstrTmp = Left(arg, lintPos - 1)
                        'Abzwicken, soweit man auf ein Leerzeichen stösst. Wenn man kein findet, sollte vorne das Leerzeichen stehen bleiben! Die Nummer wird oft direkt an die Lib-Bezeichnung angehängt.
                        lintPos = InStrRev(lstrTmp, " ")
                        If lintPos > 0 Then lstrTmp = Mid(lstrTmp, lintPos + 1)
                        'Jetzt nur noch die ersten beiden Tokens auseinander splitten.
                        Dim argsTmp() As String = lstrTmp.Split(CType(".", Char))
                        'Die ersten beiden Tokens sichern
                        Dim lstrErg As String = ""
                        ' One token stays as it is, and two tokens give "A.B". With more tokens,
                        ' the first and the last two are kept.
                        If argsTmp.Length > 2 Then lstrErg = argsTmp(0) & " - "
                        If argsTmp.Length > 1 Then lstrErg &= argsTmp(argsTmp.Length - 2) & "."
                        If argsTmp.Length > 0 Then lstrErg &= argsTmp(argsTmp.Length - 1)
                        'Zeilennummer noch anhängen.
                        Dim lstrLineNbr As String = ""
                        lintPos = InStrRev(arg, ":")
                        'works only if \ is behind :
                        If (lintPos > 0 And InStr(Mid(arg, lintPos + 1), "\") <= 0) Then
                            lstrLineNbr = Mid(arg, lintPos + 1).TrimEnd("."c)
                        End If

                        Dim lstrRowTMP As String = lstrErg
                        If Not String.IsNullOrEmpty(lstrLineNbr) Then lstrRowTMP &= ": " & lstrLineNbr
                        liststrStacktrace.Add(lstrRowTMP)
                    Next
                    lstrStackTrace = String.Join(vbCrLf, liststrStacktrace)
                End If
            End If
            Return lstrStackTrace
        End Function

        Private Shared Function GetStackTraces(ByVal pEx As Exception) As List(Of String)
            Dim lstrStackTraces As New List(Of String)
            Dim llistStackTraces As New List(Of String)

            Dim llistExceptions As List(Of Exception) = GetExceptions(pEx)
            ' Walks from the innermost exception outwards, skipping empty traces and traces
            ' already collected.
            For lintIndex As Integer = llistExceptions.Count - 1 To 0 Step -1
                Dim ex As Exception = llistExceptions(lintIndex)
                Dim lstrStackTrace As String = GetStackTrace(ex)
                If Not String.IsNullOrEmpty(lstrStackTrace) And llistStackTraces.IndexOf(lstrStackTrace) < 0 Then llistStackTraces.Add(lstrStackTrace)
            Next
            lstrStackTraces = llistStackTraces

            Return lstrStackTraces
        End Function

        ''' <summary>
        ''' Keeps the text before the first blank line. For GetErrMsg output, that is the outermost
        ''' exception's type name and message. Null, empty text, or text without a blank line is
        ''' returned unchanged.
        ''' </summary>
        Public Shared Function TruncateErrMsg(pstrErrMsg As String) As String
            Dim lTruncatedStr As String = pstrErrMsg
            If String.IsNullOrEmpty(lTruncatedStr) = False AndAlso lTruncatedStr.Contains(vbCrLf & vbCrLf) Then
                lTruncatedStr = lTruncatedStr.Substring(0, lTruncatedStr.IndexOf(vbCrLf & vbCrLf))
            End If
            Return lTruncatedStr
        End Function
    End Class

End Namespace
