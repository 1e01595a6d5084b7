' Lists the areas an InfoDB field can belong to. Each member carries a German display label in a
' Description attribute, which code can read by reflection. Members take implicit values 0 to 7,
' so reordering them changes their numbers.
Namespace Common.VB.Data.Entities
''' <summary>
''' Bereiche für InfoDB-Felder
''' </summary>
Public Enum EnumInfoDBBereich
    <System.ComponentModel.Description("Kunden / Interessenten")>
    KundenInteressenten

    <System.ComponentModel.Description("Lieferanten")>
    Lieferanten

    <System.ComponentModel.Description("Architekten")>
    Architekten

    <System.ComponentModel.Description("Sonstige Adressen")>
    Sonstige

    <System.ComponentModel.Description("Projekte")>
    Projekte

    <System.ComponentModel.Description("Kunden- / Interessenten-Baustellen")>
    KundenInteressentenBaustellen

    <System.ComponentModel.Description("Architekten-Baustellen")>
    ArchitektenBaustellen

    <System.ComponentModel.Description("Sonstige Baustellen")>
    SonstigeBaustellen
End Enum
End Namespace
