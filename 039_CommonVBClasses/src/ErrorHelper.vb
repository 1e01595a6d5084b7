' Turns an exception and its chain of inner exceptions into one German-language report text.
' GetExceptions flattens the chain outermost first. GetMessages, GetSources and GetStackTraces
' each walk that list and drop exact duplicates. GetErrMsg joins their results into a message
' block, a line of sources and a condensed stack trace, separated by blank lines. TruncateErrMsg
' relies on that layout, because cutting at the first blank line leaves the first message block.
Option Explicit On


Public Class ErrorHelper

    Public Shared Function GetErrMsg(ByVal pEx As Exception, ByVal pbolLimitMsg As Boolean) As String
        Dim strErrMsg As String = ""
        Dim strMsg As String

        ' Any exception while the report is built is caught. The result then holds only
        ' pEx.Message and the fixed location text naming this method.
        Try
            ' Stack Trace-Meldungen zusammemführen
            strMsg = String.Join(vbCrLf & "--- Ende der internen Ausnahmestapelüberwachung ---" & vbCrLf, GetStackTraces(pEx))
            'sicherstellen, dass als Zeilentrenner nur "Chr(13)" verwendet wird
            strMsg = strMsg.Replace(vbCrLf, vbCr).Replace(vbLf, vbCr)

            ' Line breaks are reduced to a single CR before this split. CRLF is replaced first so
            ' it does not become two CRs, which would leave empty entries here.
            Dim myListMsg As List(Of String) = strMsg.Split(Chr(13)).ToList

            If pbolLimitMsg = True Then
                If myListMsg.Count > 15 Then
                    myListMsg = myListMsg.Skip(myListMsg.Count - 15).ToList
                    myListMsg.Insert(0, "[...]")
                End If
            End If

            strMsg = String.Join(vbCrLf, myListMsg)

            strErrMsg = String.Join(vbCrLf & vbCrLf, GetMessages(pEx)) & vbCrLf & vbCrLf &
                "Der Fehler ist an folgender Stelle aufgetaucht:" & vbCrLf &
                String.Join(", ", GetSources(pEx)) & vbCrLf & vbCrLf &
                strMsg
        Catch ex As Exception
            ' Im Fehlerfall:
            ' nur den Message-Text des ursprünglichen Fehlers weitergeben
            strErrMsg = pEx.Message & vbCrLf & vbCrLf &
                "Der Fehler ist an folgender Stelle aufgetaucht:" & vbCrLf &
                "ErrorHelper.GetErrMsg"
        End Try

        Return strErrMsg

    End Function

    ''' <summary>
    ''' Follows only InnerException, from the exception itself down to the innermost one. Nothing
    ''' gives an empty list, so the other helpers need no null check.
    ''' </summary>
    Private Shared Function GetExceptions(ByVal pEx As Exception) As List(Of Exception)
        Dim myListExceptions As New List(Of Exception)
        If Not IsNothing(pEx) Then
            Dim mLst As New List(Of Exception)
            Dim mEx As Exception = pEx
            Do Until IsNothing(mEx)
                mLst.Add(mEx)
                mEx = mEx.InnerException
            Loop
            myListExceptions = mLst
        End If
        Return myListExceptions

    End Function

    ''' <summary>
    ''' Each entry holds the type name, then " (Inner Exception)" for every entry after the first, a
    ''' line break and the message. File-not-found and file-load exceptions also add their file name
    ''' when it is set.
    ''' </summary>
    Private Shared Function GetMessages(ByVal pEx As Exception) As List(Of String)

        Dim myListMessagesAllEx As New List(Of String)
        Dim myListMessageSingleEx As New List(Of String)

        Dim myListExceptions As List(Of Exception) = GetExceptions(pEx)
        For mIdx As Integer = 0 To myListExceptions.Count - 1
            Dim mEx As Exception = myListExceptions(mIdx)
            Dim mMessage As String = mEx.GetType.Name
            If mIdx > 0 Then
                mMessage &= " (Inner Exception)"
            End If
            mMessage &= vbCrLf & mEx.Message

            ' spezifische Infos hinzufügen
            If TypeOf mEx Is System.IO.FileNotFoundException Then
                Dim myFileNotFoundEx As System.IO.FileNotFoundException = DirectCast(mEx, System.IO.FileNotFoundException)
                If Not String.IsNullOrEmpty(myFileNotFoundEx.FileName) Then
                    mMessage &= vbCrLf & "Dateipfad: " & vbCrLf & myFileNotFoundEx.FileName
                End If
            End If
            If TypeOf mEx Is System.IO.FileLoadException Then
                Dim myFileLoadEx As System.IO.FileLoadException = DirectCast(mEx, System.IO.FileLoadException)
                If Not String.IsNullOrEmpty(myFileLoadEx.FileName) Then
                    mMessage &= vbCrLf & "Dateipfad: " & vbCrLf & myFileLoadEx.FileName
                End If
            End If

            ' Duplicates are dropped by exact text. The outer entry never merges with an inner one
            ' because it lacks the suffix, while two identical inner exceptions collapse into one
            ' entry.
            If myListMessageSingleEx.IndexOf(mMessage) < 0 Then
                myListMessageSingleEx.Add(mMessage)
            End If

        Next

        myListMessagesAllEx = myListMessageSingleEx
        Return myListMessagesAllEx

    End Function

    Private Shared Function GetSources(ByVal pEx As Exception) As List(Of String)

        Dim myListSourcesAllEx As New List(Of String)
        Dim myListSourcesSingleEx As New List(Of String)

        Dim myListExceptions As List(Of Exception) = GetExceptions(pEx)
        For Each mEx As Exception In myListExceptions
            If myListSourcesSingleEx.IndexOf(mEx.Source) < 0 Then
                myListSourcesSingleEx.Add(mEx.Source)
            End If
        Next

        myListSourcesAllEx = myListSourcesSingleEx

        Return myListSourcesAllEx

    End Function

    Private Shared Function GetStackTrace(ByVal pEx As Exception) As String

        Dim strStackTrace As String = ""

        If Not IsNothing(pEx) Then
            If Not String.IsNullOrEmpty(pEx.StackTrace) Then
                Dim mTemp() As String = pEx.StackTrace.Replace(vbCrLf, Chr(13)).Replace(vbLf, Chr(13)).Split(Chr(13))
                Dim myList As New List(Of String)
                Dim s1 As String
                For Each mStr As String In mTemp
                    s1 = mStr
                    Dim idx As Integer = InStr(s1, "(")
                    If idx > 0 Then s1 = Left(mStr, idx - 1)
                    idx = InStrRev(s1, " ")
                    If idx > 0 Then s1 = Mid(s1, idx + 1)
                    Dim iinfo() As String = s1.Split(".")
                    Dim s3 As String = ""
                    If iinfo.Length > 2 Then s3 = iinfo(0) & " - "
                    If iinfo.Length > 1 Then s3 &= iinfo(iinfo.Length - 2) & "."
                    If iinfo.Length > 0 Then s3 &= iinfo(iinfo.Length - 1)

                    Dim s4 As String = ""
                    idx = InStrRev(mStr, ":")
                    ' Text after the last colon counts as line information only if it has no
                    ' backslash. This keeps the drive colon of a path such as "C:\src\Main.vb"
                    ' from being taken. Trailing periods are trimmed.
                    If idx > 0 And InStr(Mid(mStr, idx + 1), "\") <= 0 Then s4 = Mid(mStr, idx + 1).TrimEnd(".")
                    Dim s5 As String = s3
                    If Not String.IsNullOrEmpty(s4) Then s5 &= ": " & s4
                    myList.Add(s5)
                Next

                strStackTrace = String.Join(vbCrLf, myList)

            End If
        End If
        Return strStackTrace
    End Function

    ''' <summary>
    ''' Walks from the innermost exception outward, so the report starts where the error was first
    ''' thrown. Empty traces, such as those of exceptions that were never thrown, and exact
    ''' duplicates are skipped.
    ''' </summary>
    Private Shared Function GetStackTraces(ByVal pEx As Exception) As List(Of String)
        Dim myListStackTracesAllEx As New List(Of String)
        Dim myListStackTraceSingleEx As New List(Of String)
        Dim myListExceptions As List(Of Exception) = GetExceptions(pEx)
        For mIdx As Integer = myListExceptions.Count - 1 To 0 Step -1
            Dim mEx As Exception = myListExceptions(mIdx)
            Dim myStackTrace As String = GetStackTrace(mEx)
            If Not String.IsNullOrEmpty(myStackTrace) And (myListStackTraceSingleEx.IndexOf(myStackTrace) < 0) Then
                myListStackTraceSingleEx.Add(myStackTrace)
            End If
        Next
        myListStackTracesAllEx = myListStackTraceSingleEx
        Return myListStackTracesAllEx
    End Function

    ''' <summary>
    ''' Returns the text before the first blank line. In a GetErrMsg report this is normally the
    ''' type name and message of the outermost exception. Nothing, empty text or text without a
    ''' blank line comes back unchanged.
    ''' </summary>
    Public Shared Function TruncateErrMsg(ByVal pstrErrMsg As String) As String
        'für Fehlermeldungen aus dem ErrorHelper:
        'gesamte Fehlermeldung in Message und Debug-Info aufteilen,
        'nur den Message-Teil zurückgeben
        If String.IsNullOrEmpty(pstrErrMsg) Then Return pstrErrMsg
        If Not pstrErrMsg.Contains(vbCrLf & vbCrLf) Then Return pstrErrMsg
        Return pstrErrMsg.Substring(0, pstrErrMsg.IndexOf(vbCrLf & vbCrLf))

    End Function

End Class
