' Pairs two strings, PrjNr and BZPGUID, with no validation of either.
Namespace DataObjects
    Public Class DataObjectProjektBZPGUID

        Property PrjNr As String
        Property BZPGUID As String

    End Class

End Namespace
