' Generic message that carries dragged data of type T from its sender, plus an optional Tag; the
' constructor sets both.
Imports GalaSoft.MvvmLight

Namespace Messages
Public Class DragStartedMessage(Of T)
    Inherits Messaging.MessageBase

    Public Property Tag As Object
    Public Property DragData As T

    Sub New(pSender As Object, pDragData As T, Optional pTag As Object = Nothing)
        MyBase.New(pSender)

        Me.Tag = pTag
        Me.DragData = pDragData
    End Sub
End Class
End Namespace
