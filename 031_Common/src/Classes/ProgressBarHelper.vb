' Wraps WinForms progress bar updates so callers can pass Nothing and have them skipped.
Namespace Classes
    Public Class ProgressBarHelper

        Public Shared Sub ProgressBarPerformStep(ByRef poProgressBar As ProgressBar, ByVal poForm As Form)
            If Not IsNothing(poProgressBar) And Not IsNothing(poForm) Then
                poProgressBar.PerformStep()
                poForm.Refresh()
                ' Repainting the form and pumping pending messages lets the bar redraw while a
                ' long loop runs on the UI thread.
                Application.DoEvents()
            End If
        End Sub

        Public Shared Sub SetProgressBar(ByRef poProgressBar As ProgressBar, ByVal pintMinimum As Integer, ByVal pintMaximum As Integer, ByVal pintValue As Integer, ByVal pintStep As Integer)
            If Not IsNothing(poProgressBar) Then
                poProgressBar.Minimum = pintMinimum
                poProgressBar.Maximum = pintMaximum
                ' Value must lie between the Minimum and Maximum just set, or the ProgressBar
                ' throws.
                poProgressBar.Value = pintValue
                poProgressBar.Step = pintStep
            End If
        End Sub
    End Class
End Namespace
