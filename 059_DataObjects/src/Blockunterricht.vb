''' <summary>
''' Holds a DatumVon and DatumBis date pair; nothing checks their order.
''' </summary>
Public Class Blockunterricht
    Public Property DatumVon As Date
    Public Property DatumBis As Date
End Class
