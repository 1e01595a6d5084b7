' Plain data holder with a label, an identifier string and a Boolean flag.
Namespace DataObjects
    Public Class DataObjectBauphase

        Property Bezeichnung As String
        Property BZPGUID As String
        Property Gerüst As Boolean

    End Class
End Namespace
