' Plain data holder for one invoice record, with the same properties as CreditNote and no logic.
Namespace Data
Public Class Invoice
    Public Property Belegart As String
    Public Property Belegnummer As String
    Public Property Betrag As Double
    Public Property Buchungsdatum As Date
    Public Property Konto As String
    Public Property Steuer As Double
    Public Property Transaktionsnummer As Integer
End Class
End Namespace
