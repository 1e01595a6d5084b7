' Provides a base window that can be parented to a native window handle and, on request, carries
' that parent's minimised and restored state along with its own.
Imports System.Windows
Imports Common.VB.Classes

Namespace Common.VB.Dialogs
Public Class ModalInteropWindow
    Inherits Window

#Region "Private Members"
    Private _HwndParent As Integer = 0

    Private _SynchronizeParentWindowState As Boolean = False
#End Region

#Region "Properties"
    Public Property HwndParent As Integer
        Get
            Return _HwndParent
        End Get
        Set(value As Integer)
            _HwndParent = value
            ' Only a non-zero handle triggers parenting; setting 0 later does not detach the
            ' window.
            If _HwndParent <> 0 Then
                Call WindowHelper.SetParentWindow(New IntPtr(_HwndParent), Me)
            End If
        End Set
    End Property

    Public Property SynchronizeParentWindowState As Boolean
        Get
            Return _SynchronizeParentWindowState
        End Get
        Set(value As Boolean)
            _SynchronizeParentWindowState = value
        End Set
    End Property
#End Region

#Region "Event Handlers"
    Private Sub Evt_Window_StateChanged(sender As Object, e As EventArgs) Handles Me.StateChanged
        ' A Static local keeps the previous state per instance between calls.
        Static elinkWindowStateLast As WindowState = WindowState.Normal

        If Me.SynchronizeParentWindowState And Me.HwndParent <> 0 Then
            Dim lelinkParent As IntPtr = New IntPtr(Me.HwndParent)

            ' On minimise the parent is enabled and minimised; on the next change away from
            ' minimised it is restored and disabled again.
            If Me.WindowState = WindowState.Minimized Then
                Call WindowHelper.EnableWindow(lelinkParent)
                Call WindowHelper.MinimizeWindow(lelinkParent)
            Else
                If elinkWindowStateLast = WindowState.Minimized Then
                    Call WindowHelper.RestoreWindow(lelinkParent)
                    Call WindowHelper.DisableWindow(lelinkParent)

                End If
            End If
        End If

        ' Updated on every state change, even when syncing is off.
        elinkWindowStateLast = Me.WindowState
    End Sub
#End Region
End Class

End Namespace
