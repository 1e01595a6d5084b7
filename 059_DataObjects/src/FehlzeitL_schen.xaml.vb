' Shows a yes/no dialog whose answer is read from Cancel after it closes. Cancel becomes True once
' the content renders, and only the OK button clears it, so any other way of closing counts as
' cancelling.
Imports CommonPlanBZP.DataObjects
Imports DataObjects
Imports System.Windows.Threading
Imports System.Windows
Imports System.Windows.Controls

Public Class FehlzeitLöschen

#Region "Declarations"

    Private _Cancel As Boolean

#End Region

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

#Region "Form Events"

    ''' <summary>
    ''' Any sender other than radbtnOK leaves Cancel at True, so the other button only closes the
    ''' window.
    ''' </summary>
    Private Sub Event_radbtnOKCancel_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Try
            If sender Is radbtnOK Then
                _Cancel = False
            End If
            Me.Close()
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub FehlzeitLöschen_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered
        Try
            ' Setting this on render makes Cancel default to True before any button is pressed.
            _Cancel = True

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

#End Region

End Class
