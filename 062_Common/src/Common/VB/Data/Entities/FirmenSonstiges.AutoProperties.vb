' Plain data holder for the single row of the Firmen Sonstiges table, with one property per column
' and no logic of its own; FirmenSonstigesRepository fills it from a data reader and turns it back
' into SQL parameters.
Namespace Common.VB.Data.Entities

Public Class FirmenSonstiges

    Public Property ProjektNr As String
    Public Property AuftragsNr As String
    Public Property RechnungsNr As String
    Public Property GutschriftNr As String
    Public Property Währung As String
    Public Property StdTag As Double
    Public Property Prozent As Double
    ''' <summary>
    ''' Mapped to the database column 2StellenPflegen, whose leading digit cannot start a VB
    ''' identifier.
    ''' </summary>
    Public Property ZweiStellenPflegen As Integer
    Public Property Akkordlohn As Boolean
    Public Property BestellNr As String
    Public Property MareonUNR As String
    Public Property SteuerBezeichnung As String
    Public Property SteuerNr As String
    Public Property ScheckOrt As String
    Public Property ScheckUnterschrift As String
    Public Property ScheckNr As Integer
    Public Property Scheckbuch As Boolean
    Public Property ScheckBlanko As Boolean
    Public Property RechNrJahrFortlaufend As Integer
    Public Property RechNrMonatPflegen As Boolean
    Public Property RechNrAnzFixeStellenJahr As Integer
    Public Property RechNrAnzStellenVor As Integer
    Public Property GutschriftGleicheEinstellung As Boolean
    Public Property TeilRechNrFreiWaehlen As Boolean
    Public Property TeilRechNrAnzStellenVor As Integer
    Public Property TeilRechnungsNr As String

End Class
End Namespace
