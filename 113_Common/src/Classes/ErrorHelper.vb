' Builds a readable error report from an exception and its chain of inner exceptions. GetErrMsg is
' the public entry point, and GetMessages, GetSources and GetStackTraces each walk the same chain
' through GetExceptions, from the outermost exception inward. Messages and sources keep
' outer-to-inner order with repeats dropped. Stack traces are collected innermost first, and
' GetStackTrace shortens each line to a "class.method: line" form. The report lists the messages,
' then the sources, then the traces, and the traces can be cut to their last 15 lines.
Namespace Classes



''' <summary>
''' Klasse zum Auslesen von Fehlermeldungen.
''' </summary>
Public Class ErrorHelper

    ''' <summary>
    ''' Liefert die Fehlermeldungen einer Ausnahme zurück.
    ''' </summary>
    ''' <param name="pEx">Ausnahme.</param>
    ''' <param name="pbolLimitMsg">Längere Meldungen kürzen?</param>
    ''' <returns>Fehlermeldungen aller inneren Fehler.</returns>
    Public Shared Function GetErrMsg(pEx As Exception, pbolLimitMsg As Boolean) As String
        Dim strOut As String = ""

        Try
            'Fehlermeldung erstellen:
            Dim strStackTrace As String = String.Join("" & vbCrLf & "--- Ende der internen Ausnahmestapelüberwachung ---" & vbCrLf & "", GetStackTraces(pEx))
            ' CRLF pairs and lone LFs both become CR, so the split yields one entry per line. The
            ' separator text between traces counts as lines of its own.
            strStackTrace = strStackTrace.Replace("" & vbCrLf & "", Chr(13)).Replace(Chr(10), Chr(13))
            Dim lisStackTrace As List(Of String) = strStackTrace.Split(Chr(13)).ToList()
            ' Example: 20 lines keep the last 15 (Skip 5), and "[...]" is put in front, giving 16
            ' entries.
            If pbolLimitMsg = True And lisStackTrace.Count > 15 Then
                lisStackTrace = lisStackTrace.Skip(lisStackTrace.Count - 15).ToList()
                lisStackTrace.Insert(0, "[...]")
            End If
            strStackTrace = String.Join("" & vbCrLf & "", lisStackTrace)
            ' With a Nothing exception all three lists are empty, so the report holds only the
            ' fixed heading text and blank lines.
            strOut = String.Join("" & vbCrLf & "" & vbCrLf & "", GetMessages(pEx)) & "" & vbCrLf & "" & vbCrLf & "Der Fehler ist an folgender Stelle aufgetaucht:" & vbCrLf & "" & String.Join(", ", GetSources(pEx)) & "" & vbCrLf & "" & vbCrLf & "" & strStackTrace
        Catch ex As Exception
            ' If building the report throws, the fallback still uses the same heading and names
            ' this method as the location.
            strOut = ex.Message & "" & vbCrLf & "" & vbCrLf & "Der Fehler ist an folgender Stelle aufgetaucht:" & vbCrLf & "ErrorHelper.GetErrMsg"
        End Try

        Return strOut
    End Function


    ''' <summary>
    ''' Liefert evtl. vorhandene innere Ausnahmen rekursiv zurück.
    ''' </summary>
    ''' <param name="pEx">Ausnahme.</param>
    ''' <returns>Liste von inneren Ausnahmen.</returns>
    Private Shared Function GetExceptions(pEx As Exception) As List(Of Exception)
        Dim lisOut As New List(Of Exception)

        ' A Nothing exception yields an empty list, so every helper built on this one returns
        ' empty results instead of throwing.
        If IsNothing(pEx) Then
            Return lisOut
        End If

        Dim lisExceptions As New List(Of Exception)
        Dim tmpEx As Exception = pEx
        ' Index 0 is always the passed exception, and each later index is one level deeper in
        ' InnerException.
        While IsNothing(tmpEx) = False
            lisExceptions.Add(tmpEx)
            tmpEx = tmpEx.InnerException
        End While
        lisOut = lisExceptions

        Return lisOut
    End Function

    ''' <summary>
    ''' Liefert die Meldungen der Exceptions zurück.
    ''' </summary>
    ''' <param name="pEx">Ausnahme.</param>
    ''' <returns>Liste von Meldungen.</returns>
    Private Shared Function GetMessages(pEx As Exception) As List(Of String)
        Dim lisOut As New List(Of String)
        Dim tmpList As New List(Of String)
        Dim lisExceptions As List(Of Exception) = GetExceptions(pEx)
        Dim s As String, fe As System.IO.FileNotFoundException, str As String, fe2 As System.IO.FileLoadException, str2 As String

        For i As Integer = 0 To lisExceptions.Count - 1
            With lisExceptions(i)
                s = .GetType.Name
                ' Every entry after the first is marked as inner, so its position in the chain
                ' stays visible in the report.
                If i > 0 Then
                    s &= " (Inner Exception)"
                End If
                s &= vbCrLf & .Message

                ' The file-related exception types also report their FileName, but only when it is
                ' not empty.
                If (TypeOf lisExceptions(i) Is System.IO.FileNotFoundException) Then
                    fe = DirectCast(lisExceptions(i), System.IO.FileNotFoundException)
                    str = CStr(fe.FileName)
                    If String.IsNullOrEmpty(str) = False Then s &= vbCrLf & "Dateipfad: " & vbCrLf & "" & str
                End If

                If (TypeOf lisExceptions(i) Is System.IO.FileLoadException) Then
                    fe2 = DirectCast(lisExceptions(i), System.IO.FileLoadException)
                    str2 = CStr(fe2.FileName)
                    If String.IsNullOrEmpty(str2) = False Then s &= vbCrLf & "Dateipfad: " & vbCrLf & "" & str2
                End If

                'Doppelte Einträge entfernen:
                If tmpList.IndexOf(s) < 0 Then
                    ' The check compares the whole built text, including type name and the inner
                    ' marker, so an outer and an inner exception with the same message both stay.
                    tmpList.Add(s)
                End If
            End With
        Next

        lisOut = tmpList
        Return lisOut
    End Function

    ''' <summary>
    ''' Liefert die Sources der Exceptions zurück.
    ''' </summary>
    ''' <param name="pEx">Ausnahme.</param>
    ''' <returns>Liste von Sources.</returns>
    Private Shared Function GetSources(pEx As Exception) As List(Of String)
        Dim lisOut As New List(Of String)
        Dim tmpList As New List(Of String)
        Dim lisEx As List(Of Exception) = GetExceptions(pEx)

        For Each pEx_Item In lisEx
            'Doppelte Einträge entfernen:
            If tmpList.IndexOf(pEx_Item.Source) < 0 Then
                ' A Nothing Source is added at most once, and String.Join renders it as an empty
                ' item.
                tmpList.Add(pEx_Item.Source)
            End If
        Next

        lisOut = tmpList
        Return lisOut
    End Function

    ''' <summary>
    ''' Liefert den aufbereiteten Fehler-Stack-Trace für eine Exception zurück.
    ''' </summary>
    ''' <param name="pEx">Ausnahme.</param>
    ''' <returns>Aufbereiteter Fehler-Stack-Trace.</returns>
    Private Shared Function GetStackTrace(pEx As Exception) As String
        Dim strOut As String = ""

        If IsNothing(pEx) Then
            Return strOut
        End If

        'Wenn ein Stack-Trace vorhanden ist, auswerten:
        If String.IsNullOrEmpty(pEx.StackTrace) = False Then
            Dim strStackTrace As String = pEx.StackTrace
            'Stack-Trace aufbereiten:
            strStackTrace = strStackTrace.Replace("" & vbCrLf & "", Chr(13)).Replace(Chr(10), Chr(13))
            Dim aryStackTrace As String() = strStackTrace.Split(Chr(13))
            Dim lisStackTrace As New List(Of String)
            For Each strLine As String In aryStackTrace
                Dim strMethodName As String = strLine
                'Ebenen vor der Methode abschneiden:
                Dim lngPos As Integer = InStr(strMethodName, "(")
                If lngPos > 0 Then
                    strMethodName = Left(strLine, lngPos - 1)
                End If
                lngPos = InStrRev(strMethodName, " ")
                If lngPos > 0 Then
                    strMethodName = Mid(strMethodName, lngPos + 1)
                End If
                'Methodenname in Klasse und Methode aufteilen:
                Dim aryMethodName As String() = strMethodName.Split(".")
                Dim strClassAndMethod As String = ""
                If aryMethodName.Length > 2 Then
                    strClassAndMethod = aryMethodName(0) & " - "
                End If
                If aryMethodName.Length > 1 Then
                    strClassAndMethod &= aryMethodName(aryMethodName.Length - 2) & "."
                End If
                If aryMethodName.Length > 0 Then
                    strClassAndMethod &= aryMethodName(aryMethodName.Length - 1)
                End If
                'Dateipfad auslesen:
                Dim strFilePath As String = ""
                lngPos = InStrRev(strLine, ":")
                If lngPos > 0 And InStr(Mid(strLine, lngPos + 1), Chr(92)) <= 0 Then
                    ' Any trailing dots are removed from the location part.
                    strFilePath = Mid(strLine, lngPos + 1).TrimEnd(".")
                End If
                'Die Zeile zusammensetzen:
                Dim strEntry As String = strClassAndMethod
                If String.IsNullOrEmpty(strFilePath) = False Then
                    strEntry &= ": " & strFilePath
                End If
                lisStackTrace.Add(strEntry)
            Next
            strOut = String.Join("" & vbCrLf & "", lisStackTrace)
        End If

        Return strOut
    End Function

    ''' <summary>
    ''' Liefert die aufbereiteten Fehler-Stack-Traces evtl. vorhandener innerer Exceptions zurück.
    ''' </summary>
    ''' <param name="pEx">Ausnahme.</param>
    ''' <returns>Liste von aufbereiteten Fehler-Stack-Traces.</returns>
    Private Shared Function GetStackTraces(pEx As Exception) As List(Of String)
        Dim lisOut As New List(Of String)
        Dim lisOutTmp As New List(Of String)
        Dim lisEx As List(Of Exception) = GetExceptions(pEx)

        'Auslesen, in der umgekehrten Reihenfolge:
        For i As Integer = lisEx.Count - 1 To 0 Step -1
            With lisEx(i)
                Dim strStackTrace As String = GetStackTrace(lisEx(i))
                ' Empty traces and traces identical to one already collected are skipped.
                If String.IsNullOrEmpty(strStackTrace) = False And lisOutTmp.IndexOf(strStackTrace) < 0 Then
                    lisOutTmp.Add(strStackTrace)
                End If
            End With
        Next

        lisOut = lisOutTmp
        Return lisOut
    End Function

End Class


End Namespace
