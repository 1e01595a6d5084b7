' Pairs a date with an integer index and holds nothing else.
Namespace DataObjects
    Public Class DataObjectAuswertungAbwesenheitJahresübersicht
        Property Datum As System.DateTime
        Property StdPrjIndex As Integer


    End Class

End Namespace
