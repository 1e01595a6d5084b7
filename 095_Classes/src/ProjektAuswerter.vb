''' <summary>
''' Evaluates a set of project records in place, filling in plan and actual figures, invoiced and
''' paid amounts, performed labour, material and subcontract costs, and a value added per labour
''' hour. ProjekteAuswerten is the entry point: it derives the distinct project numbers once, runs a
''' fixed sequence of repository queries and writes each result onto the matching Projektauswertung
''' objects of the passed collection. CalcPrjAuswertungErbrachtLohn is used only by it, to turn
''' labour entries into priced rows using the employee, wage-type and wage data held in AppSettings.
''' Order matters: the labour step assigns NachKaErbracht while the material and subcontract steps
''' add to it, and the final value-added step reads figures written by the invoice, material and
''' subcontract steps.
''' </summary>
Public Class ProjektAuswerter

    ''' <summary>
    ''' Expands each labour entry into one row per wage-type slot (0 to 9) with positive hours.
    ''' Slots whose employee or wage type is not found in AppSettings are dropped; if only the wage
    ''' data is missing, the row is still added with rate and fixed amount 0.
    ''' </summary>
    Private Shared Function CalcPrjAuswertungErbrachtLohn(plisLohnwerte As List(Of DataClasses.Nachka_Lohnwert)) As List(Of DataClasses.ProjektauswertungErbracht)
        Dim lisPrjAusw As New List(Of DataClasses.ProjektauswertungErbracht)
        For Each lohnwert In plisLohnwerte
            For i = 0 To 9
                If lohnwert.StundenListe(i) > 0 Then
                    Dim MA As DataClasses.MitarbStammdaten = AppSettings.Mitarbeiter.Find(Function(o) o.RecordNr = lohnwert.MitarbeiterRecNr)
                    Dim LA As DataClasses.Nachka_Lohnart = AppSettings.Lohnarten.Find(Function(o) o.RecordNr = lohnwert.LohnartRecNrListe(i))
                    If Not IsNothing(MA) AndAlso Not IsNothing(LA) Then
                        Dim StdSatz As Double = 0.0
                        Dim Festbetrag As Double = 0.0
                        ' Wage data is matched by the employee's Nummer, not by the record number
                        ' used for the employee lookup.
                        Dim lohndaten As DataClasses.MitarbLohndaten = AppSettings.Lohndaten.Find(Function(o) o.Nummer = MA.Nummer)
                        If Not IsNothing(lohndaten) Then
                            Dim lohn As Double = lohndaten.StdLohnAkt
                            If Not IsNothing(lohndaten.StdLohnNeuGueltigAb) Then
                                ' The new wage applies from its validity date on, inclusive.
                                If lohnwert.Datum >= lohndaten.StdLohnNeuGueltigAb Then 'lohn wurde neu neugesetz und ist für diesen lohnwert schlagend
                                    lohn = lohndaten.StdLohnNeu
                                End If
                            End If
                            ' The wage-type factor is a percentage: a wage of 20.00 with Faktor
                            ' 150 gives a rate of 30.00 per hour.
                            StdSatz = lohn / 100 * LA.Faktor 'Akt Lohn in Satzlohn umrechnen
                            'Festbetrag
                            If LA.Festbetrag > 0 Then
                                Festbetrag = LA.Festbetrag
                            End If
                            'StundenNichtRechnen
                            If LA.StundenNichtRechnen Then
                                StdSatz = 0
                                Festbetrag = 0
                            End If
                        End If
                        'lohnwert muss verrechnet werden
                        lisPrjAusw.Add(New DataClasses.ProjektauswertungErbracht With {.PrjNr = lohnwert.PrjNr, .Reparatur = lohnwert.Reparatur, .MitarbeiterRecNr = lohnwert.MitarbeiterRecNr, .Stunden = lohnwert.StundenListe(i), .LohnartRecNr = lohnwert.LohnartRecNrListe(i),
                                                       .MA_Nummer = MA.Nummer, .LA_Nummer = LA.Nummer, .StundenLohn = StdSatz, .Festbetrag = Festbetrag})
                    End If
                End If
            Next
        Next
        Return lisPrjAusw
    End Function

    ''' <summary>
    ''' Nothing is returned; results are written onto the objects the collection yields. The
    ''' collection is enumerated many times, so every step must see the same objects.
    ''' </summary>
    Public Shared Sub ProjekteAuswerten(plisProjekte As IEnumerable(Of DataClasses.Projektauswertung), pbolBuchungenAuswerten As Boolean)
        ' Duplicates are removed so each project number appears once in the queries and the
        ' parameter list.
        Dim lisPrjNr As List(Of String) = plisProjekte.Select(Function(o) o.PrjNr).Distinct.ToList
        ' Customer bookings store project numbers with a leading "P", so project 1234 is looked up
        ' as "P1234".
        Dim lisPNr As List(Of String) = lisPrjNr.Select(Function(prjnr) "P" & prjnr).ToList
        Dim repPE As New DataClasses.ProjektergebnisRepository(Application.DataAccess)
        'Achtung NUR neueste Datensätze holen
        Dim lisProjEr As List(Of DataClasses.Projektergebnis) = repPE.GetByPrjNrList(lisPrjNr, "")
        ' Nothing when no project has a result row (or the list is empty).
        For Each projer In If(lisProjEr, New List(Of DataClasses.Projektergebnis))
            ' Only the first project object with a matching number receives the values.
            Dim projekt As DataClasses.Projektauswertung = plisProjekte.FirstOrDefault(Function(o) o.PrjNr = projer.PrjNr)
            If Not IsNothing(projekt) Then
                projekt.StundenPlan = projer.Soll_StdProjekt
                projekt.StundenIst = projer.Ist_StdProjekt
                projekt.KostenKalk = projer.Soll_KostenGesamt
                projekt.Erbracht = projer.Ist_KostenGesamt

                projekt.LohnKostenIst = projer.Ist_KostenLohn
                projekt.LohnKostenSoll = projer.Soll_KostenLohn
                projekt.LohnGemeinkostenIst = projer.Ist_LohnGemeinkosten
                projekt.LohnGemeinkostenSoll = projer.Soll_LohnGemeinkosten

                projekt.MaterialKostenIst = projer.Ist_KostenMaterial
                projekt.MaterialKostenSoll = projer.Soll_KostenMaterial
                projekt.MaterialGemeinkostenIst = projer.Ist_MaterialGemeinkosten
                projekt.MaterialGemeinkostenSoll = projer.Soll_MaterialGemeinkosten
            End If
        Next
        Dim repRechaus As New DataClasses.RechausRechnungenRepository(Application.DataAccess)
        Dim lisRechaus As List(Of DataClasses.RechausRechnungen) = repRechaus.GetByPrjNrList(lisPrjNr, "Datum", "")
        If Not IsNothing(lisRechaus) AndAlso lisRechaus.Count > 0 Then
            For Each projekt In plisProjekte
                Dim rechaus As List(Of DataClasses.RechausRechnungen) = lisRechaus.FindAll(Function(re) re.RepPrjNr = projekt.PrjNr)
                If rechaus.Count > 0 Then
                    ' Sorting by date, then record number, makes the last element the newest
                    ' invoice, with the record number breaking ties on the same date.
                    rechaus = rechaus.OrderBy(Function(re) re.Datum).ThenBy(Function(re) re.RecordNr).ToList
                    ' Berechnet takes the net amount of that newest invoice alone, not a sum over
                    ' all invoices.
                    projekt.Berechnet = rechaus(rechaus.Count - 1).Nettobetrag
                    projekt.RechnungLetzte = rechaus(rechaus.Count - 1).Datum
                    projekt.Rechnungen = rechaus
                End If
            Next
        End If

        If pbolBuchungenAuswerten Then
            Dim repBuKu As New DataClasses.OP_BuchungenKundenRepository(Application.DataAccess)
            Dim lisBuKu As List(Of DataClasses.OP_BuchungenKunden) = repBuKu.GetByPrjNrList(lisPNr, "")
            If Not IsNothing(lisBuKu) Then
                ' Only payments count; every other booking type is discarded before matching.
                lisBuKu = lisBuKu.FindAll(Function(o) o.Buchungsart = "Zahlung")
            End If
            If Not IsNothing(lisBuKu) AndAlso lisBuKu.Count > 0 Then
                For Each projekt In plisProjekte
                    Dim PNr As String = "P" & projekt.PrjNr
                    Dim lisZahlungen As List(Of DataClasses.OP_BuchungenKunden) = lisBuKu.FindAll(Function(o) o.ProjektNr = PNr)
                    If lisZahlungen.Count > 0 Then
                        Dim Bezahlt As Double = 0
                        For Each obj In lisZahlungen
                            ' Each payment is converted to net, e.g. 119.00 at MWST 19 gives
                            ' 100.00, then added to projekt.Bezahlt, which is not reset here.
                            Bezahlt = obj.Betrag / (1 + obj.MWST / 100)
                            projekt.Bezahlt += Bezahlt
                        Next
                        projekt.Buchungen = lisZahlungen
                    End If
                Next
            End If
        End If

        'Lohn, Material, Fremdleistung
        Dim params As New Dictionary(Of String, Object)
        ' One OR branch per project; AND binds tighter than OR, so each branch reads as its
        ' project number together with Reparatur being 0 or null, which leaves repair entries out.
        Dim whereStr As String = " where ("
        Dim count As Integer = 0
        For Each prjnr In lisPrjNr
            count = count + 1
            whereStr = whereStr & "PrjNr = @PrjNr" & count.ToString & " and (Reparatur = 0 or Reparatur is null) or "
            params.Add("PrjNr" & count.ToString, prjnr)
        Next
        If count > 0 Then
            ' Cuts the trailing " or " (four characters), so two projects give " where (PrjNr =
            ' @PrjNr1 and (...) or PrjNr = @PrjNr2 and (...))".
            whereStr = whereStr.Substring(0, whereStr.Length - 4) & ")"
        Else
            ' With no project numbers the clause becomes a condition no row matches, so the SQL
            ' stays valid. The same clause and parameters serve the labour, material and
            ' subcontract queries.
            whereStr = whereStr & "1 = 0)"
        End If
        'Lohn
        Dim LohnwerteAusConfirmed As List(Of DataClasses.Nachka_Lohnwert) = DataClasses.Nachka_Lohnwert.GetLohnwerte(Application.DataAccess, whereStr, params, "TblLW")
        'alle confirmed Lohnwert auswerten
        For Each lohnwert In LohnwerteAusConfirmed
            For i = 0 To 9
                If lohnwert.StundenListe(i) > 0 Then
                    Dim procprj As DataClasses.Projektauswertung = plisProjekte.FirstOrDefault(Function(o) o.PrjNr = lohnwert.PrjNr)
                    If Not IsNothing(procprj) Then
                        'Prüfen ob LA stunden nichtrechnen
                        Dim la_stdnichtrechnen As Boolean = False
                        ' A slot adds to the project's hours only if its wage-type record number
                        ' is above 0, the wage type is found and it is not flagged
                        ' StundenNichtRechnen.
                        If lohnwert.LohnartRecNrListe(i) > 0 Then
                            Dim LA As DataClasses.Nachka_Lohnart = AppSettings.Lohnarten.Find(Function(o) o.RecordNr = lohnwert.LohnartRecNrListe(i))
                            If Not IsNothing(LA) Then
                                If LA.StundenNichtRechnen Then
                                    la_stdnichtrechnen = True
                                End If
                            Else
                                la_stdnichtrechnen = True
                            End If
                        Else
                            la_stdnichtrechnen = True
                        End If
                        If la_stdnichtrechnen = False Then
                            ' Adds to Lohnwerte without resetting it first; these hours are the
                            ' divisor for WertSchoepfung at the end.
                            procprj.Lohnwerte += lohnwert.StundenListe(i)
                        End If

                    End If
                End If
            Next
        Next
        Dim lisloprj As List(Of DataClasses.LohnKalkProjekt) = Nothing
        Dim lisPrjAusw As List(Of DataClasses.ProjektauswertungErbracht) = Nothing
        If LohnwerteAusConfirmed.Count > 0 Then
            Dim repLohnKalk As New DataClasses.LohnKalkProjektRepository(Application.DataAccess)
            ' These default wage-group overhead percentages are used only for projects that carry
            ' no percentage of their own.
            lisloprj = repLohnKalk.GetListDefaultLohngruppenByPrjNrList(lisPrjNr, "")  '21.1.2025
            lisPrjAusw = CalcPrjAuswertungErbrachtLohn(LohnwerteAusConfirmed)
            For Each projekt In plisProjekte
                Dim PrjNr As String = projekt.PrjNr
                Dim lisPrjLohn As List(Of DataClasses.ProjektauswertungErbracht) = lisPrjAusw.FindAll(Function(o) o.PrjNr = PrjNr)
                Dim NKLohnKEBerechnet As Double = 0
                If lisPrjLohn.Count > 0 Then
                    For Each prjlohn In lisPrjLohn
                        ' A fixed amount replaces the hourly rate: 8 hours with Festbetrag 25.00
                        ' give 200.00.
                        If prjlohn.Festbetrag > 0 Then
                            NKLohnKEBerechnet += prjlohn.Stunden * prjlohn.Festbetrag
                        Else
                            NKLohnKEBerechnet += prjlohn.Stunden * prjlohn.StundenLohn
                        End If
                    Next
                    Dim NKLohnProzent As Double = projekt.LohnGemeinkostenProzentSatz
                    If NKLohnProzent = 0 Then
                        Dim projlohn As DataClasses.LohnKalkProjekt = lisloprj.FirstOrDefault(Function(o) o.PrjNr = PrjNr)
                        If Not IsNothing(projlohn) Then
                            NKLohnProzent = projlohn.Gemeinkosten
                        End If
                    End If
                    ' The overhead is rounded to cents: a base of 1000.00 at 15 percent adds
                    ' 150.00, giving 1150.00.
                    Dim NKLohnKEAnteil As Double = Math.Round(NKLohnKEBerechnet * NKLohnProzent / 100, 2, MidpointRounding.AwayFromZero)
                    NKLohnKEBerechnet += NKLohnKEAnteil
                    ' Labour assigns NachKaErbracht outright, while material and subcontract add
                    ' to it afterwards, so this step must come first.
                    projekt.NachKaErbracht = Math.Round(NKLohnKEBerechnet, 2, MidpointRounding.AwayFromZero)
                    projekt.NachKaErbrachtLohn = Math.Round(NKLohnKEBerechnet, 2, MidpointRounding.AwayFromZero)
                    ' The info text shows the total before the final rounding, formatted to two
                    ' decimals.
                    projekt.InfoLohnMaterialFremd += "Lohnwerte: " & NKLohnKEBerechnet.ToString("0.00") & " €"
                End If
            Next
        End If

        'Materialwerte
        Dim MaterialwerteAusConfirmed As List(Of DataClasses.Nachka_Materialwert) = DataClasses.Nachka_Materialwert.GetMaterialwerte(Application.DataAccess, whereStr, params, "TblMW")
        If MaterialwerteAusConfirmed.Count > 0 Then
            Dim repMatKalk As New DataClasses.MatKalkProjektRepository(Application.DataAccess)
            Dim lismatPrj As List(Of DataClasses.MatKalkProjekt) = repMatKalk.GetListDefaultMatgruppenByPrjNrList(lisPrjNr, "")
            For Each projekt In plisProjekte
                Dim PrjNr As String = projekt.PrjNr
                Dim lisPrjMat As List(Of DataClasses.Nachka_Materialwert) = MaterialwerteAusConfirmed.FindAll(Function(o) o.PrjNr = PrjNr)
                If lisPrjMat.Count > 0 Then
                    Dim NKMatKEBerechnet As Double = 0
                    For Each prjmat In lisPrjMat
                        ' Preiseinheit is the quantity a price refers to: Menge 250, Preiseinheit
                        ' 100 and EK 4.00 give 10.00. Values of 1 or less count as per-unit
                        ' prices, which also avoids dividing by 0.
                        If prjmat.Preiseinheit > 1 Then
                            NKMatKEBerechnet += (prjmat.Menge / prjmat.Preiseinheit) * prjmat.EK
                        Else
                            NKMatKEBerechnet += prjmat.Menge * prjmat.EK
                        End If
                    Next
                    Dim NKMatProzent As Double = projekt.MaterialGemeinkostenProzentSatz
                    ' Same fallback as for labour: the project's own percentage first, otherwise
                    ' the default material group's Gemeinkosten.
                    If NKMatProzent = 0 Then
                        Dim prjmat As DataClasses.MatKalkProjekt = lismatPrj.FirstOrDefault(Function(o) o.PrjNr = PrjNr)
                        If Not IsNothing(prjmat) Then
                            NKMatProzent = prjmat.Gemeinkosten
                        End If
                    End If
                    Dim NKMatKEAnteil As Double = Math.Round((NKMatKEBerechnet) * NKMatProzent / 100, 2, MidpointRounding.AwayFromZero)
                    NKMatKEBerechnet += NKMatKEAnteil
                    ' Added to NachKaErbracht; for a project without labour rows this adds to
                    ' whatever the field already held.
                    projekt.NachKaErbracht += Math.Round(NKMatKEBerechnet, 2, MidpointRounding.AwayFromZero)
                    projekt.NachKaErbrachtMaterial = Math.Round(NKMatKEBerechnet, 2, MidpointRounding.AwayFromZero)
                    projekt.InfoLohnMaterialFremd += vbCrLf & "Materialwerte: " & NKMatKEBerechnet.ToString("0.00") & " €"
                End If
            Next
        End If

        'Fremdleistung
        Dim FremdleistungAusConfirmed As List(Of DataClasses.Nachka_Fremdleistung) = DataClasses.Nachka_Fremdleistung.GetFremdleistung(Application.DataAccess, whereStr, params, "TblFremdleistung")
        If FremdleistungAusConfirmed.Count > 0 Then
            For Each projekt In plisProjekte
                Dim PrjNr As String = projekt.PrjNr
                Dim lisPrjFremd As List(Of DataClasses.Nachka_Fremdleistung) = FremdleistungAusConfirmed.FindAll(Function(o) o.PrjNr = PrjNr)
                If lisPrjFremd.Count > 0 Then
                    Dim NKFremdleistung As Double = 0
                    For Each prjfremd In lisPrjFremd
                        ' Subcontract invoices are summed as they are, with no overhead surcharge.
                        NKFremdleistung += prjfremd.RechnungBetrag
                    Next
                    projekt.NachKaErbracht += Math.Round(NKFremdleistung, 2, MidpointRounding.AwayFromZero)
                    projekt.NachKaErbrachtFremdleistung = Math.Round(NKFremdleistung, 2, MidpointRounding.AwayFromZero)
                    projekt.InfoLohnMaterialFremd += vbCrLf & "Fremdleistung: " & NKFremdleistung.ToString("0.00") & " €"
                End If
            Next
        End If

        'WertSchöpfung je Projekt
        For Each projekt In plisProjekte
            If projekt.Lohnwerte > 0 Then
                ' Value added per labour hour: invoiced 5000 minus material 1200 and subcontract
                ' 800, over 40 hours, gives 75. Math.Round without a mode rounds halves to even,
                ' unlike the cent rounding above.
                projekt.WertSchoepfung = Math.Round((projekt.Berechnet - projekt.NachKaErbrachtMaterial - projekt.NachKaErbrachtFremdleistung) / projekt.Lohnwerte, 2)
            Else
                ' Zero hours gives 0 instead of a division by zero.
                projekt.WertSchoepfung = 0
            End If
        Next

    End Sub

End Class
