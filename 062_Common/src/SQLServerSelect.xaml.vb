' A dialog that lets the user pick an SQL server from a combo box and reports through Cancel
' whether the choice was confirmed; OK stays disabled while the first combo entry is selected.
Option Strict On
Option Explicit On

Imports System.Windows
Imports System.Windows.Controls
Imports Common.VB.Dialogs

Public Class SQLServerSelect

    ''' <summary>
    ''' Starts as True, so closing the window in any way other than the OK button leaves the result
    ''' as cancelled.
    ''' </summary>
    Private _Cancel As Boolean = True

#Region "Properties"
    Public Property Cancel() As Boolean
        Get
            Return Me._Cancel
        End Get
        Set(ByVal value As Boolean)
            Me._Cancel = value
        End Set
    End Property
#End Region

    Private Sub Event_btnCancelOK_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles radbtnAbbrechen.Click, radbtnOK.Click
        Try
            If sender Is radbtnOK Then
                Me._Cancel = False
            Else
                Me._Cancel = True
            End If

            Me.Close()

        Catch ex As Exception
            Call CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

        End Try
    End Sub

    Private Sub Event_radcboSQLServer_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles radcboSQLServer.SelectionChanged
        Try
            ' Index 0 disables OK, and any other index enables it, including -1 when nothing is
            ' selected.
            If Me.radcboSQLServer.SelectedIndex = 0 Then
                Me.radbtnOK.IsEnabled = False
            Else
                Me.radbtnOK.IsEnabled = True
            End If
        Catch ex As Exception
            Call CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

        End Try
    End Sub
End Class
