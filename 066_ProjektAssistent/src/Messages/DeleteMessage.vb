' Message with a sender, an optional Tag and a Cancel flag; the constructor does not set Cancel,
' so it starts as False.
Imports GalaSoft.MvvmLight

Namespace Messages
Public Class DeleteMessage
    Inherits Messaging.MessageBase

    Public Property Cancel As Boolean
    Public Property Tag As Object

    Sub New(pSender As Object, Optional pTag As Object = Nothing)
        MyBase.New(pSender)

        Me.Tag = pTag
    End Sub
End Class

End Namespace
