' Declares two enumerations for the Datanorm import, one for price kinds and one for discount
' kinds.
#Region "Imports"

#End Region

Namespace Classes

#Region "Enums Datanorm-Import"

    Public Enum PreisKz
        Kein
        Bruttopreis
        Nettopreis
        Streckenpreis
    End Enum

    Public Enum RabattKz
        Rabattgruppe
        Rabattsatz
        Multi
        Teuerungszuschlag
    End Enum

#End Region

End Namespace
