' Prepares a list of time bookings (Zeitwert) in place, changing the caller's list directly. The
' steps are: drop duplicates, fill empty project numbers, deduct break and bad-weather time from a
' matching work booking, split hours beyond the daily target off as overtime, cap bad-weather
' hours, replace wage types per employee or working-time group, and clip bookings that run past
' midnight to 23:59. ZeitwerteAufbereiten runs these steps in a fixed order on the same list, so
' each later step sees the hours, wage types and project numbers left by the earlier ones. Changes
' to a booking are recorded by appending a text to Hinweis_Info or Hinweis_Warnung and setting
' QuelleEnum to Aufbereitung, and the public Hinweis…Entfernen methods strip those same texts
' again by regex. The overtime and bad-weather checks share GetMitarbeiterTagesbuchungen, which
' groups bookings per employee and day, and GetTagesSollAZ, which supplies the day's target hours.
Option Explicit On
Option Strict On

Imports Common.VB.Classes
Imports Common.VB.ExtensionMethods

''' <summary>
''' All methods are Shared and work only on the lists and values passed in; the class keeps no state
''' of its own between calls.
''' </summary>
Public Class ZeitwertAufbereitung

    ''' <summary>
    ''' Holds one employee's bookings of one calendar day, where the day is taken from Beginn; it
    ''' feeds the running-sum checks in ÜberstundenBerechnen and SchlechtwetterstundenBerechnen.
    ''' </summary>
    Private Class MitarbeiterTagesbuchungen

        '======================================================================
        ' Eigenschaften
        '======================================================================

#Region "Eigenschaften"

        ''' <summary>
        ''' Bookings of this employee whose Beginn falls on Tagesdatum, ordered by Beginn and then
        ''' Ende; they are the same objects as in the main list, so changing them changes the
        ''' bookings the caller holds.
        ''' </summary>
        Public Property Buchungen As List(Of Common.VB.Data.Entities.Zeitwert)

        ''' <summary>
        ''' Taken from the first booking of the group, so it equals the MitarbeiterNr of every
        ''' booking in Buchungen.
        ''' </summary>
        Public Property MitarbeiterNr As String

        ''' <summary>
        ''' Set from Beginn.Date, so its time part is midnight; a booking that crosses midnight
        ''' belongs to the day it began.
        ''' </summary>
        Public Property Tagesdatum As DateTime

#End Region

    End Class

    ''' <summary>
    ''' The Hinweis…Entfernen methods search for these exact texts, so changing a text means hints
    ''' written with the earlier wording are no longer found and removed.
    ''' </summary>
    Friend Const AbweichendeLohnartHinweis = "Abweichende Lohnart aus der Mitarbeiter-Verwaltung eingestellt."
    Friend Const ArbeitszeitGruppenLohnartHinweis = "Lohnart aus der Arbeitszeit-Gruppe des Mitarbeiters eingestellt."
    Friend Const ArbeitszeitGruppenProjektHinweis = "Projekt aus der Arbeitszeit-Gruppe des Mitarbeiters eingestellt."
    Friend Const ArbeitszeitStandardProjektHinweis = "Standard-Projekt der Arbeitszeit-App eingestellt"
    ''' <summary>
    ''' The first line holds no placeholders and is used by HinweisZurMitternachtsgrenzeEntfernen as
    ''' a fixed prefix. That method's pattern also relies on the second line having a colon, then
    ''' "bis", then a closing parenthesis. {0} is Beginn and {1} the corrected Ende.
    ''' </summary>
    Friend Const MitternachtsgrenzenHinweisFormatString As String = "Achtung: Anpassung der Arbeitszeit da die Mitternachtsgrenze überschritten wurde!" & vbCrLf &
            "korrigierte Arbeitszeit: {0:dd.MM.} ({0:HH:mm})  bis {1:dd.MM.} ({1:HH:mm})"

    '======================================================================
    ' Befehle
    '======================================================================

