' Enumerations for project and protocol filters. EnumPrjState is read by position from a combo box
' index, and Kein and Alle switch off the date and device-state filters.
Imports BaseDataAccess

Namespace Classes

    Public Enum EnumProjektTypFilter
        Alle
        ProjektAbgabe
        Lagerauslagerung
    End Enum

    Public Enum EnumPrjState
        Alle
        Offen
        Archiv
    End Enum
    Public Enum EnumClearOption
        ClearAll
        ClearStateAndFristOnly
    End Enum

    Public Enum EnumGeräteZustandsFilter
        InklDefekte
        Defekte_ausgeben
        Alle
    End Enum

    Public Enum EnumProtokollZeitKriterium
        Kein
        AusgabeVon
        RückgabeVon
    End Enum


End Namespace
