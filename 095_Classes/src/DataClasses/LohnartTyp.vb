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

End Namespace
