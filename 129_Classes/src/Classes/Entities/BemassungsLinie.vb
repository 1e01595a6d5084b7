' Plain data holder with no behaviour. Every property can be read and written, the string ones
' start as empty text instead of Nothing, and the numeric and Boolean ones start at zero or False.
Namespace Classes.Entities
    ''' <summary>A measured line of an address (table &lt;S…&gt;_BemassungsLinien).</summary>
    Public Class BemassungsLinie
        Public Property RecordNr As Integer
        Public Property KundenNr As String = ""
        Public Property BaustellenNr As Integer
        Public Property Bezeichnung As String = ""
        Public Property Laenge As Double
        Public Property NeigungsWinkel As Double
        Public Property StartpunktBreitengrad As Double
        Public Property StartpunktIndex As Integer
        Public Property StartpunktLaengengrad As Double
        Public Property EndpunktBreitengrad As Double
        Public Property EndpunktIndex As Integer
        Public Property EndpunktLaengengrad As Double
        Public Property Auswahl As Boolean
    End Class
End Namespace
