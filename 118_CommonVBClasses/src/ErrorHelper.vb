''' <summary>
''' Turns an exception and its chain of inner exceptions into a German report text for users.
''' GetExceptions flattens the chain, outermost first. GetMessages, GetSources and GetStackTraces
''' each walk that list and skip exact repeats, and GetStackTrace shortens every stack frame.
''' GetErrMsg joins these parts into blocks separated by blank lines, and TruncateErrMsg can later
''' cut such a report back to its first block. All members are Shared and keep no state between
''' calls.
''' </summary>
Public Class ErrorHelper
    ''' <summary>
    ''' The report holds the messages, a blank line, a heading, the comma-separated sources, a blank
    ''' line and then the stack traces, innermost first, with a separator line between exceptions.
    ''' With a Nothing exception every part is empty, so only the heading and blank lines remain.
    ''' </summary>
    Public Shared Function GetErrMsg(ByVal pEx As Exception, _
                                     ByVal pbolLimitMsg As Boolean) As String
        'pEx = Auszulesendes Exception-Objekt (Error)
        'pbolLimitMsg = true: Die Fehlermeldung wird auf 15 Zeilen beschränkt
        '               (falls sie längen ist).
        '               false: keine Beschneidung der Meldung
        Dim strRet As String = ""
        Dim strST As String, lstStackTrace As List(Of String)
        Try
            'Stacktrace zusammenstellen:
            strST = String.Join(vbCrLf _
                                & "--- Ende der internen Ausnahmestapelüberwachung ---" _
                                & vbCrLf, _
                                GetStackTraces(pEx))
            ' CRLF must become CR before a lone LF does; in the other order each CRLF would turn
            ' into two CRs, and the split would yield an extra empty line.
            If strST.Contains(vbCrLf) Then
                strST = strST.Replace(vbCrLf, vbCr)
            End If
            If strST.Contains(vbLf) Then
                strST = strST.Replace(vbLf, vbCr)
            End If
            lstStackTrace = strST.Split(vbCr).ToList
            'Stacktrace auf die letzten 15 Zeilen 'runterkürzen, wenn länger:
            If pbolLimitMsg And lstStackTrace.Count > 15 Then
                ' Keeps the last 15 lines, which belong to the outermost exception. With 40 lines,
                ' 25 are skipped, and the marker makes 16 lines in all.
                lstStackTrace = lstStackTrace.Skip(lstStackTrace.Count - 15).ToList
                lstStackTrace.Insert(0, "[...]")
            End If
            strST = String.Join(vbCrLf, lstStackTrace)
            'ErrMsg und Stacktrace zusammensetzen:
            strRet = String.Join( _
                        vbCrLf & vbCrLf, _
                        GetMessages(pEx)) _
                     & vbCrLf & vbCrLf _
                     & "Der Fehler ist an folgender Stelle aufgetaucht:" _
                     & vbCrLf _
                     & String.Join( _
                        ", ", _
                        GetSources(pEx)) _
                     & vbCrLf & vbCrLf _
                     & strST
        Catch exErr As Exception
            ' If building the report fails, a short report about that failure takes its place, so
            ' the method returns a string instead of throwing.
            strRet = exErr.Message _
                     & vbCrLf & vbCrLf _
                     & "Der Fehler ist an folgender Stelle aufgetaucht:" _
                     & vbCrLf _
                     & "ErrorHelper.GetErrMsg"
        End Try

        Return strRet
    End Function

    ''' <summary>
    ''' Follows only InnerException links, outermost first. Nothing yields an empty list rather than
    ''' Nothing, so callers can loop without a check.
    ''' </summary>
    Private Shared Function GetExceptions(ByVal pEx As Exception) As List(Of Exception)
        Dim lstRet As New List(Of Exception)

        If Not IsNothing(pEx) Then
            Dim lstEx As New List(Of Exception)

            Dim ex As Exception = pEx
            Do While Not IsNothing(ex)
                lstEx.Add(ex)
                ex = ex.InnerException
            Loop
            lstRet = lstEx
        End If

        Return lstRet
    End Function

    Private Shared Function GetMessages(ByVal pEx As Exception) As List(Of String)
        Dim lstRet As New List(Of String)

        Dim lstMsg As New List(Of String)

        Dim lstEx As List(Of Exception) = GetExceptions(pEx)
        For i As Integer = 0 To lstEx.Count - 1
            Dim exCurr As Exception = lstEx(i)
            Dim strMsg As String
            ' Each block starts with the exception type name. Only the outermost block lacks the
            ' inner-exception suffix, so an inner exception with the same text as the outer one
            ' still stays as a separate entry.
            strMsg = exCurr.GetType.Name
            If i > 0 Then
                strMsg &= " (Inner Exception)"
            End If
            strMsg &= vbCrLf & exCurr.Message
            If TypeOf exCurr Is IO.FileNotFoundException Then
                Dim strFN As String = CType(exCurr, IO.FileNotFoundException).FileName
                If Not String.IsNullOrEmpty(strFN) Then
                    strMsg &= vbCrLf & "Dateipfad: " & vbCrLf & strFN
                End If
            End If
            If TypeOf exCurr Is IO.FileLoadException Then
                Dim strFN As String = CType(exCurr, IO.FileLoadException).FileName
                If Not String.IsNullOrEmpty(strFN) Then
                    strMsg &= vbCrLf & "Dateipfad: " & vbCrLf & strFN
                End If
            End If
            'Falls unbekannterweise Duplikate auftauchen sollten,
            'dann landen die nicht in der Liste:
            If lstMsg.IndexOf(strMsg) < 0 Then
                lstMsg.Add(strMsg)
            End If
        Next

        lstRet = lstMsg

        Return lstRet
    End Function

    Private Shared Function GetSources(ByVal pEx As Exception) As List(Of String)
        Dim lstRet As New List(Of String)

        Dim strMsgs As New List(Of String)

        Dim lstEx As List(Of Exception) = GetExceptions(pEx)
        ' Source may be Nothing; it is then kept once like any other value and shows as an empty
        ' entry in the comma-separated list.
        For Each exCurr As Exception In lstEx
            'Falls unbekannterweise Duplikate auftauchen sollten,
            'dann landen die nicht in der Liste:
            If strMsgs.IndexOf(exCurr.Source) < 0 Then
                strMsgs.Add(exCurr.Source)
            End If
        Next

        lstRet = strMsgs

        Return lstRet
    End Function

    Private Shared Function GetStackTrace(ByVal pEx As Exception) As String
        Dim strRet As String = ""
        If Not IsNothing(pEx) Then
            If Not String.IsNullOrEmpty(pEx.StackTrace) Then
                Dim aLines() As String = _
                    pEx.StackTrace.Replace(vbCrLf, vbCr). _
                        Replace(vbLf, vbCr). _
                        Split(vbCr)
                Dim strMsg As String, lstMsg As New List(Of String)
                Dim intStart As Integer
                Dim strMeth As String, aMeth() As String, strMethSplit As String
                Dim strBez As String
                For Each strLine As String In aLines
                    'Format: at Namespace.Klasse.Methode(Typ pParameter) in C:\Pfad\Datei.vb:line 301.
                    strMsg = strLine
                    '(Parameter kürzen:
                    intStart = InStr(strMsg, "(")
                    ' Cutting at the first '(' drops the parameter list, so spaces inside it
                    ' cannot disturb the last-space search that follows.
                    If intStart > 0 Then
                        strMsg = Left(strLine, intStart - 1)
                    End If
                    '(Die Methoden-Signatur von ihick abtrennen:
                    intStart = InStrRev(strMsg, " ")
                    If intStart > 0 Then
                        strMsg = Mid(strMsg, intStart + 1)
                    End If
                    'Die Methode soll in Punkte aufsplittbar sein,
                    strMeth = ""
                    aMeth = strMsg.Split("."c)
                    strMethSplit = ""
                    ' Only the first part and the last two survive. Three or more parts give
                    ' 'first - class.method', two give 'class.method', and one stays as it is.
                    If aMeth.Length > 2 Then
                        strMethSplit = aMeth(0) & " - "
                    End If
                    If aMeth.Length > 1 Then
                        strMethSplit &= aMeth(aMeth.Length - 2) & "."
                    End If
                    If aMeth.Length > 0 Then
                        strMethSplit &= aMeth(aMeth.Length - 1)
                    End If
                    '= und der Pfad der Quellcode-Datei ausblenden,
                    'da der für den User nicht relevant ist:
                    strBez = ""
                    ' The text after the last colon in the full line is kept only if it holds no
                    ' backslash. This drops a file path when the frame has no line number and its
                    ' last colon is the drive colon.
                    intStart = InStrRev(strLine, ":")
                    'In neueren .NET-Versionen wird jetzt auch noch der Dateipfad ausgegeben,
                    'der für eine Release-Version keinen Nutzen hat.
                    If intStart > 0 And InStr(Mid(strLine, intStart + 1), "\") <= 0 Then
                        strBez = Mid(strLine, intStart + 1).TrimEnd(".")
                    End If
                    strMeth = strMethSplit
                    If Not String.IsNullOrEmpty(strBez) Then
                        strMeth &= ": " & strBez
                    End If
                    lstMsg.Add(strMeth)
                Next

                strRet = String.Join(vbCrLf, lstMsg)
            End If
        End If

        Return strRet
    End Function

    Private Shared Function GetStackTraces(ByVal pEx As Exception) As List(Of String)
        Dim lstRet As New List(Of String)

        Dim strSTs As New List(Of String)

        Dim lstEx As List(Of Exception) = GetExceptions(pEx)
        ' Runs from innermost to outermost, so the deepest exception's frames come first in the
        ' report.
        For i As Integer = lstEx.Count - 1 To 0 Step -1
            Dim strST As String = GetStackTrace(lstEx(i))
            'Falls unbekannterweise Duplikate auftauchen sollten,
            'dann landen die nicht in der Liste:
            If Not String.IsNullOrEmpty(strST) And strSTs.IndexOf(strST) < 0 Then
                strSTs.Add(strST)
            End If
        Next

        lstRet = strSTs

        Return lstRet
    End Function

    ''' <summary>
    ''' Returns the text up to the first blank line. For a GetErrMsg report this is the outermost
    ''' exception's type name and message, unless that message itself contains a blank line.
    ''' Nothing, empty text, or text without a blank line comes back unchanged.
    ''' </summary>
    Public Shared Function TruncateErrMsg(ByVal pstrErrMsg As String) As String
        Dim strRet As String = pstrErrMsg

        Dim intPos As Integer
        If Not String.IsNullOrEmpty(pstrErrMsg) Then
            If pstrErrMsg.Contains(vbCrLf & vbCrLf) Then
                intPos = pstrErrMsg.IndexOf(vbCrLf & vbCrLf)
                strRet = pstrErrMsg.Substring(0, intPos)
            End If
        End If

        Return strRet
    End Function

End Class
