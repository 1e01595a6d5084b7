Namespace Classes
    ''' <summary>
    ''' Header record of a Pelsaria table (the role DATEVHeader has in the DATEV interface): format
    ''' mark, data category, format name and the batch values the tables set.
    ''' </summary>
    Public Class PelsariaHeader
        Public Property DATEVFormat_KZ As String = ""
        Public Property Datenkategorie As String = ""
        Public Property Formatname As String = ""
        Public Property WJ_Beginn As String = ""
        Public Property Sachkontennummernlaenge As String = ""
        Public Property Datum_von As String = ""
        Public Property Datum_bis As String = ""
        Public Property Festschreibung As String = ""
        Public Property WKZ As String = ""
    End Class
End Namespace
