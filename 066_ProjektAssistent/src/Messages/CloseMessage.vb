' Message that asks a view to close. MainWindow applies a non-Nothing DialogResult to the window,
' and calls Close when DialogResult is Nothing.
Imports GalaSoft.MvvmLight

Namespace Messages
Public Class CloseMessage
    Inherits Messaging.MessageBase

    Public Property Tag As Object

    Public Property DialogResult As Boolean?

    Sub New(pSender As Object, pDialogResult As Boolean?, Optional pTag As Object = Nothing)
        MyBase.New(pSender)
        Me.DialogResult = pDialogResult
        Me.Tag = pTag
    End Sub

End Class

End Namespace
