' Lists the tool's two actions; GetEnumDescription returns each one's display text.
Imports Common.VB.ExtensionMethods
Imports System.ComponentModel

Namespace Classes

  Public Enum Action
    <Description("Datenbanken Aktualisieren")>
    Update
    <Description("Datenbanken Suchen")>
    ShowDatabases
  End Enum

End Namespace
