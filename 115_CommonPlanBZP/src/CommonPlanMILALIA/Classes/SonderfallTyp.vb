' Names two special-case display values, with DisplayDefault as zero, the enum default.
Namespace CommonPlanMILALIA.Classes
Public Enum SonderfallTyp
    DisplayDefault = 0
    DisplayInReparatur = 1
End Enum
End Namespace
