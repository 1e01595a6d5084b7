' Holds one row of plain data: a name, a Boolean flag, a search text and six separate string lists
' with the suffixes Mo through Sa.
Namespace DataObjects
    Public Class DataObjectArbeitseinteilungWoche

        Property Name As String
        Property Reparatur As Boolean
        Property Suchbegriff As String
        ''' <summary>
        ''' Each list starts as Nothing until a caller assigns one.
        ''' </summary>
        Property ResourcenMo As List(Of String)
        Property ResourcenDi As List(Of String)
        Property ResourcenMi As List(Of String)
        Property ResourcenDo As List(Of String)
        Property ResourcenFr As List(Of String)
        Property ResourcenSa As List(Of String)


    End Class

End Namespace
