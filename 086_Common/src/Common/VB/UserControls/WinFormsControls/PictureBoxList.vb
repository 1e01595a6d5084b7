' Collects the picture boxes named "_<name>_<n>" under the owner and passes each one's Click on
' through one Click event. The sender stays the clicked picture box, so GetIndex(sender) returns
' its position.
Imports System.Windows.Forms

Namespace Common.VB.UserControls.WinFormsControls
  Public Class PictureBoxList
    Inherits BaseControlList(Of PictureBox)

    '============================================
    ' Ereignisse der PictureBoxen abfangen
    '

    ' Click
    Public Event Click As EventHandler
    Private Sub Evt_OnClick(sender As Object, e As EventArgs)
      RaiseEvent Click(sender, e)
    End Sub

    Public Sub New(pOwnerControl As Control, pstrName As String)
      MyBase.New(pOwnerControl, pstrName)
    End Sub

    Protected Overrides Sub AddEventHandlers(pItem As PictureBox)
      AddHandler pItem.Click, AddressOf Evt_OnClick
    End Sub
  End Class
End Namespace
