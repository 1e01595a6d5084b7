' MvvmLight message that hands a list of selected DataField objects from a sender to its
' receivers. The constructor stores the given list itself, not a copy.
Imports GalaSoft.MvvmLight.Messaging
Imports System.Collections.Generic

Namespace Classes.Messages
Public Class DataFieldsSelectedMessage
    Inherits MessageBase

    Private _DataFieldsList As List(Of DataField)
    Public Property DataFieldsList As List(Of DataField)
        Get
            Return _DataFieldsList
        End Get
        Set(value As List(Of DataField))
            _DataFieldsList = value
        End Set
    End Property

    Sub New(ByVal plisDataFieldsList As List(Of DataField))
        Me.DataFieldsList = plisDataFieldsList
    End Sub
End Class
End Namespace
