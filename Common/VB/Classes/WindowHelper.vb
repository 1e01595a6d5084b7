Imports System.Runtime.InteropServices
Imports System.Windows
Imports System.Windows.Interop

Namespace Common.VB.Classes

    ''' <summary>
    ''' Window helpers of the shared dialogs (CdMsgBox, FindList/ModalInteropWindow): grey out the close button of
    ''' the title bar, drop the minimize button, bring a window to the front, attach a window to a foreign owner
    ''' window (a COM host's hwnd) and enable, disable, minimize or restore that owner.
    ''' </summary>
    Public Class WindowHelper

        Private Const SC_CLOSE As UInteger = &HF060UI
        Private Const MF_BYCOMMAND As UInteger = &H0UI
        Private Const MF_GRAYED As UInteger = &H1UI

        <DllImport("user32.dll")>
        Private Shared Function GetSystemMenu(hWnd As IntPtr, bRevert As Boolean) As IntPtr
        End Function

        <DllImport("user32.dll")>
        Private Shared Function EnableMenuItem(hMenu As IntPtr, uIDEnableItem As UInteger, uEnable As UInteger) As Boolean
        End Function

        Private Const GWL_STYLE As Integer = -16
        Private Const WS_MINIMIZEBOX As Integer = &H20000
        Private Const SW_MINIMIZE As Integer = 6
        Private Const SW_RESTORE As Integer = 9

        <DllImport("user32.dll")>
        Private Shared Function GetWindowLong(hWnd As IntPtr, nIndex As Integer) As Integer
        End Function

        <DllImport("user32.dll")>
        Private Shared Function SetWindowLong(hWnd As IntPtr, nIndex As Integer, dwNewLong As Integer) As Integer
        End Function

        <DllImport("user32.dll", EntryPoint:="EnableWindow")>
        Private Shared Function NativeEnableWindow(hWnd As IntPtr, bEnable As Boolean) As Boolean
        End Function

        <DllImport("user32.dll")>
        Private Shared Function ShowWindow(hWnd As IntPtr, nCmdShow As Integer) As Boolean
        End Function

        ''' <summary>
        ''' Greys out the close button (and Alt+F4 entry) of the window's system menu. Before the window has a
        ''' handle this is done once the handle exists.
        ''' </summary>
        Public Shared Sub DisableCloseButton(ByVal pWindow As Window)
            Dim hWnd As IntPtr = New WindowInteropHelper(pWindow).Handle
            If hWnd = IntPtr.Zero Then
                AddHandler pWindow.SourceInitialized, Sub(sender, e) DisableCloseButton(pWindow)
                Return
            End If
            Dim hMenu As IntPtr = GetSystemMenu(hWnd, False)
            If hMenu <> IntPtr.Zero Then EnableMenuItem(hMenu, SC_CLOSE, MF_BYCOMMAND Or MF_GRAYED)
        End Sub

        ''' <summary>
        ''' Removes the minimize button from the title bar (once the window has a handle).
        ''' </summary>
        Public Shared Sub DisableMinimizeButton(ByVal pWindow As Window)
            Dim hWnd As IntPtr = New WindowInteropHelper(pWindow).Handle
            If hWnd = IntPtr.Zero Then
                AddHandler pWindow.SourceInitialized, Sub(sender, e) DisableMinimizeButton(pWindow)
                Return
            End If
            SetWindowLong(hWnd, GWL_STYLE, GetWindowLong(hWnd, GWL_STYLE) And Not WS_MINIMIZEBOX)
        End Sub

        ''' <summary>
        ''' Makes the window with the handle pHwndParent the owner of pWindow, so pWindow stays above it.
        ''' </summary>
        Public Shared Sub SetParentWindow(ByVal pHwndParent As IntPtr, ByVal pWindow As Window)
            Dim helper As New WindowInteropHelper(pWindow)
            helper.Owner = pHwndParent
        End Sub

        Public Shared Sub EnableWindow(ByVal pHwnd As IntPtr)
            NativeEnableWindow(pHwnd, True)
        End Sub

        Public Shared Sub DisableWindow(ByVal pHwnd As IntPtr)
            NativeEnableWindow(pHwnd, False)
        End Sub

        Public Shared Sub MinimizeWindow(ByVal pHwnd As IntPtr)
            ShowWindow(pHwnd, SW_MINIMIZE)
        End Sub

        Public Shared Sub RestoreWindow(ByVal pHwnd As IntPtr)
            ShowWindow(pHwnd, SW_RESTORE)
        End Sub

        ''' <summary>
        ''' Restores a minimized window and puts it in front of the other windows.
        ''' </summary>
        Public Shared Sub BringToFront(ByVal pWindow As Window)
            If pWindow.WindowState = WindowState.Minimized Then pWindow.WindowState = WindowState.Normal
            pWindow.Activate()
            pWindow.Topmost = True
            pWindow.Topmost = False
            pWindow.Focus()
        End Sub

    End Class

End Namespace