#Region "Befehle"

    ''' <summary>
    ''' Swaps the standard wage type for the employee's own deviating one. A booking stays unchanged
    ''' if its employee number matches no entry in plisMitarbeiter, if its wage type differs from
    ''' pstrLohnartStandard, or if the employee's LohnartZeitAppAbweichend is empty.
    ''' </summary>
    Friend Shared Sub AbweichendeLohnartenEinstellen(plisZeitwerte As List(Of Common.VB.Data.Entities.Zeitwert),
                                                     plisMitarbeiter As List(Of Common.VB.Data.Entities.Mitarbeiter),
                                                     pstrLohnartStandard As String)
        For Each Zeitwert In plisZeitwerte
            ' Find returns the first employee with this number, or Nothing when none matches,
            ' which the If below treats as "leave unchanged".
            Dim Mitarbeiter = plisMitarbeiter.Find(Function(m) String.Equals(m.Nummer, Zeitwert.MitarbeiterNr))
            'Prüfen ob Mitarbeiter-spezifische abweichende Lohnart vorliegt:
            If Not IsNothing(Mitarbeiter) AndAlso
                String.Equals(Zeitwert.LohnartNr, pstrLohnartStandard) AndAlso
                 Not String.IsNullOrEmpty(Mitarbeiter.LohnartZeitAppAbweichend) Then

                'abweichende Lohnart einstellen:
                Zeitwert.LohnartNr = Mitarbeiter.LohnartZeitAppAbweichend

                ' The line break is added only when text already exists, so a hint never starts
                ' with an empty line; each appended hint in this class follows this pattern.
                If Not String.IsNullOrEmpty(Zeitwert.Hinweis_Info) Then
                    Zeitwert.Hinweis_Info &= vbCrLf
                End If
                Zeitwert.Hinweis_Info &= AbweichendeLohnartHinweis
                Zeitwert.QuelleEnum = Common.VB.Data.Entities.EnumZeitwertQuelle.Aufbereitung
            End If
        Next
    End Sub

    ''' <summary>
    ''' Works like AbweichendeLohnartenEinstellen, but the wage type comes from the working-time
    ''' group whose GUID matches the employee's ArbeitszeitGruppenGuid. ZeitwerteAufbereiten passes
    ''' only bookings without the deviating-wage-type hint, so a booking changed in that step is not
    ''' touched here.
    ''' </summary>
    Friend Shared Sub ArbeitszeitGruppenLohnartenEinstellen(plisZeitwerte As List(Of Common.VB.Data.Entities.Zeitwert),
                                                           plisMitarbeiter As List(Of Common.VB.Data.Entities.Mitarbeiter),
                                                           plisArbeitszeitGruppen As List(Of Common.VB.Data.Entities.ArbeitszeitGruppe),
                                                           pstrLohnartStandard As String)
        For Each Zeitwert In plisZeitwerte
            Dim Mitarbeiter = plisMitarbeiter.Find(Function(m) String.Equals(m.Nummer, Zeitwert.MitarbeiterNr))
            'Prüfen ob eine Arbeitszeit-Gruppe im Mitarbeiter eingestellt ist und Zeitwert-Lohnart mit Standard-Lohnart zu übereinstimmen:
            If Not IsNothing(Mitarbeiter) AndAlso
                String.Equals(Zeitwert.LohnartNr, pstrLohnartStandard) AndAlso
                 Not String.IsNullOrEmpty(Mitarbeiter.ArbeitszeitGruppenGuid) Then

                'dazugehörige Arbeitszeit-Gruppe ermitteln und deren Lohnart in Zeitwert einstellen:
                Dim ArbeitszeitGruppe = plisArbeitszeitGruppen.FirstOrDefault(Function(g) String.Equals(g.ArbeitszeitGruppenGuid, Mitarbeiter.ArbeitszeitGruppenGuid))
                ' A GUID that is set but matches no group leaves the wage type, the hint and
                ' QuelleEnum unchanged.
                If Not IsNothing(ArbeitszeitGruppe) Then
                    Zeitwert.LohnartNr = ArbeitszeitGruppe.LohnartNummer

                    If Not String.IsNullOrEmpty(Zeitwert.Hinweis_Info) Then
                        Zeitwert.Hinweis_Info &= vbCrLf
                    End If
                    Zeitwert.Hinweis_Info &= ArbeitszeitGruppenLohnartHinweis
                    Zeitwert.QuelleEnum = Common.VB.Data.Entities.EnumZeitwertQuelle.Aufbereitung
                End If
            End If
        Next
    End Sub


    ''' <summary>
    ''' Deducts break and bad-weather time from a work booking. Only bookings with one of the three
    ''' wage types whose Tätigkeit starts with "-" count as down time. For each down time, the
    ''' target is the booking of the same employee, project and Beginn day with the most hours that
    ''' is not itself a down-time type, and it must have more hours than the down time. Without such
    ''' a booking nothing happens, and the down-time bookings themselves stay in the list.
    ''' </summary>
    Friend Shared Sub AusfallzeitenBerechnen(plisZeitwerte As List(Of Common.VB.Data.Entities.Zeitwert),
                                            pstrLohnartPausen As String,
                                            pstrLohnartSchlechtwetter As String,
                                            pstrLohnartFahrzeit As String)
        ' If two of the parameters are equal, the first matching Case below decides the treatment,
        ' with breaks checked before bad weather.
        Dim AusfallzeitenLohnarten As New List(Of String) From {pstrLohnartPausen, pstrLohnartSchlechtwetter, pstrLohnartFahrzeit}

        ' Tätigkeit must not be Nothing, because And evaluates both sides and StartsWith is called
        ' for every booking in the list.
        Dim lisAusfallzeiten = plisZeitwerte.Where(Function(zw) AusfallzeitenLohnarten.Contains(zw.LohnartNr) And zw.Tätigkeit.StartsWith("-")).ToList

        For Each Ausfallzeit In lisAusfallzeiten
            Dim NormalzeitBuchung As Common.VB.Data.Entities.Zeitwert = Nothing

            ' The filter runs again for each down time, and the hours read here already include
            ' earlier deductions, so several breaks on one day can hit the same booking; for
            ' example, 8.0 h with breaks of 0.5 h and 0.25 h ends at 7.25 h.
            For Each NormaleBuchung In plisZeitwerte.Where(Function(z) Not AusfallzeitenLohnarten.Contains(z.LohnartNr))
                If NormaleBuchung.MitarbeiterNr = Ausfallzeit.MitarbeiterNr AndAlso
                   NormaleBuchung.PrjNr = Ausfallzeit.PrjNr Then
                    If NormaleBuchung.Beginn.Date = Ausfallzeit.Beginn.Date AndAlso
                        NormaleBuchung.Arbeitszeit > Ausfallzeit.Arbeitszeit Then
                        ' The strict comparison keeps the first of several equally long bookings.
                        If IsNothing(NormalzeitBuchung) OrElse NormaleBuchung.Arbeitszeit > NormalzeitBuchung.Arbeitszeit Then
                            NormalzeitBuchung = NormaleBuchung
                        End If
                    End If
                End If
            Next

            If Not IsNothing(NormalzeitBuchung) Then
                With NormalzeitBuchung
                    Select Case Ausfallzeit.LohnartNr
                        Case pstrLohnartPausen
                            ' Example: a break from 12:00 to 12:30 worth 0.5 h adds "abzgl.
                            ' Pausenzeit (12:00-12:30) von: 0.50 Std." and reduces 8.00 h to 7.50
                            ' h; ToString("0.00") uses the current culture's decimal separator.
                            Dim ZeitraumString = "(" & Ausfallzeit.Beginn.ToString("HH:mm") & "-" & Ausfallzeit.Ende.ToString("HH:mm") & ") "
                            If Not String.IsNullOrEmpty(.Hinweis_Info) Then
                                .Hinweis_Info &= vbCrLf
                            End If
                            .Hinweis_Info &= "abzgl. Pausenzeit " & ZeitraumString & "von: " & Ausfallzeit.Arbeitszeit.ToString("0.00") & " Std."
                            .Arbeitszeit -= Ausfallzeit.Arbeitszeit
                            .QuelleEnum = Common.VB.Data.Entities.EnumZeitwertQuelle.Aufbereitung

                        ' Bad-weather down time is deducted like a break, but its hint carries no
                        ' time range.
                        Case pstrLohnartSchlechtwetter
                            If Ausfallzeit.Tätigkeit.StartsWith("-") Then
                                If Not String.IsNullOrEmpty(.Hinweis_Info) Then
                                    .Hinweis_Info &= vbCrLf
                                End If
                                .Hinweis_Info &= "abzgl. Schlechtwetterzeit von: " & Ausfallzeit.Arbeitszeit.ToString("0.00") & " Std."
                                .Arbeitszeit -= Ausfallzeit.Arbeitszeit
                                .QuelleEnum = Common.VB.Data.Entities.EnumZeitwertQuelle.Aufbereitung

                            ElseIf Ausfallzeit.Tätigkeit.StartsWith("+") Then
                                If Not String.IsNullOrEmpty(.Hinweis_Info) Then
                                    .Hinweis_Info &= vbCrLf
                                End If
                                .Hinweis_Info &= "zzgl. Schlechtwetterzeit von: " & Ausfallzeit.Arbeitszeit.ToString("0.00") & " Std."
                                .QuelleEnum = Common.VB.Data.Entities.EnumZeitwertQuelle.Aufbereitung
                            End If

                        ' Travel-time entries are still matched to a booking but leave it
                        ' unchanged.
                        Case pstrLohnartFahrzeit
                            'nichts zu tun

                    End Select
                End With
            End If
        Next
    End Sub

    ''' <summary>
    ''' The key joins six fields as text without a separator, with Beginn, Ende and the Boolean
    ''' Reparatur converted to strings. Groups keep the order of first appearance, so the earliest
    ''' booking of each group survives; for example, with A, B, C where C equals A in all six
    ''' fields, only C is removed.
    ''' </summary>
    Friend Shared Sub DoppelteZeitwerteEntfernen(plisZeitwerte As List(Of Common.VB.Data.Entities.Zeitwert))
        'doppelte Einträge anhand von PrjNr, Reparatur, Beginn, Ende, MitarbeiterNr und LohnartNr entfernen;
        'der erste erkannte Eintrag einer Gruppe bleibt in der Liste:
        Dim liGruppiert = From zw In plisZeitwerte.ToList
                      Group By Key = zw.PrjNr & zw.Reparatur & zw.Beginn & zw.Ende & zw.MitarbeiterNr & zw.LohnartNr
                      Into Group
            Select Group.First

        ' Both queries work on ToList copies, so the removal list is fixed before Remove starts
        ' changing the caller's list, and enumeration is never disturbed.
        Dim lisEntfernen = plisZeitwerte.ToList.Except(liGruppiert.ToList).ToList
        lisEntfernen.ForEach(Sub(z)
                                 plisZeitwerte.Remove(z)
                             End Sub)
    End Sub

    ''' <summary>
    ''' Builds one entry per employee and Beginn day. The key is MitarbeiterNr followed by the date
    ''' text, and each entry's Buchungen are then collected from the whole list with a separate
    ''' search.
    ''' </summary>
    Private Shared Function GetMitarbeiterTagesbuchungen(plisZeitwerte As List(Of Common.VB.Data.Entities.Zeitwert)) As List(Of MitarbeiterTagesbuchungen)
        'Zeitwerten anhand der Mitarbeiternummer u. Tagesdatum gruppieren:
        Dim lisGruppiert = From zw In plisZeitwerte
                        Group By Key = zw.MitarbeiterNr & zw.Beginn.Date.ToString()
                        Into Group
            Select New MitarbeiterTagesbuchungen With {.MitarbeiterNr = Group.First.MitarbeiterNr, .Tagesdatum = Group.First.Beginn.Date}

        'Buchunungen pro Gruppenposition(= pro Mitarbeiter pro Tag) ermitteln und nach Tagesdatum sortieren:
        Dim lisMitarbeiterTagesbuchungen = lisGruppiert.ToList
        For Each Tagesbuchung In lisMitarbeiterTagesbuchungen
            With Tagesbuchung

                ' This order decides how the callers accumulate hours: the earliest bookings fill
                ' the daily target, and later ones are cut, moved or warned about.
                Dim lisTagesbuchungen = plisZeitwerte.
                                        FindAll(Function(fc) fc.Beginn.Date = .Tagesdatum AndAlso
                                                             fc.MitarbeiterNr = .MitarbeiterNr).
                                        OrderBy(Function(b) b.Beginn).ThenBy(Function(b) b.Ende).ToList

                .Buchungen = lisTagesbuchungen

            End With
        Next

        Return lisMitarbeiterTagesbuchungen
    End Function

    ''' <summary>
    ''' Returns the target hours for the weekday of pdatTagesdatum, choosing summer or winter
    ''' values. Sunday yields 0, because Weekday counts Sunday as 1 and no Case covers it; the two
    ''' callers then treat every counted hour on a Sunday as above target.
    ''' </summary>
    Private Shared Function GetTagesSollAZ(pKonfig As Common.VB.Data.Entities.TeltaLiaCloudArbeitszeitKonfig, pdatTagesdatum As Date) As Double
        'zum Vergleich Kopie des Tagesdatums mit dem selben Jahr wie das Sommerzeitfeld in pKonfig (Jahr 2000 ist ein Schaltjahr):
        Dim datTagesdatum = New DateTime(2000, DatePart(DateInterval.Month, pdatTagesdatum), DatePart(DateInterval.Day, pdatTagesdatum))

        ' The date is rebuilt in year 2000, which keeps 29 February valid, and only month and day
        ' are compared. Summer applies only when both bounds are set, and the comparison includes
        ' both ends; a start later than the end in the calendar matches no day.
        Dim blnIstSommerzeit = pKonfig.SommerStart.HasValue And pKonfig.SommerEnde.HasValue AndAlso
                                (datTagesdatum >= pKonfig.SommerStart.Value And
                                datTagesdatum <= pKonfig.SommerEnde.Value)

        Dim ArbeitszeitSoll As Double = 0  '= Soll-Arbeitszeit in Std

        ' Weekday values 2 to 7 equal FirstDayOfWeek.Monday to Saturday. For example, a Friday
        ' inside the summer range gives ArbeitszeitSommerFr, and the same weekday outside it gives
        ' ArbeitszeitWinterFr.
        Select Case Weekday(pdatTagesdatum)
            Case FirstDayOfWeek.Monday
                ArbeitszeitSoll = If(blnIstSommerzeit, pKonfig.ArbeitszeitSommerMo, pKonfig.ArbeitszeitWinterMo)
            Case FirstDayOfWeek.Tuesday
                ArbeitszeitSoll = If(blnIstSommerzeit, pKonfig.ArbeitszeitSommerDi, pKonfig.ArbeitszeitWinterDi)
            Case FirstDayOfWeek.Wednesday
                ArbeitszeitSoll = If(blnIstSommerzeit, pKonfig.ArbeitszeitSommerMi, pKonfig.ArbeitszeitWinterMi)
            Case FirstDayOfWeek.Thursday
                ArbeitszeitSoll = If(blnIstSommerzeit, pKonfig.ArbeitszeitSommerDo, pKonfig.ArbeitszeitWinterDo)
            Case FirstDayOfWeek.Friday
                ArbeitszeitSoll = If(blnIstSommerzeit, pKonfig.ArbeitszeitSommerFr, pKonfig.ArbeitszeitWinterFr)
            Case FirstDayOfWeek.Saturday
                ArbeitszeitSoll = If(blnIstSommerzeit, pKonfig.ArbeitszeitSommerSa, pKonfig.ArbeitszeitWinterSa)
        End Select

        Return ArbeitszeitSoll
    End Function
    ''' <summary>
    ''' Removes the hint text plus one directly following CRLF, then trims, so a line break left
    ''' before it at the end disappears too. Example: "A" &amp; CRLF &amp; hint becomes "A", and "A"
    ''' &amp; CRLF &amp; hint &amp; CRLF &amp; "B" becomes "A" &amp; CRLF &amp; "B". Hinweis_Info
    ''' must not be Nothing, since Regex.Replace rejects a null input.
    ''' </summary>
    Public Shared Sub HinweisZumArbeitszeitGruppenProjektEntfernen(pZeitwert As Common.VB.Data.Entities.Zeitwert)
        'text enthält eine unerwünschte projekt-änderungs Hinweis, der hiermit entfernt wird 
        pZeitwert.Hinweis_Info = Text.RegularExpressions.Regex.Replace(pZeitwert.Hinweis_Info, ArbeitszeitGruppenProjektHinweis & "(\r\n|)", "").Trim
    End Sub
    ''' <summary>
    ''' Same removal, for the hint that PrjNrEinstellen writes when it falls back to the app's
    ''' standard project.
    ''' </summary>
    Public Shared Sub HinweisZumArbeitszeitStandardProjektEntfernen(pZeitwert As Common.VB.Data.Entities.Zeitwert)
        'text enthält eine unerwünschte projekt-änderungs Hinweis, der hiermit entfernt wird
        pZeitwert.Hinweis_Info = Text.RegularExpressions.Regex.Replace(pZeitwert.Hinweis_Info, ArbeitszeitStandardProjektHinweis & "(\r\n|)", "").Trim
    End Sub

    ''' <summary>
    ''' Same removal, for the hint written by AbweichendeLohnartenEinstellen.
    ''' </summary>
    Public Shared Sub HinweisZurAbweichendenLohnartEntfernen(pZeitwert As Common.VB.Data.Entities.Zeitwert)
        'text enthält eine unerwünschte Lohnart-änderungs Hinweis, der hiermit entfernt wird
        pZeitwert.Hinweis_Info = Text.RegularExpressions.Regex.Replace(pZeitwert.Hinweis_Info, AbweichendeLohnartHinweis & "(\r\n|)", "").Trim
    End Sub
    ''' <summary>
    ''' Same removal, for the hint written by ArbeitszeitGruppenLohnartenEinstellen.
    ''' </summary>
    Public Shared Sub HinweisZurArbeitszeitGruppenLohnartEntfernen(pZeitwert As Common.VB.Data.Entities.Zeitwert)
        'text enthält eine unerwünschte Lohnart-änderungs Hinweis, der hiermit entfernt wird
        pZeitwert.Hinweis_Info = Text.RegularExpressions.Regex.Replace(pZeitwert.Hinweis_Info, ArbeitszeitGruppenLohnartHinweis & "(\r\n|)", "").Trim
    End Sub

    ''' <summary>
    ''' Text enthält einen unerwünschte Mitternachtsgrenze-Korrektur Hinweis, der anhand von Variable MitternachtsgrenzenHinweisFormatString hiermit erkannt und entfernt wird.
    ''' </summary>
    ''' <param name="pZeitwert"></param>
    Public Shared Sub HinweisZurMitternachtsgrenzeEntfernen(pZeitwert As Common.VB.Data.Entities.Zeitwert)
        'Hinweis-Prefix-Formatstring erkennen
        Dim Newline = MitternachtsgrenzenHinweisFormatString.IndexOf(vbCrLf)
        ' The first line of the format string holds no placeholders, so it appears unchanged in
        ' every warning written by MitternachtsgrenzenErkennen.
        Dim FormatPrefix = MitternachtsgrenzenHinweisFormatString.Substring(0, Newline)
        'Regex pattern zusammensetzen mit FormatPrefix und den variablen Date/Time-Sequenzen, inklusiv eventueller Returns danach 
        Dim pattern = FormatPrefix & "\r\n[^:]*[^b]*[^\)]*\)(\r\n|)"
        ' Works on Hinweis_Warnung, where the midnight warning is written, not on Hinweis_Info.
        pZeitwert.Hinweis_Warnung = Text.RegularExpressions.Regex.Replace(pZeitwert.Hinweis_Warnung, pattern, "").Trim
    End Sub

    ''' <summary>
    ''' Clips a booking to 23:59 of its start day when Ende falls on another calendar day or already
    ''' shows 23:59. Only Ende changes, while Beginn and Arbeitszeit stay as they are. For example,
    ''' 22:00 to 02:00 on the next day becomes 22:00 to 23:59, and the warning shows both times. An
    ''' Ende of 23:59 also matches, so a booking already clipped gets the warning again on each run.
    ''' </summary>
    Friend Shared Sub MitternachtsgrenzenErkennen(plisZeitwerte As List(Of Common.VB.Data.Entities.Zeitwert))
        'nach Ende = 00:00 od. 23:59 suchen:
        For Each Zeitwert In plisZeitwerte
            With Zeitwert
                ' HH:mm drops the seconds, so 23:59:30 also matches; the new Ende is then set to
                ' exactly 23:59:00.
                If .Beginn.Date <> .Ende.Date Or
                    .Ende.ToString("HH:mm") = "23:59" Then

                    If Not String.IsNullOrEmpty(.Hinweis_Warnung) Then
                        .Hinweis_Warnung &= vbCrLf
                    End If
                    .Ende = New Date(.Beginn.Year, .Beginn.Month, .Beginn.Day, 23, 59, 0)
                    ' Formatted after Ende was reset, so {1} shows the corrected end.
                    .Hinweis_Warnung &= String.Format(MitternachtsgrenzenHinweisFormatString, .Beginn, .Ende)
                    .QuelleEnum = Common.VB.Data.Entities.EnumZeitwertQuelle.Aufbereitung
                End If
            End With
        Next
    End Sub

    ''' <summary>
    ''' Fills PrjNr for bookings that carry "00000000" and are not marked Reparatur. The project
    ''' comes from the employee's working-time group when one is found, otherwise from
    ''' pstrArbeitszeitAppStandardProjekt. The appended hint tells which source was used, so the
    ''' matching Hinweis…Entfernen method can remove it.
    ''' </summary>
    Friend Shared Sub PrjNrEinstellen(plisZeitwerte As List(Of Common.VB.Data.Entities.Zeitwert),
                                      plisMitarbeiter As List(Of Common.VB.Data.Entities.Mitarbeiter),
                                      plisArbeitszeitGruppen As List(Of Common.VB.Data.Entities.ArbeitszeitGruppe),
                                      pstrArbeitszeitAppStandardProjekt As String)
        For Each Zeitwert In plisZeitwerte
            With Zeitwert
                'PrjNr einsetzen, falls nicht reparierte Zeitwerte ohne Projekt-Nr vorliegen:
                If String.Equals(.PrjNr, "00000000") And Not .Reparatur Then
                    'dazugehörigen Mitarbeiter ermitteln:
                    Dim Mitarbeiter = plisMitarbeiter.FirstOrDefault(Function(m) String.Equals(m.Nummer, .MitarbeiterNr))
                    'evtl. dazugehörige Arbeitszeit-Gruppe ermitteln:
                    Dim ArbeitszeitGruppe As Common.VB.Data.Entities.ArbeitszeitGruppe = Nothing
                    ' ?. yields Nothing when no employee matches, and IsNullOrEmpty treats that as
                    ' empty, so unknown employees fall back to the app's standard project.
                    If Not String.IsNullOrEmpty(Mitarbeiter?.ArbeitszeitGruppenGuid) Then
                        ArbeitszeitGruppe = plisArbeitszeitGruppen.FirstOrDefault(Function(g) String.Equals(g.ArbeitszeitGruppenGuid, Mitarbeiter.ArbeitszeitGruppenGuid))
                    End If
                    'das Standard-Projekt aus der Arbeitszeit-Gruppe (oder aus der Standard-Arbeitszeit-App, falls keine Arbeitszeit-Gruppe ermittelt) ermitteln:
                    Dim strStandardProjekt As String = ""
                    Dim strHinweis As String = ""
                    If Not IsNothing(ArbeitszeitGruppe) Then
                        ' The group's StandardProjekt is taken as it is.
                        strStandardProjekt = ArbeitszeitGruppe.StandardProjekt
                        strHinweis = ArbeitszeitGruppenProjektHinweis
                    Else
                        strStandardProjekt = pstrArbeitszeitAppStandardProjekt
                        strHinweis = ArbeitszeitStandardProjektHinweis
                    End If
                    'Standard-Projekt einsetzen:
                    .PrjNr = strStandardProjekt
                    .Reparatur = False

                    'Hinweis-Info füllen - abhängig von standard Projekt oder Projekt aus Arbeitszeitgruppe
                    If Not String.IsNullOrEmpty(.Hinweis_Info) Then
                        .Hinweis_Info &= vbCrLf
                    End If
                    .Hinweis_Info &= strHinweis
                    .QuelleEnum = Common.VB.Data.Entities.EnumZeitwertQuelle.Aufbereitung
                End If
            End With
        Next
    End Sub

    ''' <summary>
    ''' Caps bad-weather bookings at the day's target. Per employee and day, bookings run in start
    ''' order while a running sum adds standard and bad-weather hours. A bad-weather booking that
    ''' pushes the sum over the target is cut by the excess if the sum was still below the target;
    ''' if the target was already reached, its hours stay and only a warning is added.
    ''' </summary>
    Friend Shared Sub SchlechtwetterstundenBerechnen(pstrLohnartStandard As String,
                                                     pstrLohnartSchlechtwetter As String,
                                                     plisZeitwerte As List(Of Common.VB.Data.Entities.Zeitwert),
                                                     pKonfig As Common.VB.Data.Entities.TeltaLiaCloudArbeitszeitKonfig)
        'Buchungn pro Mitarbeiter pro Tag ermitteln:
        Dim lisMitarbeiterTagesbuchungen = GetMitarbeiterTagesbuchungen(plisZeitwerte)

        For Each Tagesbuchung In lisMitarbeiterTagesbuchungen
            With Tagesbuchung

                'Tages-Sollarbeitszeit holen:
                Dim ArbeitszeitSoll As Double = GetTagesSollAZ(pKonfig, .Tagesdatum)

                'Alle Buchungen an dem Tag durchgehen und die Buchungen mit der Lohnart Schlechtwetter reparieren:
                Dim ArbeitszeitSummeIst As Double = 0
                For Each Zeitwert In .Buchungen
                    With Zeitwert

                        ' Example: target 8 h, a standard booking of 6 h, then bad weather of 3 h:
                        ' 6 + 3 − 8 = 1, so the bad-weather booking becomes 2 h and the sum
                        ' reaches exactly 8.
                        If String.Equals(.LohnartNr, pstrLohnartSchlechtwetter) AndAlso
                            ArbeitszeitSummeIst + .Arbeitszeit > ArbeitszeitSoll Then

                            'Überschreitender Teil der Arbeitszeit muss korrigiert werden:
                            If ArbeitszeitSummeIst < ArbeitszeitSoll Then
                                'Zeitwert / Buchung muss nur teilweise korrigiert werden
                                'Anzahl der zu korrigierenden Stunden ermitteln:
                                Dim KorrekturStunden = ArbeitszeitSummeIst + .Arbeitszeit - ArbeitszeitSoll
                                'Hinweis hinzufügen:
                                If Not String.IsNullOrEmpty(.Hinweis_Info) Then
                                    .Hinweis_Info &= vbCrLf
                                End If
                                ' Beginn and Ende are not changed, so they still show the original
                                ' span while Arbeitszeit is reduced.
                                .Hinweis_Info &= "Anpassung der Arbeitszeit durch die automatische Schlechtwetterstundenberechnung." & vbCrLf &
                                                        "(ursprüngliche Arbeitszeit: " & .Beginn.ToString("HH:mm") & "  bis " & .Ende.ToString("HH:mm") & ")"
                                'Arbeitszeit korrigieren
                                .Arbeitszeit -= KorrekturStunden
                                .QuelleEnum = Common.VB.Data.Entities.EnumZeitwertQuelle.Aufbereitung
                            Else
                                'Zeitwert / Buchung liegt zur Gänze nach der Soll-Arbeitszeit = eigentlich doppelt gebuchte Schlechtwetterzeit
                                'Hinweis hinzufügen:
                                If Not String.IsNullOrEmpty(.Hinweis_Warnung) Then
                                    .Hinweis_Warnung &= vbCrLf
                                End If
                                ' {0:F1} prints the target with one decimal in the current
                                ' culture. On a Sunday, where the target is 0, every bad-weather
                                ' booking with hours ends up in this branch.
                                .Hinweis_Warnung &= String.Format("Diese Schlechtwetterstunden-Buchung wurde nach der vorgesehenen Arbeitszeit von {0:F1} Stunden gebucht.", ArbeitszeitSoll)
                                .QuelleEnum = Common.VB.Data.Entities.EnumZeitwertQuelle.Aufbereitung
                            End If
                        End If
                        ' The sum is updated after the check and uses the possibly reduced hours;
                        ' other wage types, such as breaks or overtime, never count toward it.
                        If String.Equals(.LohnartNr, pstrLohnartSchlechtwetter) Or
                            String.Equals(.LohnartNr, pstrLohnartStandard) Then

                            ArbeitszeitSummeIst += .Arbeitszeit
                        End If
                    End With
                Next
            End With
        Next
    End Sub

    ''' <summary>
    ''' Runs all preparation steps in a fixed order on plisZeitwerte and reports a failure through
    ''' prefstrErrMsg instead of throwing.
    ''' </summary>
    Public Shared Sub ZeitwerteAufbereiten(pKonfig As Common.VB.Data.Entities.TeltaLiaCloudArbeitszeitKonfig,
                                        plisZeitwerte As List(Of Common.VB.Data.Entities.Zeitwert),
                                        plisMitarbeiter As List(Of Common.VB.Data.Entities.Mitarbeiter),
                                        plisArbeitszeitGruppen As List(Of Common.VB.Data.Entities.ArbeitszeitGruppe),
                                        pstrLohnartStandard As String,
                                        pstrLohnartPausen As String,
                                        pstrLohnartSchlechtwetter As String,
                                        pstrLohnartFahrzeit As String,
                                        pstrLohnartÜberstunden As String,
                                        pstrArbeitszeitAppStandardProjekt As String,
                                        ByRef prefstrErrMsg As String)
        ' An empty message means all steps finished. After an exception the remaining steps are
        ' skipped, and the list keeps the changes already made, since every step works in place.
        prefstrErrMsg = ""
        Dim AktuellerSchritt = ""
        Try
            '----------------------------------------------------------------------
            'doppelte Zeitwerte entfernen:
            AktuellerSchritt = "Entfernen doppelter Zeitwerte"
            ' Duplicates go first so they are neither deducted from nor counted twice in the daily
            ' sums.
            DoppelteZeitwerteEntfernen(plisZeitwerte)

            '----------------------------------------------------------------------
            'PrjNr einsetzen, falls nicht reparierte Zeitwerte ohne Projekt-Nr vorliegen:
            AktuellerSchritt = "Einstellen der Projekt-Nr"
            ' Down-time matching below compares PrjNr, so it already sees the filled-in project
            ' numbers.
            PrjNrEinstellen(plisZeitwerte, plisMitarbeiter, plisArbeitszeitGruppen, pstrArbeitszeitAppStandardProjekt)

            '----------------------------------------------------------------------
            'Ausfallzeiten (Pausen, Schlechtwetter) abziehen:
            AktuellerSchritt = "Berechnen der Ausfallzeiten"
            ' Deductions come before the daily sums, so the overtime and bad-weather checks use
            ' net hours.
            AusfallzeitenBerechnen(plisZeitwerte, pstrLohnartPausen, pstrLohnartSchlechtwetter, pstrLohnartFahrzeit)

            '----------------------------------------------------------------------
            'Überstunden berechnen:
            AktuellerSchritt = "Berechnen der Überstunden"
            ' Overtime is split off only when both wage types are given.
            If Not String.IsNullOrEmpty(pstrLohnartÜberstunden) AndAlso
                Not String.IsNullOrEmpty(pstrLohnartStandard) Then
                ÜberstundenBerechnen(pstrLohnartStandard, pstrLohnartÜberstunden, pstrLohnartSchlechtwetter, plisZeitwerte, pKonfig)
            End If

            '----------------------------------------------------------------------
            'Schlechtwetterstunden berechnen:
            AktuellerSchritt = "Berechnen der Schlechtwetterstunden"
            If Not String.IsNullOrEmpty(pstrLohnartSchlechtwetter) AndAlso
                Not String.IsNullOrEmpty(pstrLohnartStandard) Then
                ' Runs after the overtime step, so standard hours already moved to overtime no
                ' longer add to the daily sum here.
                SchlechtwetterstundenBerechnen(pstrLohnartStandard, pstrLohnartSchlechtwetter, plisZeitwerte, pKonfig)
            End If

            '----------------------------------------------------------------------
            'Mitarbeiter-bezogene Lohnart einstellen:
            AktuellerSchritt = "Einstellen der abweichenden Mitarbeiter-Lohnarten"
            If Not String.IsNullOrEmpty(pstrLohnartStandard) Then
                ' Runs after the hour checks, which look for pstrLohnartStandard; bookings renamed
                ' earlier would no longer count there.
                AbweichendeLohnartenEinstellen(plisZeitwerte, plisMitarbeiter, pstrLohnartStandard)
            End If

            '----------------------------------------------------------------------
            'Arbeitszeit-Gruppen-bezogene Lohnart einstellen:
            AktuellerSchritt = "Einstellen der Arbeitszeit-Gruppen-Lohnarten"
            If Not String.IsNullOrEmpty(pstrLohnartStandard) Then
                ' The filtered list holds the same booking objects, so changes reach
                ' plisZeitwerte. Hinweis_Info must not be Nothing here, because Contains is called
                ' on it.
                ArbeitszeitGruppenLohnartenEinstellen(plisZeitwerte.Where(Function(z) Not z.Hinweis_Info.Contains(AbweichendeLohnartHinweis)).ToList, plisMitarbeiter, plisArbeitszeitGruppen, pstrLohnartStandard)
            End If

            '----------------------------------------------------------------------
            'MitternachsgrenzenChecks: entsprechende Hinweise in EndeHinweis-Feld einfügen:
            AktuellerSchritt = "Erkennen der Mitternachtsgrenzen"
            ' Last step, so the hour checks and their start-order sorting run on the unclipped
            ' times.
            MitternachtsgrenzenErkennen(plisZeitwerte)

            '----------------------------------------------------------------------


        Catch ex As Exception
            ' AktuellerSchritt still names the step that was running when the exception occurred.
            prefstrErrMsg = "Fehler beim " & AktuellerSchritt & ": " & ErrorHelper.GetErrMsg(ex, False)
        End Try
    End Sub


    ''' <summary>
    ''' Moves hours beyond the day's target off standard bookings. Per employee and day, bookings
    ''' run in start order with a running sum of standard and bad-weather hours. The standard
    ''' booking that crosses the target is cut to fill it exactly, and a copy holding the excess
    ''' under pstrLohnartÜberstunden is queued. Standard bookings that come after the target is
    ''' reached are relabelled whole.
    ''' </summary>
    Friend Shared Sub ÜberstundenBerechnen(pstrLohnartStandard As String,
                                           pstrLohnartÜberstunden As String,
                                           pstrLohnartSchlechtwetter As String,
                                           plisZeitwerte As List(Of Common.VB.Data.Entities.Zeitwert),
                                           pKonfig As Common.VB.Data.Entities.TeltaLiaCloudArbeitszeitKonfig)
        Dim lisBuchungenMehrStunden As New List(Of Common.VB.Data.Entities.Zeitwert)

        'Buchungn pro Mitarbeiter pro Tag ermitteln:
        Dim lisMitarbeiterTagesbuchungen = GetMitarbeiterTagesbuchungen(plisZeitwerte)

        'Zeitwerte pro Tag durchgehen und alle "über-soll-Stunden" identifizieren
        'und korrigieren:
        For Each Tagesbuchung In lisMitarbeiterTagesbuchungen
            With Tagesbuchung
                'Tages-ZielArbeitszeit holen:
                Dim ArbeitszeitZiel As Double = GetTagesSollAZ(pKonfig, .Tagesdatum)
                'Alle Buchungen an dem Tag durchgehen und die Buchungen mit der Lohnart "über-soll-Stunden" suchen und korrigieren:
                Dim AZSummeIst As Double = 0

                For Each Zeitwert In .Buchungen
                    With Zeitwert
                        ' Example: target 8 h, standard bookings of 5 h and then 4 h: 5 + 4 − 8 =
                        ' 1, so the second booking becomes 3 h and a 1 h overtime copy starting at
                        ' its Ende is queued.
                        If String.Equals(.LohnartNr, pstrLohnartStandard) AndAlso
                        AZSummeIst + .Arbeitszeit > ArbeitszeitZiel Then
                            ' Arbeitszeit muss korrigiert werden 

                            If AZSummeIst < ArbeitszeitZiel Then
                                ' Zeitwert / Buchung muss nur teilweise korrigiert werden
                                ' Anzahl der zu korrigierenden Stunden ermitteln:
                                Dim KorrekturStunden = AZSummeIst + .Arbeitszeit - ArbeitszeitZiel
                                ' Hinweis hinzufügen:
                                If Not String.IsNullOrEmpty(.Hinweis_Info) Then
                                    .Hinweis_Info &= vbCrLf
                                End If
                                .Hinweis_Info &= "Anpassung der Arbeitszeit durch die automatische Überstundenberechnung." & vbCrLf &
                                        "(ursprüngliche Arbeitszeit: " & .Beginn.ToString("HH:mm") & "  bis " & .Ende.ToString("HH:mm") & ")"
                                ' Arbeitszeit korrigieren
                                .Arbeitszeit -= KorrekturStunden
                                .QuelleEnum = Common.VB.Data.Entities.EnumZeitwertQuelle.Aufbereitung


                                '==================
                                ' Neue Überstunden-Buchung erzeugen als Kopie der soeben bearbeiteten Buchung, die Überstunde wird erst
                                '      am Ende als extra Buchung am selben Tag hinzugefügt
                                Dim neuerZeitwert = .Copy
                                ' The copy is taken after Arbeitszeit was reduced, and only the
                                ' fields set here are changed on it; its Hinweis_Info replaces any
                                ' copied text instead of appending.
                                neuerZeitwert.Beginn = .Ende           'Neue Buchung beginnt zu dem Zeitpunkt, an dem die bearbeitete Buchung endet
                                neuerZeitwert.Arbeitszeit = KorrekturStunden   'Anzahl der überschüssigen Stunden
                                neuerZeitwert.LohnartNr = pstrLohnartÜberstunden
                                neuerZeitwert.Tätigkeit = String.Empty
                                neuerZeitwert.Hinweis_Info = "Diese Buchung wurde durch die automatische Überstundenberechnung generiert."
                                neuerZeitwert.QuelleEnum = Common.VB.Data.Entities.EnumZeitwertQuelle.Aufbereitung

                                ' The copy belongs to no day's Buchungen, so it is neither added
                                ' to AZSummeIst nor checked again.
                                lisBuchungenMehrStunden.Add(neuerZeitwert)  'neue Buchung für Mehrstunden der Liste hinzufügen, wird aber erst nach Ende der Iteration der Zeitwertliste hinzugefügt

                            Else
                                'Zeitwert / Buchung muss immer zur Gänze umgebucht werden:
                                .LohnartNr = pstrLohnartÜberstunden
                                ' Hinweis hinzufügen:
                                If Not String.IsNullOrEmpty(.Hinweis_Info) Then
                                    .Hinweis_Info &= vbCrLf
                                End If
                                .Hinweis_Info &= "Diese Buchung wurde durch die automatische Überstundenberechnung als Überstunde erkannt."
                                .QuelleEnum = Common.VB.Data.Entities.EnumZeitwertQuelle.Aufbereitung



                            End If
                        End If

                        ' This check runs after any relabelling, so a booking moved whole to
                        ' overtime no longer matches and the sum stays at the target; bad-weather
                        ' hours count toward the target but are never moved here.
                        If String.Equals(.LohnartNr, pstrLohnartSchlechtwetter) Or
                            String.Equals(.LohnartNr, pstrLohnartStandard) Then
                            AZSummeIst += .Arbeitszeit
                        End If
                    End With
                Next
            End With
        Next

        If lisBuchungenMehrStunden.Count > 0 Then
            'Neue Überstunden-Buchungen in die Zeitwertliste hinzufügen
            For Each b In lisBuchungenMehrStunden
                ' The new bookings land at the end of plisZeitwerte, not next to the booking they
                ' were split from.
                plisZeitwerte.Add(b)
            Next
        End If

    End Sub

#End Region

End Class
