' Provides a bindable base holding one list of Einstellung records, created per instance and
' changed by callers in place without notification.
Imports Common.Classes

Namespace Common.Data.Entities
Public Class EinstellungenBase
    Inherits PropertyChangedBase

    Dim _OriginalEinstellungen As New List(Of Einstellung)
    Public ReadOnly Property OriginalEinstellungen As List(Of Einstellung)
        Get
            Return _OriginalEinstellungen
        End Get
    End Property

End Class
End Namespace
