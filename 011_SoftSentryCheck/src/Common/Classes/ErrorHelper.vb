Imports System.Runtime.InteropServices
Imports System.IO

Namespace Common.Classes
Public Class ErrorHelper
    ''' <summary>
    ''' Builds the German error report from the messages of the exception and all its inner
    ''' exceptions, their distinct sources and the shortened stack traces. Errors while building the
    ''' report are caught, and a short text naming GetErrMsg is returned instead.
    ''' </summary>
    Public Shared Function GetErrMsg(ByVal pEx As Exception, ByVal pbolLimitMsg As Boolean) As String
        Dim lstrErrMsg As String = ""
        Try
            Dim lstrStack As String
            Dim llstMsg As List(Of String)

            'Den StackTrace an den Exception Objekten auslesen.
            'ab und an sind die Err.Descriptions leer. Deshalb den Stacktrace generieren, um wenigstens zu sehen, wo man ist.
            lstrStack = String.Join(vbCrLf & "--- Ende der internen Ausnahmestapelüberwachung ---" & vbCrLf, ErrorHelper.GetStackTraces(pEx))

            ' Reduce every line break to CR so one split character handles CRLF, LF and CR alike.
            lstrStack = lstrStack.Replace(vbCrLf, vbCr).Replace(vbLf, vbCr)
            llstMsg = lstrStack.Split(CChar(vbCr)).ToList
            If pbolLimitMsg And llstMsg.Count > 15 Then
                'Falls eine Endlosschleife vorkommt, dann interessiert einen eh nur der untere Teil.
                llstMsg = llstMsg.Skip(llstMsg.Count - 15).ToList
                llstMsg.Insert(0, "[...]")
            End If
            lstrStack = String.Join(vbCrLf, llstMsg)

            lstrErrMsg = String.Join(vbCrLf & vbCrLf, ErrorHelper.GetMessages(pEx)) & vbCrLf & vbCrLf & "Der Fehler ist an folgender Stelle aufgetaucht:" & vbCrLf _
                & String.Join(", ", ErrorHelper.GetSources(pEx)) & vbCrLf & vbCrLf & lstrStack

        Catch ex As Exception
            lstrErrMsg = ex.Message & vbCrLf & vbCrLf & "Der Fehler ist an folgender Stelle aufgetaucht:" & vbCrLf & "ErrorHelper.GetErrMsg"
        End Try

        Return lstrErrMsg
    End Function

    ''' <summary>
    ''' Returns the exception first, then each InnerException in turn. Nothing gives an empty list,
    ''' so callers need no null check.
    ''' </summary>
    Private Shared Function GetExceptions(ByVal pEx As Exception) As List(Of Exception)
        If IsNothing(pEx) Then
            Return New List(Of Exception)
        End If
        Dim lllstExc As New List(Of Exception)
        Dim lpEx As Exception

        'Die verschachtelten Exception-Objekte bestimmen.
        lpEx = pEx
        Do Until IsNothing(lpEx)
            lllstExc.Add(lpEx)
            lpEx = lpEx.InnerException
        Loop
        Return lllstExc

    End Function
    ''' <summary>
    ''' One entry per exception: the type name, " (Inner Exception)" for all but the first, the
    ''' message, and the file path for FileNotFound and FileLoad exceptions when it is set.
    ''' Identical entries appear once, in first-seen order.
    ''' </summary>
    Private Shared Function GetMessages(ByVal pEx As Exception) As List(Of String)
        Dim lstrMsg, lstrSource As String
        Dim lllstMsg As New List(Of String)
        Dim llstExc As List(Of Exception)
        Dim lintZ As Integer
        Dim lexFehler As Exception

        llstExc = ErrorHelper.GetExceptions(pEx)
        For lintZ = 0 To llstExc.Count - 1
            lexFehler = llstExc(lintZ)
            lstrMsg = lexFehler.[GetType]().Name
            'Wenn es nicht die erste Exception ist, dann wird es "InnerException".
            If lintZ > 0 Then
                lstrMsg = lstrMsg & " (Inner Exception)"
            End If
            'Falls vorhanden, Pfade für FNFEx und FLEx einsetzen.
            lstrMsg = lstrMsg & ControlChars.CrLf & lexFehler.Message
            If TypeOf lexFehler Is System.IO.FileNotFoundException Then
                lstrSource = CType(lexFehler, System.IO.FileNotFoundException).FileName
                If Not String.IsNullOrEmpty(lstrSource) Then
                    lstrMsg = lstrMsg & ControlChars.CrLf & "Dateipfad: " & ControlChars.CrLf & lstrSource
                End If
            End If
            If TypeOf lexFehler Is System.IO.FileLoadException Then
                lstrSource = CType(lexFehler, System.IO.FileLoadException).FileName
                If Not String.IsNullOrEmpty(lstrSource) Then
                    lstrMsg = lstrMsg & ControlChars.CrLf & "Dateipfad: " & ControlChars.CrLf & lstrSource
                End If
            End If
            'Um Doppelungen zu vermeiden, nur eindeutige Meldungen in der Liste fügen.
            If lllstMsg.IndexOf(lstrMsg) < 0 Then
                lllstMsg.Add(lstrMsg)
            End If
        Next
        Return lllstMsg
    End Function
    ''' <summary>
    ''' Collects the Source of each exception in chain order, keeping each distinct value once.
    ''' </summary>
    Private Shared Function GetSources(ByVal pEx As Exception) As List(Of String)
        Dim llstSrc As New List(Of String)
        Dim llstExc As List(Of Exception)

        'Die verschachtelten Exception-Objekte bestimmen.
        llstExc = ErrorHelper.GetExceptions(pEx)
        For Each lexLoop As Exception In llstExc
            If llstSrc.IndexOf(lexLoop.Source) < 0 Then
                llstSrc.Add(lexLoop.Source)
            End If
        Next
        Return llstSrc
    End Function
    Private Shared Function GetStackTraces(ByVal pEx As Exception) As List(Of String)
        Dim llstTrace As New List(Of String)
        Dim llstExc As List(Of Exception)
        Dim lexExc As Exception
        Dim lstrTrace As String
        Dim lintZ As Integer

        'Die geschachtelten exceptions.
        llstExc = ErrorHelper.GetExceptions(pEx)

        ' Walks from the innermost exception outwards so the trace where the error started comes
        ' first. Empty traces and exact duplicates are skipped.
        For lintZ = llstExc.Count - 1 To 0 Step -1
            lexExc = llstExc(lintZ)
            lstrTrace = ErrorHelper.GetStackTrace(lexExc)
            If Not String.IsNullOrEmpty(lstrTrace) And (llstTrace.IndexOf(lstrTrace) < 0) Then
                llstTrace.Add(lstrTrace)
            End If
        Next

        Return llstTrace
    End Function
    ''' <summary>
    ''' Shortens each frame to namespace root, class and method, plus the line. Example: "   bei
    ''' A.B.C.M(String x) in d:\p\F.vb:Zeile 12." becomes "A - C.M: Zeile 12", and middle parts such
    ''' as B are dropped.
    ''' </summary>
    Private Shared Function GetStackTrace(ByVal pEx As Exception) As String
        Dim lstrStack As String = ""
        Dim larrFirst, larrSec As String()
        Dim larrtemp As String()
        Dim lstrTemp As String
        Dim llstErrStack As List(Of String)
        Dim lintIndexBracketOpen, lintIndexSlash As Integer

        If IsNothing(pEx) Then
            Return ""
        End If

        ' An exception that was never thrown has no stack trace and yields "".
        If Not String.IsNullOrEmpty(pEx.StackTrace) Then

            'Da sich StackTrace nur mit "\r" auftrennen lässt.
            'Entweder\r\n umbauen in \r oder "\n" gleich löschen.
            lstrStack = pEx.StackTrace.Replace(vbCrLf, vbCr).Replace(vbLf, vbCr)

            larrFirst = lstrStack.Split(CChar(vbCr))
            llstErrStack = New List(Of String)
            'Das ist die wenig elegante Art, die Meldungen auszufiltern. Aber die StackTrace-Meldungen sind etwas anders, als es für den User wünschenswert wäre.
            'Es geht um '(' , um vorderseitig den Methodenaufruf abzuschneiden: "   bei" System.Windows.Forms.Control.WndProc(Message& m)"
            'Denn STackTrace gibt auch die weggelassenen Parameter mit aus.
            'Anderseits soll zuletzt die Zeile angezeigt werden:
            '"   in d:\Eigene Dateien\Visual Studio 2010\Projects\ErrorHandling\SplashScreen\Main.vb:Zeile 48."
            For Each lstrLLLoop As String In larrFirst
                lstrTemp = lstrLLLoop
                'Zunächst nur potentielle Zeilenumbrüche/Trennzeichen einfügen.
                lintIndexBracketOpen = InStr(lstrTemp, "(")
                If lintIndexBracketOpen > 0 Then
                    'Methodenaufruf abschneiden, damit nur "   bei System.Windows.Forms.Control.WndProc" übrigbleibt.
                    lstrTemp = Left(lstrLLLoop, lintIndexBracketOpen - 1)
                End If
                ' Keep only the text after the last space, which drops the leading "bei" or "at".
                lintIndexSlash = InStrRev(lstrTemp, " ")
                If lintIndexSlash > 0 Then
                    lstrTemp = Mid(lstrTemp, lintIndexSlash + 1)
                End If
                larrSec = lstrTemp.Split(CChar("."))
                'Problem bei Trennungen von Namespace, Klasse, Methode.
                larrtemp = larrSec

                'Um gleich zu Beginn die Auflistung verständlicher zu machen.
                lstrTemp = ""
                ' Three or more parts give "Root - Class.Method", two give "Class.Method", and one
                ' is kept as is.
                If larrtemp.Length > 2 Then
                    lstrTemp = larrtemp(0) & " - "
                End If
                If larrtemp.Length > 1 Then
                    lstrTemp = lstrTemp & larrtemp(larrtemp.Length - 2) & "."
                End If
                If larrtemp.Length > 0 Then
                    lstrTemp = lstrTemp & larrtemp(larrtemp.Length - 1)
                End If

                'Zuletzt die Zeilenangabe abschneiden.
                Dim lstrLine As String = ""
                lintIndexSlash = InStrRev(lstrLLLoop, ":") ' in "   in d:\Eigene Dateien\Visual Studio 2010\Projects\ErrorHandling\SplashScreen\Main.vb:Zeile 34."
                ' Take the text after the last colon only when it holds no backslash. Otherwise
                ' that colon belongs to the drive letter of a path with no line number.
                If lintIndexSlash > 0 And (InStr(Mid(lstrLLLoop, lintIndexSlash + 1), "\") <= 0) Then
                    lstrLine = Mid(lstrLLLoop, lintIndexSlash + 1).TrimEnd(CChar("."))
                End If

                If Not String.IsNullOrEmpty(lstrLine) Then
                    lstrTemp = lstrTemp & ": " & lstrLine
                End If
                llstErrStack.Add(lstrTemp)
            Next

            lstrStack = String.Join(vbCrLf, llstErrStack)
        End If

        Return lstrStack
    End Function
End Class
End Namespace
