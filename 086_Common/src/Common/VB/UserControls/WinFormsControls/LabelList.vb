' Collects the labels named "_<name>_<n>" under the owner and passes each label's Click on through
' one Click event. The sender stays the clicked label, so GetIndex(sender) returns its index.
Imports System.Windows.Forms

Namespace Common.VB.UserControls.WinFormsControls
  Public Class LabelList
    Inherits BaseControlList(Of Label)

    '============================================
    ' Ereignisse der Labels abfangen
    '

    ' Click
    Public Event Click As EventHandler
    Private Sub Evt_OnClick(sender As Object, e As EventArgs)
      RaiseEvent Click(sender, e)
    End Sub

    Public Sub New(pOwnerControl As Control, pstrName As String)
      MyBase.New(pOwnerControl, pstrName)
    End Sub

    Protected Overrides Sub AddEventHandlers(pItem As Label)
      AddHandler pItem.Click, AddressOf Evt_OnClick
    End Sub
  End Class
End Namespace
