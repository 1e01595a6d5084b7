' Describes one logged activity: Beschreibung appends the clock range to the activity text, but
' only when both times are set and span a nonzero duration.
Namespace DataObjects
    Public Class DataObjectBautagebuchTätigkeit

        Property Dauer As Double
        Property PosNr As String

        ReadOnly Property Beschreibung As String
            Get
                Return Tätigkeit & If(String.IsNullOrEmpty(Zeitraum), "", " (" & Zeitraum & ")")
            End Get
        End Property

        Property Tätigkeit As String
        Property ZeitGeht As DateTime?
        Property ZeitKommt As DateTime?

        ReadOnly Property Zeitraum As String
            Get
                ' Equal times give a duration of 0, so 08:00 to 08:00 yields an empty string and
                ' Beschreibung shows only Tätigkeit.
                If ZeitKommt.HasValue And ZeitGeht.HasValue And ZeitraumDauer <> 0 Then
                    Return ZeitKommt.Value.ToString("HH:mm") & "-" & ZeitGeht.Value.ToString("HH:mm")
                Else
                    Return String.Empty
                End If
            End Get
        End Property

        ReadOnly Property ZeitraumDauer As Double
            Get
                If ZeitKommt.HasValue And ZeitGeht.HasValue Then
                    ' Whole minutes between the times are divided by 60 and rounded to two places;
                    ' for example, 07:30 to 16:15 gives 525 / 60 = 8.75, and a reversed pair gives
                    ' a negative value.
                    Return Math.Round(DateDiff(DateInterval.Minute, ZeitKommt.Value, ZeitGeht.Value) / 60, 2)
                Else
                    Return 0
                End If
            End Get
        End Property

    End Class
End Namespace
