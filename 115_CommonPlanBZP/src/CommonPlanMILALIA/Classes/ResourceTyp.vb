' Defines four resource kinds with explicit integer values, skipping 3 between Maschine and
' Kolonne.
Namespace CommonPlanMILALIA.Classes
Public Enum ResourceTyp
    Mitarbeiter = 0
    Fahrzeug = 1
    Maschine = 2
    Kolonne = 4
End Enum
End Namespace
