' Lists the field data types for InfoDB entries. Each has a German display label in its
' Description attribute, and the implicit values run from 0 to 4.
Namespace Common.VB.Data.Entities
''' <summary>
''' Datentypen für InfoDB-Felder
''' </summary>
Public Enum EnumInfoDBDatentyp
    <System.ComponentModel.Description("Textfeld")>
    Text

    <System.ComponentModel.Description("Nummernfeld")>
    Nummer

    <System.ComponentModel.Description("Datum")>
    Datum

    <System.ComponentModel.Description("Auswahlfeld")>
    Auswahl

    <System.ComponentModel.Description("Checkbox")>
    Checkbox
End Enum
End Namespace
