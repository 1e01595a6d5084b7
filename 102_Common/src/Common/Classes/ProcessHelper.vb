Imports System.Threading
Imports System.Diagnostics
Imports System.Management
Imports System.Security.Principal

Namespace Common.Classes
    ''' <summary>
    ''' Shared helpers for killing, closing and starting processes and for checking administrator
    ''' rights. The class holds no state.
    ''' </summary>
    Public Class ProcessHelper

#Region "Public Methods"

        ''' <summary>
        ''' Kills the given process
        ''' </summary>
        ''' <param name="pstrProcessName">Process name</param>
        ''' <param name="pbolThrowException">If True it throws an exception if anything goes weong, otherwise it stays silent. </param>
        ''' <returns>True on success, False otherwise</returns>
        Public Shared Function KillProcess(ByVal pstrProcessName As String, ByVal pbolThrowException As Boolean) As Boolean

            ' The result stays False unless every matching process was killed. If
            ' pbolThrowException is False, any failure leaves it False.
            KillProcess = False

            Try

                Dim arrProcesses() As Process

                arrProcesses = Process.GetProcessesByName(pstrProcessName)

                ' If no process has that name, the loop does nothing and the function still
                ' returns True.
                For Each objProcess As Process In arrProcesses
                    objProcess.Kill()
                Next

                KillProcess = True

            Catch ex As Exception
                ' The original exception is passed on as the inner exception so the caller can see
                ' the real cause.
                If pbolThrowException = True Then
                    Throw New Exception("Der Prozess " & pstrProcessName & " konnte nicht geschlossen werden.", ex)
                End If
            End Try

        End Function


        ''' <summary>
        ''' Closes the given process properly by closing the main window.
        ''' </summary>
        ''' <param name="pstrProcessName">Name of the Process to close (without .EXE-Suffix).</param>
        ''' <param name="pbolThrowException">If True it throws an exception if anything goes weong, otherwise it stays silent. </param>
        ''' <returns>TRUE on succes, False otherwise</returns>
        Public Shared Function CloseProcessMainWindows(ByVal pstrProcessName As String, ByVal pbolThrowException As Boolean) As Boolean
            ' The recursion starts at depth 1. Only result 0 (no process of that name is left)
            ' counts as success, so -1, -2 and -3 all become False.
            CloseProcessMainWindows = CloseProcessMainWindows(pstrProcessName, pbolThrowException, 1) = 0
        End Function


        ''' <summary>
        ''' Closes the given process properly by closing the main window. May be called recursivly.
        ''' </summary>
        ''' <param name="pstrProcessName">Name of the Process to close (without .EXE-Suffix).</param>
        ''' <param name="pbolThrowException">If True it throws an exception if anything goes weong, otherwise it stays silent. </param>
        ''' <param name="pintRecursionDepth">Recursuion depth - must be > 0 </param>
        ''' <returns>0: Success
        ''' -1: Unknown error
        ''' -2: Recursion depth exceeded
        ''' - 3: Main window could not be closed</returns>
        Private Shared Function CloseProcessMainWindows(ByVal pstrProcessName As String, ByVal pbolThrowException As Boolean, _
                                                        ByVal pintRecursionDepth As Integer) As Integer

            CloseProcessMainWindows = -1

            Try

                ' Depth starts at 1 and each round waits 500 ms, so the function gives up after 40
                ' rounds, which is about 20 seconds.
                If pintRecursionDepth > 40 Then
                    CloseProcessMainWindows = -2
                    Exit Try
                End If

                Dim arrProcesses() As Process

                arrProcesses = Process.GetProcessesByName(pstrProcessName)

                If arrProcesses.Count = 0 Then
                    ' Success: Process is not running
                    CloseProcessMainWindows = 0
                    Exit Try
                End If

                For Each objProcess As Process In arrProcesses
                    ' CloseMainWindow only posts a close request. A False result (for example, a
                    ' process without a main window) stops at once with -3 instead of waiting.
                    If Not objProcess.CloseMainWindow() Then
                        CloseProcessMainWindows = -3
                        Exit Try
                    End If
                Next

                ' This gives the processes time to react before the next check. Each recursion
                ' reads the process list again, so processes that have exited drop out.
                Thread.Sleep(500)

                CloseProcessMainWindows = CloseProcessMainWindows(pstrProcessName, pbolThrowException, pintRecursionDepth + 1)

            Catch ex As Exception
                ' When the function stays silent, the caller gets the value assigned before the
                ' exception, normally -1.
                If pbolThrowException = True Then
                    Throw New Exception("Das Hauptfenster des Programms " & pstrProcessName & " konnte nicht geschlossen werden.", ex)
                End If
            End Try

        End Function

        ''' <summary>
        ''' Checks if the current process (this program) has administrator rights
        ''' </summary>
        ''' <returns>True if yes, False otherwise</returns>
        ''' <remarks>(::: Achtung: Im Debug-Modus von Visual Studio gibt die Funktion immer False zurück! :::)</remarks>
        Public Shared Function HasCurrentProgramAdminRights() As Boolean
            Dim objUser As WindowsIdentity
            Dim objPrincipal As WindowsPrincipal

            ' IsInRole(Administrator) is only True for an elevated token. Under UAC, an
            ' administrator running without elevation gets False.
            objUser = WindowsIdentity.GetCurrent()
            objPrincipal = New WindowsPrincipal(objUser)
            HasCurrentProgramAdminRights = objPrincipal.IsInRole(WindowsBuiltInRole.Administrator)

        End Function

        ''' <summary>
        ''' Starts a Windows process
        ''' </summary>
        ''' <param name="pstrFileName">File path of the program to be started with startingargument</param>
        ''' <param name="pstrCmdLineArgs"></param>
        ''' <param name="pbolWaitForExit">True = Wait until process is fully finished. False = Return immediatly</param>
        ''' <param name="penuWindowStyle">Window style of the process</param>
        ''' <param name="pintTimeOut_sec">Max. time to wait for the process to exit in seconds. If 0 -> Unlimited</param>
        ''' <param name="pbolRunAsAdmin">If true the Process is started as administrator (UAC)</param>
        ''' <param name="prefintOutExitCode">In case of success this param has value returned by the process. Has no meaning if waitforExit is set to false.</param>
        ''' <param name="prefstrErrMsg">In case of Error this paramter contains a detailed error-descriptiion</param>
        Public Shared Sub StartProcess(ByVal pstrFileName As String, ByVal pstrCmdLineArgs As String, _
                                       ByVal pbolWaitForExit As Boolean, ByRef prefintOutExitCode As Integer, _
                                       ByRef prefstrErrMsg As String, _
                                       Optional ByVal penuWindowStyle As ProcessWindowStyle = ProcessWindowStyle.Normal, _
                                       Optional ByVal pintTimeOut_sec As Integer = 0, _
                                       Optional ByVal pbolRunAsAdmin As Boolean = False)

            Try
                Using objProcess As New Process
                    objProcess.StartInfo.FileName = pstrFileName
                    objProcess.StartInfo.Arguments = pstrCmdLineArgs
                    objProcess.StartInfo.WindowStyle = penuWindowStyle
                    If pbolRunAsAdmin Then
                        ' "runas" asks UAC for elevation. It only takes effect when the shell
                        ' starts the process, which is the .NET Framework default.
                        objProcess.StartInfo.Verb = "runas"
                    Else
                        objProcess.StartInfo.Verb = ""
                    End If
                    objProcess.Start()
                    If pbolWaitForExit = True Then
                        If pintTimeOut_sec > 0 Then
                            ' The timeout is converted from seconds to milliseconds, e.g. 30
                            ' becomes 30000. Values must stay below 2147484 so the product fits in
                            ' an Integer.
                            If Not objProcess.WaitForExit(pintTimeOut_sec * 1000) Then
                                ' The process is still running when the timeout elapses, so it has no exit code yet.
                                prefintOutExitCode = -1
                                prefstrErrMsg = "Das folgende Programm wurde nicht innerhalb von " & pintTimeOut_sec.ToString() & _
                                                " Sekunden beendet:" & vbCrLf & pstrFileName & vbCrLf
                                Exit Sub
                            End If
                        Else
                            objProcess.WaitForExit()
                        End If
                    End If
                    ' ExitCode is only read when waiting. Without waiting, 0 is reported.
                    prefintOutExitCode = If(pbolWaitForExit, objProcess.ExitCode, 0)
                    prefstrErrMsg = String.Empty
                End Using
            Catch ex As Exception
                ' -1 marks failure. The caller should read prefstrErrMsg for the cause.
                prefintOutExitCode = -1
                prefstrErrMsg = "Das folgende Programm konnte nicht gestartet werden:" & vbCrLf & pstrFileName & _
                                vbCrLf & vbCrLf & "Details:" & vbCrLf & ex.[GetType]().Name & vbCrLf & ex.Message & vbCrLf

                Dim InnerEx As Exception
                InnerEx = ex.InnerException

                ' This walks the whole chain of inner exceptions, so the deepest cause is listed
                ' last.
                Do Until IsNothing(InnerEx)
                    prefstrErrMsg &= vbCrLf & InnerEx.[GetType]().Name & " (Inner Exception)" & vbCrLf & InnerEx.Message & vbCrLf

                    InnerEx = InnerEx.InnerException
                Loop

            End Try
        End Sub

#End Region

    End Class
End Namespace
