' Exposes a raw window handle through the Windows Forms IWin32Window interface, so APIs that take
' an owner window can be given a handle obtained elsewhere.
Imports System.Windows.Forms

Namespace Common.Classes
Public Class Win32WindowWrapper : Implements IWin32Window
    Public Sub New(handle As IntPtr)
        _hwnd = handle
    End Sub

    Public ReadOnly Property Handle() As IntPtr Implements _
     System.Windows.Forms.IWin32Window.Handle
        Get
            Return _hwnd
        End Get
    End Property

    Private _hwnd As IntPtr
End Class
End Namespace
