''' <summary>
''' Formats an exception and its whole InnerException chain as one readable text for display.
''' GetExceptions flattens the chain from outer to inner. GetMessages, GetSources and GetStackTraces
''' each walk that list and drop exact duplicates. GetStackTrace shortens every frame to "Namespace
''' - Class.Method: line". GetErrMsg puts these together as messages, then sources, then stack
''' traces, each block separated by a blank line. TruncateErrMsg cuts such a text back to its first
''' block.
''' </summary>
Public Class ErrorHelper
    ''' <summary>
    ''' Gibt die Fehlermeldung zurück
    ''' </summary>
    Public Shared Function GetErrMsg(ByVal pEx As Exception,
                                     ByVal pbolLimitMsg As Boolean) As String
        Dim strErrMsg As String = ""
        Try
            ' Traces are listed from the innermost exception outward, with a separator line
            ' between traces of different exceptions.
            Dim stackTraces As String = String.Join(vbCrLf & "--- Ende der internen Ausnahmestapelüberwachung ---" & vbCrLf, GetStackTraces(pEx))
            ' Line endings are set to vbCr before splitting, so CRLF, LF and CR all break lines.
            stackTraces = stackTraces.Replace(vbCrLf, vbCr).Replace(vbLf, vbCr)
            Dim lisStackTraces As List(Of String) = stackTraces.Split(vbCr).ToList
            ' Example: with 40 lines and pbolLimitMsg True, the first 25 are skipped and "[...]"
            ' is put before the last 15, which gives 16 lines.
            If pbolLimitMsg And lisStackTraces.Count > 15 Then
                lisStackTraces = lisStackTraces.Skip(lisStackTraces.Count - 15).ToList
                lisStackTraces.Insert(0, "[...]")
            End If
            stackTraces = String.Join(vbCrLf, lisStackTraces)
            strErrMsg = String.Join(vbCrLf & vbCrLf, GetMessages(pEx)) _
                      & vbCrLf & vbCrLf & "Der Fehler ist an folgender Stelle aufgetaucht:" & vbCrLf & String.Join(", ", GetSources(pEx)) & vbCrLf & vbCrLf _
                      & stackTraces
        Catch ex As Exception
            ' If formatting fails, the method returns the failure's own message instead of
            ' throwing.
            strErrMsg = ex.Message & vbCrLf & vbCrLf & "Der Fehler ist an folgender Stelle aufgetaucht:" & vbCrLf & "ErrorHelper.GetErrMsg"
        End Try
        Return strErrMsg
    End Function
    Private Shared Function GetExceptions(ByVal pEx As Exception) As List(Of Exception)
        Dim lisEx As New List(Of Exception)
        If Not IsNothing(pEx) Then
            Dim exList As New List(Of Exception)
            Dim currentEx As Exception = pEx
            ' Follows InnerException until it is Nothing. A null pEx gives an empty list.
            Do Until IsNothing(currentEx)
                exList.Add(currentEx)
                currentEx = currentEx.InnerException
            Loop
            lisEx = exList
        End If
        Return lisEx
    End Function
    Private Shared Function GetMessages(ByVal pEx As Exception) As List(Of String)
        Dim lisMsg As New List(Of String)
        Dim lisErrMsg As New List(Of String)
        Dim lisEx As List(Of Exception) = GetExceptions(pEx)
        For i = 0 To lisEx.Count - 1
            Dim ex As Exception = lisEx(i)
            Dim exMsg As String = ex.GetType.Name
            If i > 0 Then
                exMsg &= " (Inner Exception)"
            End If
            exMsg &= vbCrLf & ex.Message
            ' For file load and missing file errors the file name is added, because the message
            ' alone may not show it.
            If TypeOf ex Is IO.FileNotFoundException Then
                Dim filepath As String = DirectCast(ex, IO.FileNotFoundException).FileName
                If Not String.IsNullOrEmpty(filepath) Then
                    exMsg &= vbCrLf & "Dateipfad: " & vbCrLf & filepath
                End If
            End If
            If TypeOf ex Is IO.FileLoadException Then
                Dim filepath As String = DirectCast(ex, IO.FileLoadException).FileName
                If Not String.IsNullOrEmpty(filepath) Then
                    exMsg &= vbCrLf & "Dateipfad: " & vbCrLf & filepath
                End If
            End If
            ' Identical texts, for example a repeated wrapper exception, appear only once. Type
            ' name and "(Inner Exception)" are part of the text that is compared.
            If lisErrMsg.IndexOf(exMsg) < 0 Then
                lisErrMsg.Add(exMsg)
            End If
        Next
        lisMsg = lisErrMsg
        Return lisMsg
    End Function
    Private Shared Function GetSources(ByVal pEx As Exception) As List(Of String)
        Dim lisSources As New List(Of String)
        Dim lisErrSources As New List(Of String)
        Dim lisEx As List(Of Exception) = GetExceptions(pEx)
        For Each ex As Exception In lisEx
            ' Each distinct Source appears once, in the order from outer to inner.
            If lisErrSources.IndexOf(ex.Source) < 0 Then
                lisErrSources.Add(ex.Source)
            End If
        Next
        lisSources = lisErrSources
        Return lisSources
    End Function
    Private Shared Function GetStackTrace(ByVal pEx As Exception) As String
        Dim strStackTrace As String = ""
        If Not IsNothing(pEx) Then
            If Not String.IsNullOrEmpty(pEx.StackTrace) Then
                Dim arrStrStackTrace As String() = pEx.StackTrace.Replace(vbCrLf, vbCr).Replace(vbLf, vbCr).Split(vbCr)
                Dim lisStackTrace As New List(Of String)
                For Each strline As String In arrStrStackTrace
                    Dim strStackPositionAndCode As String = strline
                    Dim intIndex As Integer
                    intIndex = InStr(strStackPositionAndCode, "(")
                    If intIndex > 0 Then strStackPositionAndCode = Left(strline, intIndex - 1)
                    intIndex = InStrRev(strStackPositionAndCode, " ")
                    If intIndex > 0 Then strStackPositionAndCode = Mid(strStackPositionAndCode, intIndex + 1)
                    Dim arrstrStackPositionAndCode() As String = strStackPositionAndCode.Split("."c)
                    Dim strPosition As String = ""
                    If arrstrStackPositionAndCode.Length > 2 Then strPosition = arrstrStackPositionAndCode(0) & " - "
                    If arrstrStackPositionAndCode.Length > 1 Then strPosition &= arrstrStackPositionAndCode(arrstrStackPositionAndCode.Length - 2) & "."
                    If arrstrStackPositionAndCode.Length > 0 Then strPosition &= arrstrStackPositionAndCode(arrstrStackPositionAndCode.Length - 1)
                    Dim strPos As String = ""
                    intIndex = InStrRev(strline, ":")
                    If intIndex > 0 And InStr(Mid(strline, intIndex + 1), "\") <= 0 Then strPos = Mid(strline, intIndex + 1).TrimEnd("."c)
                    Dim strStPosition As String = strPosition
                    If Not String.IsNullOrEmpty(strPos) Then strStPosition &= ": " & strPos
                    lisStackTrace.Add(strStPosition)
                Next
                strStackTrace = String.Join(vbCrLf, lisStackTrace)
            End If
        End If
        Return strStackTrace
    End Function
    Private Shared Function GetStackTraces(ByVal pEx As Exception) As List(Of String)
        Dim lisStackTraces As New List(Of String)
        Dim lisErrStackTraces As New List(Of String)
        Dim lisEx As List(Of Exception) = GetExceptions(pEx)
        ' Runs backwards so the innermost exception, where the error started, comes first. Empty
        ' traces and repeated traces are skipped.
        For i As Integer = lisEx.Count - 1 To 0 Step -1
            Dim ex As Exception = lisEx(i)
            Dim strStackTrace As String = GetStackTrace(ex)
            If Not String.IsNullOrEmpty(strStackTrace) And lisErrStackTraces.IndexOf(strStackTrace) < 0 Then
                lisErrStackTraces.Add(strStackTrace)
            End If
        Next
        lisStackTraces = lisErrStackTraces
        Return lisStackTraces
    End Function
    ''' <summary>
    ''' entfernt den Source-Block (==> "\r\n\r\n") und gibt nur die Fehlermeldung zurück
    ''' </summary>
    Public Shared Function TruncateErrMsg(ByVal pstrErrMsg As String) As String
        ' Applied to GetErrMsg output, this keeps only "TypeName" and the message of the outermost
        ' exception, because the first blank line ends that block.
        If Not String.IsNullOrEmpty(pstrErrMsg) AndAlso pstrErrMsg.Contains(vbCrLf & vbCrLf) Then
            pstrErrMsg = pstrErrMsg.Substring(0, pstrErrMsg.IndexOf(vbCrLf & vbCrLf))
        End If
        Return pstrErrMsg
    End Function
End Class
