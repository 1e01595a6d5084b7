' Plain data holder for a device entry with a selection flag.
Namespace DataObjects

    Public Class DataObjectDevice

        Public Property Bez As String
        Public Property ID As String
        Public Property IsSelected As Boolean
        Public Property Name As String

    End Class

End Namespace
