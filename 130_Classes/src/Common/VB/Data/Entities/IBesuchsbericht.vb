' Record contract keyed by PrjRepNr, with creation and edit stamps, text fields and appointment
' fields. Every date property is nullable, so an absent date reads as Nothing.
Namespace Common.VB.Data.Entities
Public Interface IBesuchsbericht

    Property PrjRepNr As String

    Property AngelegtAm As Date?
    Property AngelegtVon As String
    Property Mitarbeiter As String
    Property BearbeitetAm As Date?
    Property BearbeitetVon As String
    Property Erfassungsdatum As Date?
    Property Information As String
    Property Notizen As String
    Property NurUebernahme As Boolean
    Property TerminDatum As Date?
    Property TerminUhrzeit As Date?

End Interface
End Namespace
