' MVVM Light message that names a list control and carries an optional Tag. ListControlItems is
' not set by the constructor and stays Nothing until something assigns it.
Imports GalaSoft.MvvmLight

Public Class GetListControlItemsMessage(Of T)
    Inherits Messaging.MessageBase

    Public Property ListControlItems As IEnumerable(Of T)
    Public Property ListControlName As String
    Public Property Tag As Object

    Sub New(pSender As Object, pstrListControlName As String, Optional pTag As Object = Nothing)
        MyBase.New(pSender)

        Me.ListControlName = pstrListControlName
        Me.Tag = pTag
    End Sub
End Class
