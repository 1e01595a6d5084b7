' Provides a date-picking dialog whose calendar opens on today, with a Today button that jumps
' back to it. OK and Cancel both close the window and record in Cancel which one was pressed, so
' the caller can read the outcome after the dialog closes.
Imports System.Windows
Imports Common.VB
Imports Common.VB.Dialogs

Namespace Windows

Public Class Kalender
	''' <summary>
	''' Defaults to False, so closing the window any other way reads as not cancelled.
	''' </summary>
	Private _Cancel As Boolean
	Public Sub New()

		' This call is required by the designer.
		InitializeComponent()

		' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Property Cancel() As Boolean
        Get
            Return _Cancel
        End Get
        Set
            _Cancel = Value
        End Set
    End Property

    Private Sub Event_Kalender_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered
		Try
			InitControls()

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Event_radbtnTodayOKCancel_Click(sender As Object, e As RoutedEventArgs)
        Try
            ' One handler serves all three buttons by comparing the sender's identity. Any other
            ' sender does nothing.
            Select Case True
                Case sender Is radbtnToday
                    radcalKalender.SelectedDate = Date.Today
                    ' DisplayDate is set as well, so the calendar view scrolls to today's month.
                    radcalKalender.DisplayDate = Date.Today

                Case sender Is radbtnCancel
                    _Cancel = True          'Abbruch
                    Close()

                Case sender Is radbtnOK
                    _Cancel = False
                    Close()

            End Select

		Catch ex As Exception
			CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
		End Try
	End Sub

	Private Sub InitControls()
		Try
			With radcalKalender
				.SelectedDate = Date.Today
				.DisplayDate = Date.Today
			End With

		Catch ex As Exception
			CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
		End Try
	End Sub

End Class
End Namespace
