' Lets the user pick devices from the shared AppSettings.DeviceList. On render it clears every
' IsSelected flag, preselects the device when the list has exactly one, and binds the list to the
' grid. Choosing OK clears Cancel, while Abbrechen clears all selections. The caller then reads
' Cancel and the IsSelected flags from the shared list.
Imports DataObjects
Imports System.Windows.Threading
Imports System.Linq
Imports System.Windows
Imports System.Windows.Controls

Public Class GeräteListe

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

#Region "Methods"

    Private Sub InitControls()
        Try

            ' Cancel stays True unless OK is pressed, including when the window is closed another
            ' way.
            Cancel = True
            AppSettings.DeviceList.ForEach(Sub(fc) fc.IsSelected = False)
            ' With a single device the user can confirm without ticking anything.
            If AppSettings.DeviceList.Count = 1 Then AppSettings.DeviceList(0).IsSelected = True
            radgrdcolBez.IsVisible = EvdaVelInterface.Instance.AlteNeueDokuAppRegistriert

            radgrdGeräteListe.ItemsSource = AppSettings.DeviceList

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

#End Region

#Region "Form Events"

    Private Sub Event_GeräteListe_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered
        Try
            Me.Cursor = Input.Cursors.Wait
            InitControls()
            Me.Cursor = Nothing

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    Private Sub Event_radbtnOKCancel_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Try
            If sender Is radbtnOK Then
                Cancel = False
            ElseIf sender Is radbtnAbbrechen Then
                ' Undoes the selections made in the grid, because they were written straight into
                ' the shared list.
                AppSettings.DeviceList.ForEach(Sub(fc) fc.IsSelected = False)
            End If
            Me.Close()
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

#End Region

End Class
