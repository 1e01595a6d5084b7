' Validates one time entry (Zeitwert) against master lists of projects, wage types and employees,
' against hours already booked in the Nachka Lohnwerte table, and against the same employee's
' other entries, and writes German messages into Hinweis_Fehler and Hinweis_Zeit.
' ZeitwertValidieren drives everything. For each check it first strips the message left by an
' earlier run with a regex, then appends it again if the condition still holds, so validating
' repeatedly does not pile up duplicates. NachkaBuchungenErkennen queries the database and
' remembers each answer in a shared dictionary until NachkaBuchungenChacheLeeren is called.
' ZeitüberschneidungenErkennen filters the supplied list for time overlaps.
Imports System.Text.RegularExpressions
Imports Common.VB.Classes
Imports Common.VB.Data.Entities

Public Class ZeitwertValidierung
    ''' <summary>
    ''' Shared by all callers and keyed as built in NachkaBuchungenErkennen. Entries are only
    ''' removed by NachkaBuchungenChacheLeeren, so hours booked after the first lookup stay unseen
    ''' until it is called.
    ''' </summary>
    Private Shared _NachkaBuchungenChache As Dictionary(Of String, Boolean) = New Dictionary(Of String, Boolean)

    Public Shared Sub NachkaBuchungenChacheLeeren()
        _NachkaBuchungenChache.Clear()
    End Sub

    ''' <summary>
    ''' Returns True when at least one matching Lohnwerte row has a nonzero value in any of
    ''' Stunden_1 to Stunden_10. The number check matters because the query filters by the
    ''' employee's RecordNr, while the cache key uses the entry's MitarbeiterNr.
    ''' </summary>
    Public Shared Function NachkaBuchungenErkennen(pDA As DataAccess, pZeitwert As Common.VB.Data.Entities.Zeitwert, pMitarbeiter As Common.VB.Data.Entities.Mitarbeiter) As Boolean
        If Not String.Equals(pMitarbeiter.Nummer, pZeitwert.MitarbeiterNr) Then
            Throw New System.ArgumentException("pMitarbeiter.Nummer <> pZeitwert.MitarbeiterNr", "pMitarbeiter")
        End If

        ' The time of day is dropped, so all entries of one day share a result. Example: a
        ' non-repair entry for project 4711 and employee 12 gives "P4711 12 " followed by the day.
        Dim sKey As String = String.Concat({If(pZeitwert.Reparatur, "R", "P"), pZeitwert.PrjNr, " ", pZeitwert.MitarbeiterNr, " ", pZeitwert.Beginn.Date.ToString("dd.MM.yyyy")})
        Dim blnOut As Boolean
        If _NachkaBuchungenChache.TryGetValue(sKey, blnOut) Then
            Return blnOut
        End If

        Dim sSQL As String = "select Stunden_1, Stunden_2, Stunden_3, Stunden_4, Stunden_5, Stunden_6, Stunden_7, Stunden_8, Stunden_9, Stunden_10"
        sSQL &= $" from {pDA.GetTableName("Nachka", "Lohnwerte")}"
        sSQL &= $" where ([Datum] = @Datum{If(IsNothing(pZeitwert.Beginn.Date), " or [Datum] is null)", ")")}"
        ' When RecordNr is 0, PrjNr is empty or Reparatur is False, NULL in that column also
        ' matches, so missing table values count as the default.
        sSQL &= $" and ([MitarbeiterRecNr] = @MitarbeiterRecNr{If(pMitarbeiter.RecordNr = 0, " or [MitarbeiterRecNr] is null)", ")")}"
        sSQL &= $" and ([PrjNr] = @PrjNr{If(String.IsNullOrEmpty(pZeitwert.PrjNr), " or [PrjNr] is null)", ")")}"
        sSQL &= $" and ([Reparatur] = @Reparatur{If(pZeitwert.Reparatur = False, " or [Reparatur] is null)", ")")}"
        ' The keys match the @ placeholders, and each value is passed even when a NULL alternative
        ' was added.
        Dim dicParams As New Dictionary(Of String, Object)
        dicParams.Add("Datum", pZeitwert.Beginn.Date)
        dicParams.Add("MitarbeiterRecNr", pMitarbeiter.RecordNr)
        dicParams.Add("PrjNr", pZeitwert.PrjNr)
        dicParams.Add("Reparatur", pZeitwert.Reparatur)

        Dim ds As DataSet = pDA.DBSelectDS("Nachka", sSQL, dicParams)

        Dim i As Integer = 0
        blnOut = False
        ' The loop stops at the first row with nonzero hours. No rows gives False.
        While i < ds.Tables(0).Rows.Count And blnOut = False
            Dim dr As DataRow = ds.Tables(0).Rows(i)
            blnOut = DataAccess.CDbl(dr("Stunden_1")) <> 0 OrElse DataAccess.CDbl(dr("Stunden_2")) <> 0 OrElse DataAccess.CDbl(dr("Stunden_3")) <> 0 OrElse DataAccess.CDbl(dr("Stunden_4")) <> 0 OrElse DataAccess.CDbl(dr("Stunden_5")) <> 0 OrElse DataAccess.CDbl(dr("Stunden_6")) <> 0 OrElse DataAccess.CDbl(dr("Stunden_7")) <> 0 OrElse DataAccess.CDbl(dr("Stunden_8")) <> 0 OrElse DataAccess.CDbl(dr("Stunden_9")) <> 0 OrElse DataAccess.CDbl(dr("Stunden_10")) <> 0
            i += 1
        End While

        ' False results are cached as well, so an empty lookup is not repeated.
        _NachkaBuchungenChache(sKey) = blnOut

        Return blnOut
    End Function

    ''' <summary>
    ''' Changes pZeitwert in place. plisAlleZeitwerte may include pZeitwert itself, because the
    ''' overlap check skips it by reference.
    ''' </summary>
    Public Shared Sub ZeitwertValidieren(pZeitwert As Common.VB.Data.Entities.Zeitwert, plisAlleZeitwerte As List(Of Common.VB.Data.Entities.Zeitwert), plisProjekteStamm As List(Of DataObjects.Projekt), plisLohnartenStamm As List(Of DataObjects.Lohnart), plisMitarbeiterStamm As List(Of Common.VB.Data.Entities.Mitarbeiter))
        With pZeitwert
            'vorhandene Hinweise aufbereiten
            .Hinweis_Fehler = Regex.Replace(.Hinweis_Fehler, "(Reparatur-|)Projekt mit der Nummer: [^ ]* liegt nicht vor\.(\r\n|)", "").Trim

            '    Prüfungen
            'Projekt-Nummer vorhanden?
            If IsNothing(plisProjekteStamm.Find(Function(p As DataObjects.Projekt) String.Equals(p.PrjNr, .PrjNr) And p.Reparatur = .Reparatur)) Then
                ' A vbNewLine is added only when text already exists. The removal regex's optional
                ' \r\n and the Trim take that separator away again on the next run.
                If Not String.IsNullOrEmpty(.Hinweis_Fehler) Then .Hinweis_Fehler &= vbNewLine
                .Hinweis_Fehler &= $"{If(.Reparatur, "Reparatur-", "")}Projekt mit der Nummer: {.PrjNr} liegt nicht vor."
            End If

            'vorhandene Hinweise aufbereiten
            .Hinweis_Fehler = Regex.Replace(.Hinweis_Fehler, "Lohnart mit der Nummer: [^ ]* liegt nicht vor\.(\r\n|)", "").Trim

            '    Prüfungen
            'Lohnart-Nummer vorhanden?
            If IsNothing(plisLohnartenStamm.Find(Function(la As DataObjects.Lohnart) String.Equals(la.Nummer, .LohnartNr))) Then
                If Not String.IsNullOrEmpty(.Hinweis_Fehler) Then .Hinweis_Fehler &= vbNewLine
                .Hinweis_Fehler &= $"Lohnart mit der Nummer: {.LohnartNr} liegt nicht vor."
            End If

            'vorhandene Hinweise aufbereiten
            .Hinweis_Fehler = Regex.Replace(.Hinweis_Fehler, "Mitarbeiter mit der Nummer: [^ ]* liegt nicht vor\.(\r\n|)", "").Trim

            '    Prüfungen
            'Mitarbeiter-Nummer vorhanden?
            Dim Mitarbeiter As Common.VB.Data.Entities.Mitarbeiter = plisMitarbeiterStamm.Find(Function(m As Common.VB.Data.Entities.Mitarbeiter) String.Equals(m.Nummer, .MitarbeiterNr))
            If IsNothing(Mitarbeiter) Then
                If Not String.IsNullOrEmpty(.Hinweis_Fehler) Then .Hinweis_Fehler &= vbNewLine
                .Hinweis_Fehler &= $"Mitarbeiter mit der Nummer: {.MitarbeiterNr} liegt nicht vor."
            End If

            'Mitarbeiter muss vorhanden sein, da sehr viele Prüfungen darauf aufbauen
            If Mitarbeiter Is Nothing Then Mitarbeiter = New Common.VB.Data.Entities.Mitarbeiter With {.Nummer = pZeitwert.MitarbeiterNr}


            'vorhandene Hinweise aufbereiten
            .Hinweis_Fehler = Regex.Replace(.Hinweis_Fehler, "Buchungen mit mehr als 24 Stunden sind nicht zulässig\.(\r\n|)", "").Trim

            '    Prüfungen
            ' darf nicht größer als 24 Stunden sein
            If .Arbeitszeit > 24 Then
                If Not String.IsNullOrEmpty(.Hinweis_Fehler) Then .Hinweis_Fehler &= vbNewLine
                .Hinweis_Fehler &= $"Buchungen mit mehr als 24 Stunden sind nicht zulässig."
            End If

            '===========================
            'vorhandene Hinweise aufbereiten
            .Hinweis_Zeit = Regex.Replace(.Hinweis_Zeit, "Achtung: für Mitarbeiter: [^\)]*\) wurden am: [^ ]* bereits Stunden verbucht\.(\r\n|)", "").Trim
            'bereits verbuchte Stunden erkennen
            If NachkaBuchungenErkennen(AppSettings.DataAccess, pZeitwert, Mitarbeiter) Then
                If Not String.IsNullOrEmpty(.Hinweis_Zeit) Then .Hinweis_Zeit &= vbNewLine
                .Hinweis_Zeit &= $"Achtung: für Mitarbeiter: {Mitarbeiter.Name1} ({Mitarbeiter.Nummer}) wurden am: {.Beginn.ToString("dd.MM.yy")} bereits Stunden verbucht."
            End If

            '===========================
            'vorhandene Hinweise aufbereiten
            .Hinweis_Zeit = Regex.Replace(.Hinweis_Zeit, "Achtung: zeitliche Überschneidung mit: Projekt: [^ ]* \([^\)]*\)(\r\n|)", "").Trim
            'zeitliche Überschneidungen erkennen
            Dim lisÜberschneidungen As List(Of Common.VB.Data.Entities.Zeitwert) = ZeitüberschneidungenErkennen(pZeitwert, plisAlleZeitwerte)
            For Each zwÜb In lisÜberschneidungen
                If Not String.IsNullOrEmpty(.Hinweis_Zeit) Then .Hinweis_Zeit &= vbNewLine
                .Hinweis_Zeit &= $"Achtung: zeitliche Überschneidung mit: Projekt: {zwÜb.PrjNr} ({zwÜb.Beginn.ToString("HH:mm")}-{zwÜb.Ende.ToString("HH:mm")})"
            Next


        End With
    End Sub

    ''' <summary>
    ''' Only entries with the same MitarbeiterNr count. Full DateTimes are compared, so the date
    ''' matters too. Example: other 8-12 against this 10-14 meets the first condition (8&lt;=10,
    ''' 12&gt;10), and other 11-13 against this 8-12 meets the second (11&gt;8, 11&lt;12). Other
    ''' 12-14 against this 8-12 meets none, so back-to-back entries are not reported.
    ''' </summary>
    Public Shared Function ZeitüberschneidungenErkennen(pZeitwert As Common.VB.Data.Entities.Zeitwert, plisAlleZeitwerte As List(Of Common.VB.Data.Entities.Zeitwert)) As List(Of Common.VB.Data.Entities.Zeitwert)
        'zmBeginn <= Beginn and zmEnd > Beginn --> z.B. 8-12 und 10-14
        'zmBeginn > Beginn and zmBeginn < Ende --> z.B. 8-12 und 9-10, 11-13
        'zmBeginn = Beginn and zmEnd = Ende    --> z.B. 8-12 und 8-12
        Return plisAlleZeitwerte.Where(Function(zw) Not ReferenceEquals(zw, pZeitwert) AndAlso
                                                     String.Equals(zw.MitarbeiterNr, pZeitwert.MitarbeiterNr) AndAlso
                                                     ((zw.Beginn <= pZeitwert.Beginn And zw.Ende > pZeitwert.Beginn) OrElse
                                                      (zw.Beginn > pZeitwert.Beginn And zw.Beginn < pZeitwert.Ende) OrElse
                                                      (zw.Beginn = pZeitwert.Beginn And zw.Ende = pZeitwert.Ende))).ToList
    End Function

End Class
