' Helpers to hide a form, or to show it again with its window state restored to normal.
Imports System.Windows.Forms

Module modHelperViews

    Public Sub FormAnzeigenNachHide(ByRef frmControl As Form)

        ' Any error here is ignored, so the remaining steps still run.
        On Error Resume Next
        frmControl.Visible = True
        frmControl.WindowState = FormWindowState.Normal
        frmControl.Refresh()

    End Sub

    Public Sub FormHide(ByRef frmControl As Form)

        Call frmControl.Hide()

    End Sub

End Module
