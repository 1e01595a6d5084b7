' Queries license status for six products by calling an export named softSENTRY, each from its own
' native library. Every public Get...License method passes its P/Invoke declaration as a delegate
' to CallSoftSentryFunc, which invokes it and hands back the native integer unchanged. Any
' exception during the call is swallowed, so callers receive 0 both when the library returns 0 and
' when the call fails.
Imports System.Runtime.InteropServices
Imports System.Threading
Public Class SoftSentry

    ''' <summary>
    ''' Matches the parameterless, Integer-returning softSENTRY exports so each Shared declaration
    ''' can be passed by AddressOf.
    ''' </summary>
    Private Delegate Function SoftSentryDelegate() As Integer
    Private _AutoResetEvent As New AutoResetEvent(False)

    Private Const WM_SYSCOMMAND As Integer = &H112
    Private Const SC_CLOSE As Integer = &HF060

    <DllImport("user32", EntryPoint:="SendMessageA", ExactSpelling:=True, _
      CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Private Shared Function SendMessage(ByVal hwnd As IntPtr, ByVal wMsg As Integer, _
      ByVal wParam As Integer, ByRef lParam As Integer) As Integer
    End Function

    Private Function CallSoftSentryFunc(ByVal pSoftSentryFunc As SoftSentryDelegate) As Integer
        Dim bRetVal As Integer = 0
        Dim iRet As Integer = 0
        ' Because DllImport binding is resolved on first call, a missing library or entry point
        ' throws here, such as DllNotFoundException, and is caught below.
        Try
            iRet = pSoftSentryFunc.Invoke
        Catch ex As Exception
        End Try
        ' iRet keeps its initial 0 when Invoke threw, so failure and a native result of 0 look the
        ' same.
        bRetVal = iRet
        Return bRetVal
    End Function

    ''' <summary>
    ''' ExactSpelling stops the marshaller from also trying softSENTRYA or softSENTRYW, so the
    ''' export must carry exactly this name.
    ''' </summary>
    <DllImport("Mscdwd.dll", EntryPoint:="softSENTRY", _
      ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Private Shared Function SoftSentryVelveLor() As Integer
    End Function

    Public Function GetVelveLorLicense() As Integer
        Dim iRetVal As Integer
        iRetVal = CallSoftSentryFunc(AddressOf SoftSentryVelveLor)
        Return iRetVal
    End Function

    <DllImport("mscdwf.dll", EntryPoint:="softSENTRY", _
      ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Private Shared Function SoftSentryWinFotoPlus() As Integer
    End Function

    Public Function GetWinFotoPlusLicense() As Integer
        Dim iRetVal As Integer
        iRetVal = CallSoftSentryFunc(AddressOf SoftSentryWinFotoPlus)
        Return iRetVal
    End Function

    <DllImport("mscdwdj.dll", EntryPoint:="softSENTRY", _
      ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Private Shared Function SoftSentryWinJournal() As Integer
    End Function

    Public Function GetWinJournalLicense() As Integer
        Dim iRetVal As Integer
        iRetVal = CallSoftSentryFunc(AddressOf SoftSentryWinJournal)
        Return iRetVal
    End Function

    <DllImport("mscdmem.dll", EntryPoint:="softSENTRY", _
      ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Private Shared Function SoftSentryWinMemo() As Integer
    End Function

    Public Function GetWinMemoLicense() As Integer
        Dim iRetVal As Integer
        iRetVal = CallSoftSentryFunc(AddressOf SoftSentryWinMemo)
        Return iRetVal
    End Function

    <DllImport("Mscdop.dll", EntryPoint:="softSENTRY", _
      ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Private Shared Function SoftSentryWinOpos() As Integer
    End Function

    Public Function GetWinOposLicense() As Integer
        Dim iRetVal As Integer
        iRetVal = CallSoftSentryFunc(AddressOf SoftSentryWinOpos)
        Return iRetVal
    End Function

    <DllImport("Mscdwm.dll", EntryPoint:="softSENTRY", _
      ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Private Shared Function SoftSentryWordMakro() As Integer
    End Function

    ''' <summary>
    ''' Same pattern as the other wrappers with no caching, so each call re-enters the native check.
    ''' </summary>
    Public Function GetWordMakroLicense() As Integer
        Dim iRetVal As Integer
        iRetVal = CallSoftSentryFunc(AddressOf SoftSentryWordMakro)
        Return iRetVal
    End Function

End Class
