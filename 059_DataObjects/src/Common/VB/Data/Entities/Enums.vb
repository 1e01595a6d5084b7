' Defines enumerations for address group categories and for the state of a PAS update, each
' starting at zero.
Namespace Common.VB.Data.Entities

    Public Enum EnumAdressgruppe

        Manuell = 0
        Kunde = 1
        Lieferant = 2
        Architekt = 3
        Interessent = 4
        Sonstige = 5

    End Enum

    Public Enum EnumPASUpdateState

        None = 0
        [Error] = 1
        Success = 2
        InProgress = 3

    End Enum

End Namespace
