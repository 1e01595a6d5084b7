' Lets the user pick a database from a combo box, enabling OK only when an entry other than the
' first is selected. Pressing OK sets Cancel to False before closing, so the caller reads Cancel
' after the window closes to know whether a choice was confirmed.
Imports System.Windows
Imports Common.VB.Dialogs

Public Class DatabaseSelect
    Inherits Window

    ''' <summary>
    ''' Starts True, so closing without pressing OK reports a cancel.
    ''' </summary>
    Private _Cancel As Boolean = True

    Public Property Cancel() As Boolean
        Get
            Return _Cancel
        End Get
        Set(ByVal value As Boolean)
            _Cancel = value
        End Set
    End Property

    Private Sub Event_btnCancelOK_Click(sender As Object, e As RoutedEventArgs) Handles radbtnOK.Click, radbtnAbbrechen.Click
        Try
            ' Both buttons share this handler, and only OK clears the flag.
            If sender Is radbtnOK Then
                _Cancel = False
            Else
                _Cancel = True
            End If

            Close()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    Private Sub Event_radcboSQLServerDB_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles radcboSQLServerDB.SelectionChanged
        Try
            ' Index 0 counts as no database chosen, so OK stays disabled; selecting index 2, for
            ' example, enables it.
            If radcboSQLServerDB.SelectedIndex = 0 Then
                radbtnOK.IsEnabled = False
            Else
                radbtnOK.IsEnabled = True
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

End Class
