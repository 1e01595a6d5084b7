' Decides which days are public holidays in Germany (optionally narrowed to one numbered federal
' state and a postal code) or in Luxembourg, and lists them for a year or a date range.
' GetFeiertageEnums is the purely calendar-based step: it maps a date to the holiday kinds falling
' on it, with no regional filtering. GetIstFeiertag then keeps only the kinds valid for the given
' country code, state, postal code and year. GetFeiertage and GetFeiertageZeitraum walk day by day
' through this check and wrap each hit in a Feiertag instance that stores only the date. Its names
' are recomputed from that date on demand through Bezeichnung.
Option Explicit On
Option Strict On

Namespace Common.VB.Classes

''' <summary>
''' An instance holds nothing but Datum; all holiday logic lives in shared methods, so the read-only
''' properties below recompute their result from Datum on every access.
''' </summary>
Public Class Feiertag

    ''' <summary>
    ''' Holiday kinds known to the calendar logic; which of them count for a place is decided
    ''' separately in GetIstFeiertag.
    ''' </summary>
    Public Enum EnumFeiertag
        ''' <summary>
        ''' First member and therefore value 0, the default of the type; used as the "no match"
        ''' sentinel in GetFeiertageEnums and never added to its result.
        ''' </summary>
        KeinFeiertag

        Neujahr
        HeiligeDreiKoenige
        Maifeiertag
        TagDerDeutschenEinheit '03.10.
        ' deutschlandweit OHNE die folgenden Ausnahmen
        Reformationstag '31.10.
        Allerheiligen '01.11.

        MariaeHimmelfahrt '15.08.
        ErsterWeihnachtsfeiertag '25.12.
        ZweiterWeihnachtsfeiertag '26.12.

        Karfreitag
        Ostersonntag
        Ostermontag
        Pfingsten
        ChristiHimmelfahrt
        Pfingstmontag
        Fronleichnam
        BussUndBettag

        AugsburgerFriedensfest 'Bayern 08.08.

        Frauentag 'Berlin
        LuxemburgischerNationalfeiertag 'Luxemburg
        Weltkindertag 'Thüringen
        TagDerBefreiung 'Berlin
        EuropaTag
    End Enum

    '************************************************************************************************************************************************************************************************
    '************************************************************************************************************************************************************************************************
    ' Eigenschaften.
    Public Property Datum As DateTime

    '************************************************************************************************************************************************************************************************
    '************************************************************************************************************************************************************************************************
    Public ReadOnly Property Bezeichnung As String
        Get
            ' Names every holiday kind on Datum regardless of region, so a date that is a holiday
            ' only elsewhere still gets a name here.
            Dim strFeiertage As New List(Of String)
            Dim enuFeiertage As List(Of EnumFeiertag) = GetFeiertageEnums(Datum)

            For Each enuFeiertag In enuFeiertage
                strFeiertage.Add(GetFeiertagBezeichnung(enuFeiertag))
            Next

            ' Names are sorted alphabetically before joining; for 9 May 2024 (Christi Himmelfahrt
            ' and Europatag both fall on it) this yields "Christi Himmelfahrt, Europatag", and a
            ' non-holiday yields an empty string.
            Return String.Join(", ", strFeiertage.OrderBy(Function(b As String) b))
        End Get
    End Property

    '************************************************************************************************************************************************************************************************
    '************************************************************************************************************************************************************************************************
    Public ReadOnly Property FeiertageEnums As List(Of EnumFeiertag)
        Get
            ' Builds a new list on each read, so changes to the returned list do not affect later
            ' reads.
            Return GetFeiertageEnums(Datum)
        End Get
    End Property

    '************************************************************************************************************************************************************************************************
    '************************************************************************************************************************************************************************************************
    'Gibt die Feiertagsbezeichnung zurück.
    Public Shared Function GetFeiertagBezeichnung(ByVal penuFeiertag As EnumFeiertag) As String
        ' Preset so that KeinFeiertag, the only member without a Case below, returns an empty
        ' string.
        GetFeiertagBezeichnung = ""

        Select Case penuFeiertag
        ' festgelegte Feiertage
            Case EnumFeiertag.Neujahr : GetFeiertagBezeichnung = "Neujahr"
            Case EnumFeiertag.HeiligeDreiKoenige : GetFeiertagBezeichnung = "Heilige Drei Könige"
            Case EnumFeiertag.Maifeiertag : GetFeiertagBezeichnung = "Maifeiertag"
            Case EnumFeiertag.TagDerDeutschenEinheit : GetFeiertagBezeichnung = "Tag der deutschen Einheit"
            Case EnumFeiertag.Reformationstag : GetFeiertagBezeichnung = "Reformationstag"
            Case EnumFeiertag.Allerheiligen : GetFeiertagBezeichnung = "Allerheiligen"
            Case EnumFeiertag.ErsterWeihnachtsfeiertag : GetFeiertagBezeichnung = "1. Weihnachtsfeiertag"
            Case EnumFeiertag.ZweiterWeihnachtsfeiertag : GetFeiertagBezeichnung = "2. Weihnachtsfeiertag"

            ' abhängige Feiertage
            Case EnumFeiertag.Karfreitag : GetFeiertagBezeichnung = "Karfreitag"
            Case EnumFeiertag.Ostersonntag : GetFeiertagBezeichnung = "Ostersonntag"
            Case EnumFeiertag.Ostermontag : GetFeiertagBezeichnung = "Ostermontag"
            Case EnumFeiertag.Pfingsten : GetFeiertagBezeichnung = "Pfingsten"
            Case EnumFeiertag.ChristiHimmelfahrt : GetFeiertagBezeichnung = "Christi Himmelfahrt"
            Case EnumFeiertag.Pfingstmontag : GetFeiertagBezeichnung = "Pfingstmontag"
            Case EnumFeiertag.Fronleichnam : GetFeiertagBezeichnung = "Fronleichnam"

            ' regionale Feiertage
            Case EnumFeiertag.AugsburgerFriedensfest : GetFeiertagBezeichnung = "Augsburger Friedensfest"
            Case EnumFeiertag.MariaeHimmelfahrt : GetFeiertagBezeichnung = "Mariä Himmelfahrt"
            Case EnumFeiertag.BussUndBettag : GetFeiertagBezeichnung = "Buß- und Bettag"
            Case EnumFeiertag.LuxemburgischerNationalfeiertag : GetFeiertagBezeichnung = "Luxemburgischer Nationalfeiertag"
            Case EnumFeiertag.Frauentag : GetFeiertagBezeichnung = "Frauentag"
            Case EnumFeiertag.Weltkindertag : GetFeiertagBezeichnung = "Weltkindertag"
            Case EnumFeiertag.TagDerBefreiung : GetFeiertagBezeichnung = "Tag der Befreiung"
            Case EnumFeiertag.EuropaTag : GetFeiertagBezeichnung = "Europatag"
        End Select

    End Function

    '************************************************************************************************************************************************************************************************
    '************************************************************************************************************************************************************************************************
    ' Gibt alle im Jahr vorhandenen Feiertage zurück.
    Public Shared Function GetFeiertage(ByVal pstrNKZ As String, ByVal pintBundesland As Integer, ByVal pstrPLZ As String, ByVal pintJahr As Integer) As List(Of Feiertag)
        ' Subtracting 1 January of the year from 1 January of the next year gives the year length,
        ' 365 or 366 days, so leap years need no separate check.
        Dim lstFeiertage As New List(Of Feiertag)
        Dim lstResult As New List(Of Feiertag)

        ' Feiertag zum Datum ermitteln.
        Dim tspJahr = DateSerial(pintJahr + 1, 1, 1) - DateSerial(pintJahr, 1, 1)
        ' For 2024 this is 366, so the loop below runs indices 0 to 365, from 1 January to 31
        ' December.
        Dim intTage As Integer = tspJahr.Days
        Dim datDatum = DateSerial(pintJahr, 1, 1)
        ' Index 0 to intTage-1 covers January 1 to December 31 exactly.
        For intIndex = 0 To intTage - 1
            ' Each day is 1 January plus the index, so the dates carry no time of day.
            Dim datTag = datDatum.AddDays(intIndex)

            ' Feiertag an gegebenem Datum ermitteln.
            Dim boolstFeiertag As Boolean = False
            ' The same country, state and postal code rules as GetIstFeiertag(EnumFeiertag, ...)
            ' apply, with the year taken from the date itself.
            boolstFeiertag = GetIstFeiertag(datTag, pstrNKZ, pintBundesland, pstrPLZ)

            If boolstFeiertag Then
                ' Only the date is stored; which holidays fall on it is recomputed later through
                ' Bezeichnung or FeiertageEnums. The list comes out in ascending date order with
                ' one entry per day.
                Dim objFeiertag As New Feiertag With {
                    .Datum = datTag
                }

                ' Feiertag der Liste hinzufügen.
                lstFeiertage.Add(objFeiertag)
            End If
        Next

        'Feiertagsliste übernehmen
        lstResult = lstFeiertage

        Return lstResult
    End Function

    '************************************************************************************************************************************************************************************************
    '************************************************************************************************************************************************************************************************
    ' Gibt die Feiertage zum angegebenen Datum als Liste von Enumwerten zurück.
    Public Shared Function GetFeiertageEnums(ByVal pdatDatum As DateTime) As List(Of EnumFeiertag)
        ' Holds at most two entries: one fixed-date holiday and one moving holiday, since each
        ' Select Case below picks a single match.
        Dim lstFeiertageEnums As New List(Of EnumFeiertag)

        'Feste, feststehende Feiertage
        Dim strTag As String = Format(pdatDatum, "MMdd")

        ' Fixed holidays are matched on month and day only, so any time part of the date is
        ' ignored and the result is the same for every year.
        Dim enuFeiertagFest As EnumFeiertag

        ' Only one kind can be matched per calendar day here; a date needing two fixed holidays
        ' would need its own Case.
        Select Case strTag
            Case "0101" : enuFeiertagFest = EnumFeiertag.Neujahr
            Case "0106" : enuFeiertagFest = EnumFeiertag.HeiligeDreiKoenige
            Case "0308" : enuFeiertagFest = EnumFeiertag.Frauentag 'regionaler Feiertag: Berlin
            Case "0501" : enuFeiertagFest = EnumFeiertag.Maifeiertag
            Case "0508" : enuFeiertagFest = EnumFeiertag.TagDerBefreiung 'regionaler Feiertag: Berlin
            Case "0509" : enuFeiertagFest = EnumFeiertag.EuropaTag
            Case "0623" : enuFeiertagFest = EnumFeiertag.LuxemburgischerNationalfeiertag 'regionaler Feiertag: Luxemburg
            Case "0808" : enuFeiertagFest = EnumFeiertag.AugsburgerFriedensfest 'regionaler Feiertag: Augsburg
            Case "0815" : enuFeiertagFest = EnumFeiertag.MariaeHimmelfahrt 'regionaler Feiertag: Bayern, Saarland
            Case "0920" : enuFeiertagFest = EnumFeiertag.Weltkindertag 'regionaler Feiertag: Thüringen
            Case "1003" : enuFeiertagFest = EnumFeiertag.TagDerDeutschenEinheit
            Case "1031" : enuFeiertagFest = EnumFeiertag.Reformationstag 'regionaler Feiertag: Brandenburg, Mecklenburg-Vorpommern, Sachsen, Sachsen-Anhalt, Thüringen
            Case "1101" : enuFeiertagFest = EnumFeiertag.Allerheiligen 'regionaler Feiertag: Baden-Württemberg, Bayern, Nordrhein-Westfalen, Rheinland-Pfalz, Saarland
            Case "1225" : enuFeiertagFest = EnumFeiertag.ErsterWeihnachtsfeiertag
            Case "1226" : enuFeiertagFest = EnumFeiertag.ZweiterWeihnachtsfeiertag

            Case Else : enuFeiertagFest = EnumFeiertag.KeinFeiertag
        End Select

        ' A value of KeinFeiertag means no fixed holiday matched, and it is kept out of the list.
        If enuFeiertagFest <> EnumFeiertag.KeinFeiertag Then
            lstFeiertageEnums.Add(enuFeiertagFest)
        End If

        Dim datKarfreitag As DateTime
        Dim datEaster As DateTime
        Dim datChristiHimmelfahrt As DateTime
        Dim datEasterMonday As DateTime
        Dim datPfingstmontag As DateTime
        Dim datFronleichnam As DateTime
        Dim datBussUndBettagstag As DateTime
        Dim datPfingsten As DateTime

        ' Both moving-holiday anchors are recomputed for the date's year on every call, so each
        ' date checked in a loop repeats the Easter calculation.
        datBussUndBettagstag = BussUndBettagBestimmen(Year(pdatDatum))

        'Ostersonntag über Funktion bestimmen
        datEaster = OsterSonntagBestimmen(pdatDatum.Year)
        ' All offsets count from Easter Sunday. For 2024 (Easter 31 March): Karfreitag 29 March,
        ' Ostermontag 1 April, Christi Himmelfahrt 9 May, Pfingsten 19 May, Pfingstmontag 20 May,
        ' Fronleichnam 30 May.
        datKarfreitag = datEaster.AddDays(-2)
        datEasterMonday = datEaster.AddDays(1)
        datChristiHimmelfahrt = datEaster.AddDays(39)
        datPfingsten = datEaster.AddDays(49)
        datPfingstmontag = datEaster.AddDays(50)
        datFronleichnam = datEaster.AddDays(60)

        'Tage für Ostern ermitteln
        Dim enuFeiertagVariable As EnumFeiertag

        ' Compares only the date part, since the computed dates are at midnight; a Datum with a
        ' time of day still matches. These dates never coincide with each other, because all
        ' Easter offsets differ and Buß- und Bettag lies in late November, so at most one case can
        ' apply.
        Select Case pdatDatum.Date
            Case datBussUndBettagstag : enuFeiertagVariable = EnumFeiertag.BussUndBettag
            Case datKarfreitag : enuFeiertagVariable = EnumFeiertag.Karfreitag
            Case datEaster : enuFeiertagVariable = EnumFeiertag.Ostersonntag
            Case datEasterMonday : enuFeiertagVariable = EnumFeiertag.Ostermontag
            Case datPfingsten : enuFeiertagVariable = EnumFeiertag.Pfingsten
            Case datChristiHimmelfahrt : enuFeiertagVariable = EnumFeiertag.ChristiHimmelfahrt
            Case datPfingstmontag : enuFeiertagVariable = EnumFeiertag.Pfingstmontag
            Case datFronleichnam : enuFeiertagVariable = EnumFeiertag.Fronleichnam

            Case Else : enuFeiertagVariable = EnumFeiertag.KeinFeiertag
        End Select

        ' A moving holiday is added after a fixed one. On 1 May 2008 (Easter 23 March plus 39
        ' days) the list holds both Maifeiertag and ChristiHimmelfahrt.
        If enuFeiertagVariable <> EnumFeiertag.KeinFeiertag Then
            lstFeiertageEnums.Add(enuFeiertagVariable)
        End If

        Return lstFeiertageEnums
    End Function

    '************************************************************************************************************************************************************************************************
    '************************************************************************************************************************************************************************************************
    ' Gibt alle im Zeitraum vorhandenen Feiertage zurück.
    ' Auf Wunsch werden Feiertage am Wochenende herausgefiltert.
    Public Shared Function GetFeiertageZeitraum(ByVal pstrNKZ As String, ByVal pintBundesland As Integer, ByVal pstrPLZ As String,
                                      ByVal pdatZeitraumVon As Date,
                                      ByVal pdatZeitraumBis As Date,
                                      ByVal pbolWochenendeFilter As Boolean) As List(Of Feiertag)
        ' Both bounds are inclusive; if pdatZeitraumVon is after pdatZeitraumBis the loop never
        ' runs and an empty list is returned.
        Dim lstFeiertage As New List(Of Feiertag)
        Dim lstResult As New List(Of Feiertag)

        ' Feiertag zum Datum ermitteln.
        Dim datTag As Date = pdatZeitraumVon
        ' The start value's time of day is carried into every step, so a pdatZeitraumBis earlier
        ' in the day than that time leaves out the last day.
        Do While datTag <= pdatZeitraumBis
            ' Feiertag an gegebenem Datum ermitteln.
            Dim boolstFeiertag As Boolean = False
            ' pbolWochenendeFilter is applied only after a day qualifies as a holiday, so weekend
            ' days are still checked but then dropped.
            boolstFeiertag = GetIstFeiertag(datTag, pstrNKZ, pintBundesland, pstrPLZ)

            ' 2. Wochentag: Sonntag => 1, Montag => 2, Dienstag => 3, Mittwoch => 4, Donnerstag => 5, Freitag => 6, Samstag => 7
            If boolstFeiertag Then
                ' falls angegeben, nur Gesch.feiertage berücksichtigen
                If pbolWochenendeFilter Then
                    ' Weekday with its default first day of the week returns 1 for Sunday and 7
                    ' for Saturday. With the filter on, a holiday on either is left out; for
                    ' example, 25 December 2022, a Sunday, is dropped.
                    If Microsoft.VisualBasic.Weekday(datTag) <> 7 AndAlso Microsoft.VisualBasic.Weekday(datTag) <> 1 Then
                        Dim objFeiertag As New Feiertag With {
                            .Datum = datTag
                        }

                        ' Feiertag der Liste hinzufügen.
                        lstFeiertage.Add(objFeiertag)
                    End If
                Else
                    Dim objFeiertag As New Feiertag With {
                        .Datum = datTag
                    }

                    ' Feiertag der Liste hinzufügen.
                    lstFeiertage.Add(objFeiertag)
                End If
            End If

            ' Steps one calendar day at a time, so the result is in ascending date order.
            datTag = DateAdd(DateInterval.Day, 1, datTag)
        Loop

        'Feiertagsliste übernehmen
        lstResult = lstFeiertage

        Return lstResult
    End Function

    '************************************************************************************************************************************************************************************************
    '************************************************************************************************************************************************************************************************
    ' Gibt zurück, ob das angegebene Datum ein Feiertag ist.
    Public Shared Function GetIstFeiertag(ByVal datTag As DateTime, ByVal pstrNKZ As String, ByVal pintBundesland As Integer, ByVal pstrPLZ As String) As Boolean
        ' True as soon as any holiday kind on the date is valid for the place; a date with no
        ' kinds gives an empty list and therefore False.
        Return GetFeiertageEnums(datTag).Any(Function(enu) GetIstFeiertag(enu, pstrNKZ, pintBundesland, pstrPLZ, datTag.Year))
    End Function

    '************************************************************************************************************************************************************************************************
    '************************************************************************************************************************************************************************************************
    ' Gibt zurück, ob es sich um den angegebenen Feiertag handelt.
    Public Shared Function GetIstFeiertag(ByVal penuFeiertag As EnumFeiertag, ByVal pstrNKZ As String, ByVal pintBundesland As Integer, ByVal pstrPLZ As String, ByVal pintJahr As Integer) As Boolean
        Dim strNKZ As String = pstrNKZ
        ' A missing or blank country code is treated as Germany.
        If String.IsNullOrWhiteSpace(strNKZ) Then strNKZ = "D"

        ' Case and surrounding blanks of the code do not matter, so " l " selects Luxembourg.
        Select Case strNKZ.ToUpper.Trim
            Case "D"
                Return GetIstFeiertagInDeutschland(penuFeiertag, pintBundesland, pstrPLZ, pintJahr)

            Case "L"
                Return GetIstFeiertagInLuxemburg(penuFeiertag, pintJahr)

            ' For any other code, every holiday kind from GetFeiertageEnums counts, because that
            ' method never returns KeinFeiertag.
            Case Else
                ' Test, ob es sich um irgendeinen Feiertag handelt.
                Return penuFeiertag <> EnumFeiertag.KeinFeiertag

        End Select
    End Function

    '************************************************************************************************************************************************************************************************
    '************************************************************************************************************************************************************************************************
    ' Gibt zurück, ob der angegebene Feiertag in Deutschland bzw. im angegebenen Bundesland gilt.
    Private Shared Function GetIstFeiertagInDeutschland(ByVal penuFeiertag As EnumFeiertag, ByVal pintBundesland As Integer, ByVal pstrPLZ As String, ByVal pintJahr As Integer) As Boolean
        ' State 0 means no particular state; a holiday then counts if it is valid anywhere in the
        ' list below, which includes even the postal-code-bound Augsburger Friedensfest.
        If pintBundesland = 0 Then
            ' Vergleich in allen Bundesländer
            Select Case penuFeiertag
                Case EnumFeiertag.Neujahr,
                    EnumFeiertag.HeiligeDreiKoenige,
                    EnumFeiertag.Maifeiertag,
                    EnumFeiertag.TagDerDeutschenEinheit,
                    EnumFeiertag.Reformationstag,
                    EnumFeiertag.Allerheiligen,
                    EnumFeiertag.MariaeHimmelfahrt,
                    EnumFeiertag.ErsterWeihnachtsfeiertag,
                    EnumFeiertag.ZweiterWeihnachtsfeiertag,
                    EnumFeiertag.Karfreitag,
                    EnumFeiertag.Ostersonntag,
                    EnumFeiertag.Ostermontag,
                    EnumFeiertag.Pfingsten,
                    EnumFeiertag.ChristiHimmelfahrt,
                    EnumFeiertag.Pfingstmontag,
                    EnumFeiertag.Fronleichnam,
                    EnumFeiertag.BussUndBettag,
                    EnumFeiertag.AugsburgerFriedensfest,
                    EnumFeiertag.Frauentag,
                    EnumFeiertag.Weltkindertag,
                    EnumFeiertag.TagDerBefreiung
                    ' EuropaTag and LuxemburgischerNationalfeiertag are not in this list and fall
                    ' through to False.
                    Return True
            End Select
        Else
            ' Vergleich für die genannten Bundesländer.
            Select Case penuFeiertag
                ' In the per-state branch, a Case whose inner check does not match falls out of
                ' the Select and ends at the final Return False. Kinds with no Case here,
                ' EuropaTag and LuxemburgischerNationalfeiertag, are False for every state.
                Case EnumFeiertag.Neujahr : Return True
                Case EnumFeiertag.HeiligeDreiKoenige
                    Select Case pintBundesland
                        Case 1, 2, 14 : Return True
                    End Select
                Case EnumFeiertag.Maifeiertag : Return True
                Case EnumFeiertag.TagDerDeutschenEinheit : Return True
                Case EnumFeiertag.ErsterWeihnachtsfeiertag : Return True
                Case EnumFeiertag.ZweiterWeihnachtsfeiertag : Return True
                Case EnumFeiertag.Karfreitag : Return True
                ' Ostersonntag and Pfingsten are holidays only for state 4; every other state gets
                ' False.
                Case EnumFeiertag.Ostersonntag : Return pintBundesland = 4
                Case EnumFeiertag.Ostermontag : Return True
                Case EnumFeiertag.Pfingsten : Return pintBundesland = 4
                Case EnumFeiertag.ChristiHimmelfahrt : Return True
                Case EnumFeiertag.Pfingstmontag : Return True
                Case EnumFeiertag.Fronleichnam
                    Select Case pintBundesland
                        Case 1, 2, 7, 10, 11, 12
                            Return True
                    End Select
                ' Needs both state 2 and one of the listed postal codes; the code is trimmed, so
                ' surrounding blanks are ignored. Every other combination ends at Return False.
                Case EnumFeiertag.AugsburgerFriedensfest
                    If pintBundesland = 2 Then
                        Select Case Trim(pstrPLZ)
                            Case "86150", "86152", "86153", "86154", "86156", "86157",
                                "86159", "86161", "86163", "86165", "86167", "86169", "86179", "86199"
                                Return True
                        End Select

                    End If
                Case EnumFeiertag.MariaeHimmelfahrt
                    Select Case pintBundesland
                        Case 2, 12 : Return True
                    End Select
                Case EnumFeiertag.Reformationstag
                    ' In 2017 the day counts in every state, ahead of the state checks. Otherwise
                    ' states 4, 8, 13, 14 and 16 always count, while states 5, 6, 9 and 15 count
                    ' only from 2018 on.
                    If pintJahr = 2017 Then Return True
                    Select Case pintBundesland
                        Case 4, 8, 13, 14, 16
                            Return True
                        Case 5, 6, 9, 15
                            Return pintJahr >= 2018
                    End Select
                Case EnumFeiertag.Allerheiligen
                    Select Case pintBundesland
                        Case 1, 2, 10, 11, 12
                            Return True
                    End Select
                ' Before 1995 this holds in every state; from 1995 only state 13 remains. The
                ' operator Or evaluates both sides, which does not change the result here.
                Case EnumFeiertag.BussUndBettag : Return (pintJahr < 1995) Or pintBundesland = 13
                ' The year and state limits must both hold, so Frauentag in state 3 in 2018
                ' returns False.
                Case EnumFeiertag.Frauentag : Return pintJahr >= 2019 And pintBundesland = 3
                Case EnumFeiertag.Weltkindertag : Return pintJahr >= 2019 And pintBundesland = 16
                ' Counts only in the single year 2020 and only for state 3.
                Case EnumFeiertag.TagDerBefreiung : Return pintJahr = 2020 And pintBundesland = 3
            End Select
        End If
        ' Reached by every kind or state combination not confirmed above, including all unlisted
        ' holidays for state 0.
        Return False
    End Function

    '************************************************************************************************************************************************************************************************
    '************************************************************************************************************************************************************************************************
    ' Gibt zurück, ob der angegebene Feiertag in Luxemburg gilt.
    Private Shared Function GetIstFeiertagInLuxemburg(ByVal penuFeiertag As EnumFeiertag, ByVal pintJahr As Integer) As Boolean
        ' Luxembourg has no state or postal-code rules; only the holiday kind and, for EuropaTag,
        ' the year decide.
        Select Case penuFeiertag
            Case EnumFeiertag.Neujahr,
                EnumFeiertag.Maifeiertag,
                EnumFeiertag.Allerheiligen,
                EnumFeiertag.MariaeHimmelfahrt,
                EnumFeiertag.ErsterWeihnachtsfeiertag,
                EnumFeiertag.ZweiterWeihnachtsfeiertag,
                EnumFeiertag.Ostermontag,
                EnumFeiertag.ChristiHimmelfahrt,
                EnumFeiertag.Pfingstmontag,
                EnumFeiertag.LuxemburgischerNationalfeiertag
                Return True
            ' EuropaTag counts only from 2019 on; earlier years fall through to False.
            Case EnumFeiertag.EuropaTag : Return pintJahr >= 2019
        End Select
        ' Karfreitag, Ostersonntag, Pfingsten and all Germany-only kinds end here and are not
        ' holidays in Luxembourg.
        Return False
    End Function

    '************************************************************************************************************************************************************************************************
    '************************************************************************************************************************************************************************************************
    Public Shared Function OsterSonntagBestimmen(ByVal pintJahr As Integer) As DateTime
        ' Computes Easter Sunday from the year's remainders modulo 19, 4 and 7. Worked for 2024: a
        ' = 10, e = 0, F = 1, g = (190 + 24) Mod 30 = 4, dow = (0 + 4 + 24 + 5) Mod 7 = 5, d = 22
        ' + 4 + 5 = 31 with m = 3, giving 31 March 2024.
        Dim a As Integer = pintJahr Mod 19
        Dim d As Integer
        Dim m As Integer
        Dim dow As Integer
        Dim e As Integer = pintJahr Mod 4
        Dim F As Integer = pintJahr Mod 7
        Dim g As Integer = ((19 * a) + 24) Mod 30
        dow = ((2 * e) + (4 * F) + (6 * g) + 5) Mod 7
        d = 22 + g + dow
        m = 3
        ' Days past 31 March roll into April: the April day is d - 31, written as g + dow - 9.
        If d > 31 Then
            d = (g + dow) - 9
            m = 4
        End If
        ' The two corrections pull a computed 26 April back to 19 April, and, under the listed
        ' conditions on g, dow and a, a computed 25 April back to 18 April.
        If (d = 26) And (m = 4) Then d = 19
        If (d = 25) And (m = 4) And (g = 28) And (dow = 6) And (a > 10) Then d = 18
        ' The calculation yields only month and day; the year is the input, so the result is
        ' always a date in March or April of that year.
        OsterSonntagBestimmen = New DateTime(pintJahr, m, d)
    End Function

    '************************************************************************************************************************************************************************************************
    '************************************************************************************************************************************************************************************************
    ' Bestimmt das Datum des Buß- und Bettags (Mittwoch vor dem ersten Sonntag ab dem 20.11.)
    Private Shared Function BussUndBettagBestimmen(ByVal pintJahr As Integer) As DateTime
        Dim datBussBuBettag As DateTime = #12/30/1899#
        Dim intTag As Integer
        Dim datDatum As DateTime

        ' 20 to 26 November spans seven consecutive days, so exactly one of them is a Sunday and
        ' the loop always leaves through Exit For with datDatum set to that Sunday.
        For intTag = 0 To 6
            datDatum = (DateSerial(pintJahr, 11, (20 + intTag)))

            ' With Sunday as the first day of the week, Weekday returns 1 for Sunday.
            If Microsoft.VisualBasic.DateAndTime.Weekday(datDatum, FirstDayOfWeek.Sunday) = 1 Then
                Exit For
            End If
        Next intTag
        ' The holiday is the Wednesday four days before that Sunday. For 2024 the first Sunday
        ' from 20 November is 24 November, so the result is Wednesday, 20 November 2024.
        datBussBuBettag = DateAdd("d", -4, datDatum)
        Return datBussBuBettag
    End Function
End Class

End Namespace
