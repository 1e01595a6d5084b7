' Wraps an optional WinForms ProgressBar so callers can set it up and advance it without checking
' it themselves. Each method does nothing when the helper was constructed with Nothing.
Option Explicit On
Option Strict On

Namespace Classes
Public Class ProgressBarHelper
    Private ReadOnly _ProgressBar As System.Windows.Forms.ProgressBar

    Public Sub New(pProgressBar As System.Windows.Forms.ProgressBar)
        _ProgressBar = pProgressBar
    End Sub

    Public Sub ProgressBarPerformStep()
        If Not IsNothing(_ProgressBar) Then
            _ProgressBar.PerformStep()
            ' Refreshing the parent and pumping messages lets the bar repaint while long work runs
            ' on the UI thread, though DoEvents also handles other pending input.
            If Not IsNothing(_ProgressBar.Parent) Then _ProgressBar.Parent.Refresh()
            System.Windows.Forms.Application.DoEvents()
        End If
    End Sub

    Public Sub SetProgressbar(pintMinimum As Integer, pintMaximum As Integer, pintValue As Integer, pintStep As Integer)
        If Not IsNothing(_ProgressBar) Then
            _ProgressBar.Minimum = pintMinimum
            _ProgressBar.Maximum = pintMaximum
            ' Value is set after the range and must lie between pintMinimum and pintMaximum, or
            ' the ProgressBar throws ArgumentOutOfRangeException.
            _ProgressBar.Value = pintValue
            _ProgressBar.Step = pintStep
        End If
    End Sub

End Class
End Namespace
