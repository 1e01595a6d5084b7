' Confirmation dialog whose Cancel property tells the caller, after the window closes, whether OK
' was chosen. Rendering sets the flag to True, and only the button named radbtnOK clears it. Every
' button click closes the window.
Imports Common.VB.Dialogs
Imports Telerik.Windows.Controls
Imports System.Windows

Public Class Alarm
    Private _Cancel As Boolean
    Public Property Cancel() As Boolean
        Get
            Return _Cancel
        End Get
        Set(ByVal value As Boolean)
            _Cancel = value
        End Set
    End Property
    Public Sub New()
        Me.InitializeComponent()
    End Sub

    Private Sub Event_radbtnOKCancel_Click(sender As Object, e As RoutedEventArgs)
        Try
            If CType(sender, RadButton).Name = "radbtnOK" Then
                _Cancel = False
            End If

            Me.Close()

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' The dialog counts as cancelled as soon as it is shown, so closing it any way other than OK
    ''' leaves Cancel True.
    ''' </summary>
    Private Sub Alarm_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered
        _Cancel = True
    End Sub

End Class
