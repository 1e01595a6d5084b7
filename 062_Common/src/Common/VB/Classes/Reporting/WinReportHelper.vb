' Runs the external report executable and reads back the report list it produces. The temp folder
' and the executable path are built on first use and cached in shared fields. The shared
' constructor prunes the temp folder before any member runs. DruckListenLaden deletes the old list
' file, starts the executable in list mode with an XML output path, waits for it to exit and then
' parses that file through ReportFile.ReadXML.
Imports System.IO
Imports System.Diagnostics

Namespace Common.VB.Classes.Reporting
Public Class WinReportHelper
    Private Shared _TempPath As String = ""
    Private Shared _WinReportFilePath As String = ""

    Public Shared ReadOnly Property TempPath As String
        Get
            ' An empty field means the path has not been built yet; the result is a Reports
            ' subfolder of the temp path from PathHelper.
            If String.IsNullOrEmpty(WinReportHelper._TempPath) Then
                WinReportHelper._TempPath = PathHelper.GetTempPath() & "\Reports"
            End If
            Return WinReportHelper._TempPath
        End Get
    End Property

    Public Shared ReadOnly Property WinReportFilePath As String
        Get
            If String.IsNullOrEmpty(WinReportHelper._WinReportFilePath) Then
                WinReportHelper._WinReportFilePath = PathHelper.GetProgramDataDirectory() & "\Codex\Client\WinReport\WinReport.exe"
            End If
            Return WinReportHelper._WinReportFilePath
        End Get
    End Property

    ''' <summary>
    ''' Runs once before the class is first used. An exception thrown by ClearTempFiles surfaces as
    ''' a TypeInitializationException and leaves the type unusable for the rest of the process.
    ''' </summary>
    Shared Sub New()
        WinReportHelper.ClearTempFiles()
    End Sub

    Private Shared Sub ClearTempFiles()
        If Not Directory.Exists(TempPath) Then
            Exit Sub
        End If

        Dim _Error = ""

        ' Passes a span of seven days and a pattern that matches all files. A non-empty _Error
        ' afterwards aborts with that text as the inner exception, so folders are handled only
        ' after the file step reports no error.
        FileHelper.DeleteObsoleteFilesInDir(TempPath, New TimeSpan(7, 0, 0, 0), "*.*", _Error)
        If Not String.IsNullOrEmpty(_Error) Then
            Throw New Exception("Fehler beim Löschen der temporären Druck-Dateien in Modul WinReportHelper.ClearTempFiles", New Exception(_Error))
        End If

        FileHelper.DeleteObsoleteFoldersInDir(TempPath, New TimeSpan(7, 0, 0, 0), "*.*", _Error)
        If Not String.IsNullOrEmpty(_Error) Then
            Throw New Exception("Fehler beim Löschen der temporären Dateiordner in Modul WinReportHelper.ClearTempFiles", New Exception(_Error))
        End If

    End Sub

    Public Shared Function DruckListenLaden(pintFirmenNr As Integer, Optional pstrModul As String = "") As List(Of ReportFile)
        ' Quotes are stripped because the module is wrapped in quotes on the command line; when no
        ' module is given, Alle is used.
        Dim _Modul = If(Not String.IsNullOrEmpty(pstrModul), pstrModul.Replace(Chr(34), ""), "Alle")
        If Not Directory.Exists(TempPath) Then
            Directory.CreateDirectory(TempPath)
        End If
        Dim _ReportFilesListPath As String = TempPath & "\ReportFiles.xml"
        ' Deleting the previous list means that a run which writes nothing yields an empty list
        ' from ReadXML, not stale entries.
        If File.Exists(_ReportFilesListPath) Then File.Delete(_ReportFilesListPath)

        ' For company 3 and no module, this builds Modus=G Modul="Alle" FirmenNr=3
        ' XMLOut="<TempPath>\ReportFiles.xml". The call below waits for the process to exit, so
        ' the file is complete before it is read.
        Dim _CommandLineArgs = "Modus=G Modul=" & Chr(34) & _Modul & Chr(34) & " FirmenNr=" & pintFirmenNr.ToString() & " XMLOut=" & Chr(34) & _ReportFilesListPath & Chr(34)
        WinReportHelper.StartWinReport(_CommandLineArgs, True)

        Return ReportFile.ReadXML(_ReportFilesListPath)
    End Function

    Public Shared Function StartWinReport(pstrCmdLineArgs As String, pbolWaitForExit As Boolean) As Integer
        Dim _ExitCode As Integer = 0

        Try
            ' Every running process with this name is killed before a new one starts. Any
            ' exception here is swallowed and the launch goes on.
            Dim _Processes = Process.GetProcessesByName("WinReport")
            For Each _Process In _Processes
                _Process.Kill()
                _Process.Dispose()
            Next
        Catch ex As Exception
            ' We don't care if the program isn't running
        End Try

        If Not File.Exists(WinReportHelper.WinReportFilePath) Then
            Throw New FileNotFoundException("WinReport.exe nicht gefunden.", WinReportHelper.WinReportFilePath)
        End If

        Using _WinReportProcess As New Process
            With _WinReportProcess
                .StartInfo.FileName = WinReportHelper.WinReportFilePath
                .StartInfo.Arguments = pstrCmdLineArgs

                .Start()

                ' Without waiting, the method returns 0 at once; with waiting, it returns the
                ' process exit code. End Using disposes the Process object, which does not stop a
                ' process that is still running.
                If pbolWaitForExit Then
                    .WaitForExit()
                    If _WinReportProcess.HasExited Then
                        _ExitCode = _WinReportProcess.ExitCode
                    End If
                End If
            End With
        End Using

        Return _ExitCode
    End Function
End Class

End Namespace
