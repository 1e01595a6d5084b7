' Modal choice dialog whose Cancel property tells the caller how it was closed. Cancel starts True
' and only the OK button sets it False, so closing the window any other way counts as cancelling.
' OK is enabled only while the combo box has an entry other than the first selected.
Imports System.Windows
Imports System.Windows.Controls
Imports Common.VB.Dialogs

Partial Public Class DatabaseSelect

    ''' <summary>
    ''' Starts True so a window closed without either button reads as cancelled.
    ''' </summary>
    Private _Cancel As Boolean = True

#Region "Properties"
    Public Property Cancel() As Boolean
        Get
            Return _Cancel
        End Get
        Set(ByVal value As Boolean)
            _Cancel = value
        End Set
    End Property
#End Region

#Region "Events"
    Private Sub Event_btnCancelOK_Click(sender As Object, e As RoutedEventArgs) Handles radbtnOK.Click, radbtnAbbrechen.Click
        Try

            ' Both buttons share this handler; the sender decides which result is stored before
            ' the window closes.
            If sender Is radbtnOK Then
                _Cancel = False
            Else
                _Cancel = True
            End If

            Me.Close()

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Event_radcboSQLServerDB_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles radcboSQLServerDB.SelectionChanged
        Try

            ' Index 0 disables OK, so the first entry can never be confirmed.
            If radcboSQLServerDB.SelectedIndex = 0 Then
                radbtnOK.IsEnabled = False
            Else
                radbtnOK.IsEnabled = True
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
#End Region

End Class
