' Collects the radio buttons named "_<name>_<n>" under the owner and passes each one's
' CheckedChanged on through one event. When the selection moves within a group, both buttons
' change state, so subscribers see two events and should test Checked.
Imports System.Windows.Forms

Namespace Common.VB.UserControls.WinFormsControls
  Public Class RadioButtonList
    Inherits BaseControlList(Of RadioButton)

    '============================================
    ' Ereignisse der RadioButtons abfangen
    '

    ' Checked-PropertyChanged
    Public Event CheckedChanged As EventHandler
    Private Sub Evt_OnCheckedChanged(sender As Object, e As EventArgs)
      RaiseEvent CheckedChanged(sender, e)
    End Sub

    Public Sub New(pOwnerControl As Control, pstrName As String)
      MyBase.New(pOwnerControl, pstrName)
    End Sub

    Protected Overrides Sub AddEventHandlers(pItem As RadioButton)
      AddHandler pItem.CheckedChanged, AddressOf Evt_OnCheckedChanged
    End Sub
  End Class
End Namespace
