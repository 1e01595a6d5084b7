' Holds a record number, two further record numbers and an hours value.
Namespace DataObjects
    Public Class DataObjectNachKalkDuplicates


        Property RecordNr As Long
        Property MitarbeiterRecNr As Long
        Property LohnartRecNr As Long
        Property Stunden As Single


    End Class

End Namespace
