' Plain data holder for one picture record. Datum is kept as text, not as a date, and every string
' property starts as empty text.
Namespace Classes.Entities
    ''' <summary>A picture of an address (table &lt;S…&gt;_Bilder).</summary>
    Public Class KundenBild
        Public Property RecordNr As Integer
        Public Property Kundennr As String = ""
        Public Property Baustellennr As Integer
        Public Property Ansprechnr As Integer
        Public Property Dateiname As String = ""
        Public Property Notizen As String = ""
        Public Property Datum As String = ""
    End Class
End Namespace
