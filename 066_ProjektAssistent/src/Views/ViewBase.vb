' Base control for the views. It makes each view keyboard-focusable and focuses it on a mouse
' press. On load, a panel content without a background gets a transparent brush, because WPF does
' not hit-test a null background, and clicks on empty areas would otherwise miss the view.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports Common.Interfaces
Imports ProjektAssistent.Classes

Namespace Views
Public Class ViewBase: Inherits UserControl

Private Sub ViewBase_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
  Try
    Focusable = True
    Dim mobjPanel As Panel = TryCast(Content, Panel)
    If Not IsNothing(mobjPanel) AndAlso IsNothing(mobjPanel.Background) Then mobjPanel.Background = Brushes.Transparent
  Catch ex As Exception
    DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
  End Try
End Sub

Private Sub ViewBase_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseDown
  Try
    Keyboard.Focus(TryCast(Me, IInputElement))
  Catch ex As Exception
    DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
  End Try
End Sub
End Class
End Namespace
