Imports System.Runtime.InteropServices
Imports System.Windows
Imports System.Windows.Interop

Namespace Common.VB.Classes

    ''' <summary>
    ''' Window helpers of the shared dialogs (CdMsgBox): grey out the close button of the title bar, bring a
    ''' window to the front.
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
