' Runs the external report program and reads back the list of report files it produces. The shared
' constructor cleans TempPath once, before any member is used. Both paths are computed on first
' use and cached in shared fields. DruckListenLaden passes an XML output path under TempPath to
' StartWinReport and then parses that file with ReportFile.ReadXML.
Imports System.Diagnostics
Imports System.IO

Namespace Common.VB.Classes.Reporting
    Public Class WinReportHelper

#Region " Fields "
        Private Shared _TempPath As String = ""
        Private Shared _WinReportFilePath As String = ""
#End Region ' Fields

#Region " Properties "

        Public Shared ReadOnly Property TempPath As String
            Get
                ' Computed on first use and cached, so a later change of the underlying temp path
                ' is not picked up.
                If String.IsNullOrEmpty(_TempPath) Then _TempPath = PathHelper.GetTempPath() & "\Reports"
                Return _TempPath
            End Get
        End Property

        Public Shared ReadOnly Property WinReportFilePath As String
            Get
                If String.IsNullOrEmpty(_WinReportFilePath) Then _WinReportFilePath = PathHelper.GetProgramDataDirectory() & "\Codex\Client\WinReport\WinReport.exe"
                Return _WinReportFilePath
            End Get
        End Property

#End Region ' Properties

#Region " Constructors "

        ''' <summary>
        ''' Runs once, before the first access to any shared member. An exception thrown here
        ''' surfaces as a TypeInitializationException and leaves the class unusable for the rest of
        ''' the application domain.
        ''' </summary>
        Shared Sub New()
            ClearTempFiles()
        End Sub

#End Region ' Constructors

#Region " Methods "

        Private Shared Sub ClearTempFiles()
            Dim strErrMsg As String

            If Directory.Exists(TempPath) Then
                strErrMsg = ""
                ' Passes a seven-day age and the *.* pattern, first for files and then for
                ' folders. A non-empty error message after either call becomes an exception that
                ' carries the message as its inner exception.
                FileHelper.DeleteObsoleteFilesInDir(TempPath, New TimeSpan(7, 0, 0, 0), "*.*", strErrMsg)
                If Not String.IsNullOrEmpty(strErrMsg) Then Throw New Exception("Fehler beim Löschen der temporären Druck-Dateien in Modul WinReportHelper.ClearTempFiles", New Exception(strErrMsg))
                FileHelper.DeleteObsoleteFoldersInDir(TempPath, New TimeSpan(7, 0, 0, 0), "*.*", strErrMsg)
                If Not String.IsNullOrEmpty(strErrMsg) Then Throw New Exception("Fehler beim Löschen der temporären Dateiordner in Modul WinReportHelper.ClearTempFiles", New Exception(strErrMsg))
            End If
        End Sub

        Public Shared Function DruckListenLaden(pintFirmenNr As Integer, Optional pstrModul As String = "") As List(Of ReportFile)
            ' An empty module becomes "Alle". For firm 3 and no module, the arguments read Modus=G
            ' Modul="Alle" FirmenNr=3 XMLOut="<TempPath>\ReportFiles.xml".
            Dim strModul As String = If(Not String.IsNullOrEmpty(pstrModul), pstrModul, "Alle")
            If Not Directory.Exists(TempPath) Then Directory.CreateDirectory(TempPath)
            Dim strReportFilesXMLPath As String = TempPath & "\ReportFiles.xml"
            ' Deleting the previous output first keeps ReadXML from returning a stale list. If the
            ' program writes no file, the result is an empty list.
            If File.Exists(strReportFilesXMLPath) Then File.Delete(strReportFilesXMLPath)
            StartWinReport("Modus=G Modul=""" & strModul & """ FirmenNr=" & pintFirmenNr.ToString & " XMLOut=""" & strReportFilesXMLPath & """", True)
            Return ReportFile.ReadXML(strReportFilesXMLPath)
        End Function

        ''' <summary>
        ''' Starts WinReport.exe with passed command line arguments
        ''' </summary>
        ''' <returns>ExitCode of WinReport.exe process</returns>
        Public Shared Function StartWinReport(pstrCmdLineArgs As String, pbolWaitForExit As Boolean) As Integer
            Dim intReturn As Integer
            Dim prs As Process
            Dim arrProcesse() As Process = Nothing

            Try
                Dim i As Integer

                ' Each running process with this name is killed before the new start. Failures are
                ' ignored, and the Finally disposes the process handles either way.
                arrProcesse = Process.GetProcessesByName("WinReport")
                For i = 0 To arrProcesse.Length - 1
                    arrProcesse(i).Kill()
                Next
            Catch ex As Exception
                ' dann eben nicht.
            Finally
                If arrProcesse IsNot Nothing Then
                    For Each prsAlt As Process In arrProcesse
                        prsAlt.Dispose()
                    Next
                End If
            End Try
            If Not File.Exists(WinReportFilePath) Then Throw New FileNotFoundException("WinReport.exe nicht gefunden.", WinReportFilePath)
            intReturn = 0
            prs = New Process
            Try
                With prs
                    .StartInfo.FileName = WinReportFilePath
                    .StartInfo.Arguments = pstrCmdLineArgs
                    .Start()
                    ' Without waiting the method returns 0; otherwise it returns the program's
                    ' exit code.
                    If pbolWaitForExit Then
                        .WaitForExit()
                        If prs.HasExited Then intReturn = prs.ExitCode
                    End If
                End With
            Finally
                prs.Dispose()
            End Try

            Return intReturn
        End Function

#End Region ' Methods

    End Class

End Namespace
