''' <summary>
''' Working days (Monday to Friday, without the state's public holidays) of one month of a period.
''' </summary>
Public Class Arbeitstage

    Public Property Jahr As Integer
    Public Property Monat As Integer
    Public Property AnzahlArbeitstage As Integer

    ''' <summary>
    ''' One entry for each month that the period from pdatVon to pdatBis (both inclusive) touches.
    ''' </summary>
    Public Shared Function GetArbeitstage(ByVal pintBundesland As Integer, ByVal pdatVon As Date, ByVal pdatBis As Date) As List(Of Arbeitstage)
        Dim lstResult As New List(Of Arbeitstage)
        Dim datTag As Date = pdatVon.Date
        Do While datTag <= pdatBis
            If lstResult.Count = 0 OrElse lstResult.Last.Monat <> datTag.Month OrElse lstResult.Last.Jahr <> datTag.Year Then
                lstResult.Add(New Arbeitstage With {.Jahr = datTag.Year, .Monat = datTag.Month})
            End If
            If datTag.DayOfWeek <> DayOfWeek.Saturday AndAlso datTag.DayOfWeek <> DayOfWeek.Sunday AndAlso
               Not Common.VB.Classes.Feiertag.GetIstFeiertag(datTag, "D", pintBundesland, "") Then
                lstResult.Last.AnzahlArbeitstage += 1
            End If
            datTag = datTag.AddDays(1)
        Loop
        Return lstResult
    End Function

End Class
