Namespace DataClasses

    Public Enum LohnartTyp
        ''' <summary>
        ''' No member has value 1; Pausenzeit starts at 2.
        ''' </summary>
        NichtDefiniert
        Pausenzeit = 2
        Schlechtwetter = 3
        Fahrzeit = 4
    End Enum

    ''' <summary>
    ''' Category of a wage type (column LohnartTyp of Nachka_Lohnarten): 4 Fremdleistung, 2 produktiv, 3 sonstige.
    ''' </summary>
    Public Enum enClsNachkLohnart
        UNDEFINED = 0
        Produktiv = 2
        Sonstige = 3
        Fremdleistung = 4
    End Enum

End Namespace
