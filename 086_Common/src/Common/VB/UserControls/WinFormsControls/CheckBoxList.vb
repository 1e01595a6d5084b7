' Collects the check boxes named "_<name>_<n>" under the owner and passes each one's
' CheckedChanged on through a single event. The sender is the changed check box, so
' GetIndex(sender) tells subscribers which one changed.
Imports System.Windows.Forms

Namespace Common.VB.UserControls.WinFormsControls
  Public Class CheckBoxList
    Inherits BaseControlList(Of CheckBox)

    '============================================
    ' Ereignisse der CheckBoxen abfangen
    '

    ' Checked-PropertyChanged
    Public Event CheckedChanged As EventHandler
    Private Sub Evt_OnCheckedChanged(sender As Object, e As EventArgs)
      RaiseEvent CheckedChanged(sender, e)
    End Sub

    Public Sub New(pOwnerControl As Control, pstrName As String)
      MyBase.New(pOwnerControl, pstrName)
    End Sub

    Protected Overrides Sub AddEventHandlers(pItem As CheckBox)
      AddHandler pItem.CheckedChanged, AddressOf Evt_OnCheckedChanged
    End Sub
  End Class
End Namespace
