' Collects the text boxes named "_<name>_<n>" under the owner and passes their Leave, KeyPress and
' TextChanged events on through three matching events, each keeping the text box as sender.
' GetIndex(sender) therefore tells a subscriber which box fired.
Imports System.Windows.Forms

Namespace Common.VB.UserControls.WinFormsControls
  Public Class TextBoxList
    Inherits BaseControlList(Of TextBox)

    '============================================
    ' Ereignisse der TextBoxen abfangen
    '

    ' KeyPress
    Public Event KeyPress As EventHandler(Of KeyPressEventArgs)
    Private Sub Evt_OnKeyPress(sender As Object, e As KeyPressEventArgs)
      ' The original KeyPressEventArgs object is passed on, so a subscriber that sets e.Handled
      ' suppresses the key in the source text box.
      RaiseEvent KeyPress(sender, e)
    End Sub

    ' Leave
    Public Event Leave As EventHandler
    Private Sub Evt_OnLeave(sender As Object, e As EventArgs)
      RaiseEvent Leave(sender, e)
    End Sub

    ' TextChanged
    Public Event TextChanged As EventHandler
    Private Sub Evt_OnTextChanged(sender As Object, e As EventArgs)
      RaiseEvent TextChanged(sender, e)
    End Sub


    Public Sub New(pOwnerControl As Control, pstrName As String)
      MyBase.New(pOwnerControl, pstrName)
    End Sub

    Protected Overrides Sub AddEventHandlers(pItem As TextBox)
      ' Three handlers are attached per text box, one for each forwarded event.
      AddHandler pItem.Leave, AddressOf Evt_OnLeave
      AddHandler pItem.KeyPress, AddressOf Evt_OnKeyPress
      AddHandler pItem.TextChanged, AddressOf Evt_OnTextChanged
    End Sub
  End Class
End Namespace
