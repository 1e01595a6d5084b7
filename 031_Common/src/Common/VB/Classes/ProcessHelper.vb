' Starts, closes, kills and looks up local processes by name, and checks whether the current
' Windows user is in the Administrators role. Closing is retried. The public overload calls a
' private recursive one at depth 1. Each round asks every matching process to close its main
' window, waits 500 ms and calls itself again. It stops when no process with the name is left, a
' close request fails, or depth 40 is passed. Depending on pbolThrowException, failures come back
' as False or are rethrown inside a German message. StartProcess never throws and reports through
' its ByRef exit code and message.
Imports System.Diagnostics
Imports System.Linq
Imports System.Security.Principal
Imports System.Threading

Namespace Common.VB.Classes
Public Class ProcessHelper

   Public Shared Function CloseProcessMainWindows(pstrProcessName As String, pbolThrowException As Boolean) As Boolean
      ' The private overload returns 0 only when no process with the name remains, so the codes
      ' -1, -2 and -3 all become False.
      Return CloseProcessMainWindows(pstrProcessName, pbolThrowException, 1) = 0
   End Function
   Private Shared Function CloseProcessMainWindows(pstrProcessName As String, pbolThrowException As Boolean, pintRecursionDepth As Integer) As Integer
      Dim intResult As Integer = -1
      Try
         ' At 500 ms per round, this allows about 40 rounds, roughly 20 seconds, before giving up
         ' with -2.
         If pintRecursionDepth > 40 Then
            intResult = -2
            Exit Try
         End If
         Dim prcAll As Process() = Process.GetProcessesByName(pstrProcessName)
         If prcAll.Count = 0 Then
            intResult = 0
            Exit Try
         End If
         For Each prcCur In prcAll
            ' CloseMainWindow returns False when a process has no main window or that window is
            ' disabled. This ends the whole loop with -3 and no further retries.
            If prcCur.CloseMainWindow() = False Then
               intResult = -3
               Exit Try
            End If
         Next
         Thread.Sleep(500)
         intResult = CloseProcessMainWindows(pstrProcessName, pbolThrowException, pintRecursionDepth + 1)

      Catch ex As Exception
         ' With throwing on, an exception deep in the recursion is wrapped again at each level on
         ' its way out. With throwing off, the result is usually still -1.
         If pbolThrowException Then
            Throw New Exception("Das Hauptfenster des Programms " & pstrProcessName & " konnte nicht geschlossen werden.", ex)
         End If
      End Try
      Return intResult
   End Function

   Public Shared Function HasCurrentProgramAdminRights() As Boolean
      Dim wiIdentity = WindowsIdentity.GetCurrent()
      Dim wpPrincipal As New WindowsPrincipal(wiIdentity)

      Return wpPrincipal.IsInRole(WindowsBuiltInRole.Administrator)
   End Function

   Public Shared Function IsProcessRunning(pstrProcessName As String) As Boolean
      ' The name is matched without the ".exe" extension.
      Return Process.GetProcessesByName(pstrProcessName).Any
   End Function

   Public Shared Function KillProcess(pstrProcessName As String, pbolThrowException As Boolean, Optional pintWaitForExitTimeoutSec As Integer = 0) As Boolean
      Dim bolResult As Boolean = False
      Try
         Dim piKill As Process() = Process.GetProcessesByName(pstrProcessName)

         For Each prcCur In piKill
            ' Prozess abschießen
            prcCur.Kill()
            ' A timeout of 0 skips waiting, so the call may return while processes are still
            ' exiting. Waits run one process after another, so three processes with a 5-second
            ' timeout can take up to 15 seconds.
            If pintWaitForExitTimeoutSec <> 0 Then
               prcCur.WaitForExit(pintWaitForExitTimeoutSec * 1000)
            End If
         Next

         ' This is also True when no process with the name was found.
         bolResult = True

      Catch ex As Exception
         If pbolThrowException Then
            Throw New Exception("Der Prozess " & pstrProcessName & " konnte nicht geschlossen werden.", ex)
         End If
      End Try
      Return bolResult
   End Function

   Public Shared Sub StartProcess(pstrFileName As String, pstrCmdLineArgs As String, pbolWaitForExit As Boolean, ByRef prefintOutExitCode As Integer, ByRef prefstrErrMsg As String, Optional penuWindowStyle As ProcessWindowStyle = ProcessWindowStyle.Normal, Optional pintTimeOut_sec As Integer = 0, Optional pbolRunAsAdmin As Boolean = False)

      Try
         Using prcStart = New Process()
            prcStart.StartInfo.FileName = pstrFileName
            prcStart.StartInfo.Arguments = pstrCmdLineArgs
            prcStart.StartInfo.WindowStyle = penuWindowStyle

            ' The "runas" verb asks the shell to start the program elevated. An empty verb uses
            ' the default action.
            prcStart.StartInfo.Verb = If(pbolRunAsAdmin = True, "runas", "")
            prcStart.Start()
            ' Auf Beendigung warten
            If pbolWaitForExit Then
               If pintTimeOut_sec > 0 Then
                  If Not prcStart.WaitForExit(pintTimeOut_sec * 1000) Then
                     ' Still running after the timeout, so there is no exit code yet.
                     prefintOutExitCode = -1
                     prefstrErrMsg = "Das folgende Programm wurde nicht innerhalb von " & pintTimeOut_sec.ToString() & " Sekunden beendet:" & vbNewLine & pstrFileName & vbNewLine
                     Exit Sub
                  End If
               Else
                  prcStart.WaitForExit()
               End If
            End If

            ' The exit code is 0 whenever no waiting was requested.
            prefintOutExitCode = If(pbolWaitForExit, prcStart.ExitCode, 0)
            prefstrErrMsg = String.Empty
         End Using

      Catch ex As Exception
         ' Any failure leaves -1 and a German message naming the file and the exception details.
         prefintOutExitCode = -1

         ' Fehlermeldung setzen
         prefstrErrMsg = "Das folgende Programm konnte nicht gestartet werden:" & vbNewLine & pstrFileName & vbNewLine & vbNewLine

         ' Exception auflisten
         prefstrErrMsg &= "Details:" & vbNewLine & ex.GetType().Name & vbNewLine & ex.Message & vbNewLine

         ' Evtl. innere Exception
         Dim innerEx As Exception = ex.InnerException
         ' Walks the whole InnerException chain, appending each type name and message.
         While Not IsNothing(innerEx)
            prefstrErrMsg &= vbNewLine & innerEx.GetType().Name & " (Inner Exception)" & vbNewLine & innerEx.Message & vbNewLine
            innerEx = innerEx.InnerException
         End While
      End Try

   End Sub
End Class
End Namespace
