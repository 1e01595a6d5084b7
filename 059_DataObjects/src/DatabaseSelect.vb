' Modal database-selection dialog that reports its outcome through Cancel. Cancel stays True
' unless the OK button closed the window, and OK is enabled only while an entry other than the
' first is selected in the SQL Server combo box.
Imports System.Windows

''' <summary>
''' Interaction logic for DatabaseSelect.xaml
''' </summary>
Public Class DatabaseSelect

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Defaults to True, so closing the window any way other than OK reads as cancelled.
    ''' </summary>
    Private _Cancel As Boolean = True
    Public Property Cancel As Boolean
        Get
            Return _Cancel
        End Get
        Set(ByVal value As Boolean)
            _Cancel = value
        End Set
    End Property

    Private Sub Event_btnCancelOK_Click(sender As Object, e As RoutedEventArgs) Handles radbtnOK.Click, radbtnAbbrechen.Click
        Try
            If sender Is radbtnOK Then
                _Cancel = False
            Else
                _Cancel = True
            End If

            Me.Close()

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Event_radcboSQLServerDB_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles radcboSQLServerDB.SelectionChanged
        Try
            ' Index 0 disables OK, so the first entry can never be confirmed.
            If radcboSQLServerDB.SelectedIndex = 0 Then
                radbtnOK.IsEnabled = False
            Else
                radbtnOK.IsEnabled = True
            End If

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

End Class
