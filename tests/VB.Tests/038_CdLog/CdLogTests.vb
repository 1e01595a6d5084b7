' Checks CdLog.Logger the way a late-bound caller uses it: each test registers a named trace
' source with a CdTraceListener writing to this instance's .svclog file, creates the logger by
' type name and calls WriteEntry with the text, a number and the source name. Failures don't
' throw; they show up in LastError, which each WriteEntry resets. Logger.AddTraceSource is shared,
' so every test registers its sources under its own names.
Imports System.IO
Imports Common.VB.Classes.Logging
Imports Xunit

''' <summary>038 CdLog: a COM-style caller (late bound, as a VB6 or script host does with CreateObject("CdLog.Logger"))
''' writes through CdLog.Logger; the host has set up its trace source with a CdTraceListener, as its config file would.</summary>
Public Class CdLogTests

    Private ReadOnly _File As String = Path.Combine(Path.GetTempPath(), "cdlog_" & Guid.NewGuid().ToString("N") & ".svclog")

    ''' <summary>
    ''' maxFileSizeMB is set as a text attribute; a non-numeric value such as "viel" is expected to
    ''' turn up in LastError when the entry is written.
    ''' </summary>
    Private Function AddSource(pstrName As String, Optional pstrMaxFileSizeMB As String = Nothing) As CdTraceListener
        Dim ts = TraceSourceHelper.CreateTraceSource(pstrName, pstrName & "Switch", "All")
        Dim listener As New CdTraceListener(_File)
        If pstrMaxFileSizeMB IsNot Nothing Then listener.Attributes("maxFileSizeMB") = pstrMaxFileSizeMB
        ts.Listeners.Add(listener)
        Logger.AddTraceSource(ts, False)
        Return listener
    End Function

    Private Function TraceFile() As String
        ' FileShare.ReadWrite lets the file be read while the listener may still hold it open.
        Using sr As New StreamReader(New FileStream(_File, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            Return sr.ReadToEnd()
        End Using
    End Function

    Private Shared Function CreateObject() As Object
        ' throwOnError True makes a missing CdLog assembly fail here instead of returning Nothing.
        Return Activator.CreateInstance(Type.GetType("CdLog.Logger, CdLog", True))
    End Function

    <Fact>
    Public Sub ComCaller_WritesEntries_TheTraceFileHoldsThem()
        AddSource("CdLogHost")
        Dim objLog As Object = CreateObject()

        objLog.WriteEntry("Rechnung 4711 gedruckt", 8, "CdLogHost")
        objLog.WriteEntry("Drucker nicht erreichbar", 2, "CdLogHost")

        Assert.Equal("", objLog.LastError)
        Dim strText As String = TraceFile()
        Assert.Contains("Rechnung 4711 gedruckt", strText)
        Assert.Contains("Drucker nicht erreichbar", strText)
        Assert.Contains("<SubType Name=""Error"">", strText)
        ' The two entries have to appear in the file in the order they were written.
        Assert.True(strText.IndexOf("Rechnung 4711") < strText.IndexOf("Drucker nicht"))
    End Sub

    <Fact>
    Public Sub AFailingListener_ReachesTheCallerOnlyAsLastError_TheNextCallClearsIt()
        ' Both sources write to the same file; only the first one has an invalid size limit.
        AddSource("CdLogBroken", "viel")
        AddSource("CdLogGood")
        Dim objLog As Object = CreateObject()

        objLog.WriteEntry("geht nicht", 2, "CdLogBroken")
        Assert.Contains("maxFileSizeMB", CStr(objLog.LastError))

        objLog.WriteEntry("geht wieder", 8, "CdLogGood")
        Assert.Equal("", objLog.LastError)
        Assert.Contains("geht wieder", TraceFile())
    End Sub

    <Fact>
    Public Sub ALimitOf4096MB_IsNoError_TheEntryIsWritten()
        ' 4096 MB is 4,294,967,296 bytes, above Int32.MaxValue (2,147,483,647), and the test still
        ' expects the entry to be written without error.
        AddSource("CdLogGross", "4096")
        Dim objLog As Object = CreateObject()

        objLog.WriteEntry("Grosses Protokoll", 8, "CdLogGross")

        Assert.Equal("", objLog.LastError)
        Assert.Contains("Grosses Protokoll", TraceFile())
    End Sub

End Class
