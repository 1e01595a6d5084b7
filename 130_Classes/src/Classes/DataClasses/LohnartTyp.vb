' Names wage-type kinds by explicit numbers; no member uses 1.
Namespace Classes.DataClasses

Public Enum LohnartTyp
    NichtDefiniert = 0
    Pausenzeit = 2
    Schlechtwetter = 3
    Fahrzeit = 4
End Enum
End Namespace
