' MVVM Light message that carries only its sender and an optional Tag object.
Imports GalaSoft.MvvmLight

Namespace Messages
Public Class ClearSortingMessage
    Inherits Messaging.MessageBase

    Public Property Tag As Object

    Sub New(pSender As Object, Optional pTag As Object = Nothing)
        MyBase.New(pSender)

        Me.Tag = pTag
    End Sub
End Class

End Namespace
