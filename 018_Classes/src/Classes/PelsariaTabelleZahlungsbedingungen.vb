' Turns the stored payment terms into export rows and describes the columns those rows fill. The
' constructor sets the data category, date format, thousands separator and WJ_Beginn for
' PelsariaTabelleBase. AusDBLesen then empties Tabelle and loads every term through
' ZahlungsbedingungRepository using DA. It adds one dictionary per term whose DATEVNummer is not
' 0. TabellenZeileErzeugen keys each row by Feldname strings, which must match those declared in
' GetFeldBeschreibungen exactly. HeaderErzeugen supplies the EXTF header carrying WJ_Beginn, and
' the state these methods share is DA, WJ_Beginn and the inherited Tabelle.
Imports Common.VB.Classes
Imports Common.VB.Data.Entities
Namespace Classes
Public Class PelsariaTabelleZahlungsbedingungen
    Inherits PelsariaTabelleBase
    ''' <summary>
    ''' Set once in the constructor and read through DA when AusDBLesen builds the repository.
    ''' </summary>
    Private _DA As Common.VB.Classes.DataAccess
    Public ReadOnly Property DA As Common.VB.Classes.DataAccess
        Get
            Return _DA
        End Get
    End Property

    Private ReadOnly Property KundenNrNachSachkonto As Boolean
        Get
            Return _KundenNrNachSachkonto
        End Get
    End Property

    Private _KundenNrNachSachkonto As Boolean


    ''' <summary>
    ''' Only ever copied into the header by HeaderErzeugen. TabellenFabrik passes an empty string
    ''' here, so headers built through the factory carry an empty WJ_Beginn.
    ''' </summary>
    Private _WJ_Beginn As String
    Public ReadOnly Property WJ_Beginn() As String
        Get
            Return _WJ_Beginn
        End Get
    End Property

    ''' <summary>
    ''' The category passed to MyBase.New and the two format settings are fixed for every instance;
    ''' only the data access object and WJ_Beginn vary per caller.
    ''' </summary>
    Public Sub New(ByVal pDA As Common.VB.Classes.DataAccess, ByVal pstrWJ_Beginn As String)
        MyBase.New(EnumDATEVDatenkategorie.Zahlungsbedingungen)
        _DA = pDA
        ' Two-digit day, two-digit month and four-digit year with no separators, so every
        ' formatted date is eight characters long.
        Me.DatumsFormat = "ddMMyyyy"
        Me.TausenderPunkt = "."
        _WJ_Beginn = pstrWJ_Beginn
    End Sub

    ''' <summary>
    ''' Rebuilds the whole table on each call and reports failure only by throwing; a normal run
    ''' always ends with the Info result below.
    ''' </summary>
    Protected Overrides Function AusDBLesen() As AlvaRiaResult

        ' Clearing first means a second call replaces the rows instead of appending duplicates. It
        ' also means a repository error leaves the table empty rather than holding rows from an
        ' earlier run.
        Me.Tabelle.Clear()

        'Zahlungsbedingungen lesen
        Dim objBedRepo = New Common.VB.Data.Repositories.ZahlungsbedingungRepository(Me.DA)
        ' The repository reports problems through this string rather than by throwing. Any
        ' non-empty text aborts the read before a single row is added.
        Dim strError = ""
        Dim lstBeds = objBedRepo.GetList(strError)
        If Not String.IsNullOrEmpty(strError) Then
            ' The message is passed through ErrorHelper.TruncateErrMsg before it becomes the
            ' exception text.
            Throw New Exception(Common.VB.Classes.ErrorHelper.TruncateErrMsg(strError))
        End If
        For Each objBed As Common.VB.Data.Entities.Zahlungsbedingung In lstBeds
            ' A term whose number is 0 adds no row here, because that row would hold no values.
            If objBed.DATEVNummer <> 0 Then
                ' Rows are added in the order the repository returns the terms, and that order is
                ' kept in Tabelle.
                Dim dctTabellenzeile = TabellenZeileErzeugen(objBed)
                Me.Tabelle.Add(dctTabellenzeile)
            End If
        Next

        ' The result carries no message and is typed Info; callers learn of a failed read only
        ' from the exception thrown above.
        Return New AlvaRiaResult(Nothing, AlvaRiaResult.enumTypeOfError.Info)

    End Function

    ''' <summary>
    ''' Declares all 31 columns in ascending Nr order, 1 to 31. Only Nummer is a MussFeld, and
    ''' TabellenZeileErzeugen sets it for every row it fills. Column names here are the dictionary
    ''' keys the rows must use, character for character, including spaces and the percent sign.
    ''' </summary>
    Protected Overrides Function GetFeldBeschreibungen() As System.Collections.Generic.List(Of Interfaces.IFeldbeschreibung)

        Dim lstFelder = New List(Of DATEVFeldbeschreibung)

        With lstFelder
            ' Laenge 3 with NKS 0 gives whole numbers of up to three digits, so DATEVNummer values
            ' from 1 to 999 fit.
            .Add(New DATEVFeldbeschreibung With {.Nr = 1,
                           .Feldname = "Nummer",
                           .Typ = "Zahl",
                           .Laenge = 3,
                           .NKS = 0,
                           .MaxLaenge = 3,
                           .MussFeld = True})
            ' The 40-character limit here matches the truncation in TabellenZeileErzeugen, so a
            ' longer Text never exceeds MaxLaenge.
            .Add(New DATEVFeldbeschreibung With {.Nr = 2,
                           .Feldname = "Bezeichnung",
                           .Typ = "Text",
                           .Laenge = 40,
                           .NKS = 0,
                           .MaxLaenge = 40,
                           .MussFeld = False})
            ' A single digit; TabellenZeileErzeugen always writes 1 into this column.
            .Add(New DATEVFeldbeschreibung With {.Nr = 3,
                           .Feldname = "Fälligkeitstyp",
                           .Typ = "Zahl",
                           .Laenge = 1,
                           .NKS = 0,
                           .MaxLaenge = 1,
                           .MussFeld = False})
            ' Betrag with Laenge 2 and NKS 2 allows two integer digits and two decimals. MaxLaenge
            ' 5 equals those four digits plus one decimal sign, so a value such as 12,50 fits. The
            ' row fills it from Skonto.
            .Add(New DATEVFeldbeschreibung With {.Nr = 4,
                           .Feldname = "Skonto 1%",
                           .Typ = "Betrag",
                           .Laenge = 2,
                           .NKS = 2,
                           .MaxLaenge = 5,
                           .MussFeld = False})
            ' Filled from Zeitraum1 of the term; up to three digits, so 0 to 999 days.
            .Add(New DATEVFeldbeschreibung With {.Nr = 5,
                           .Feldname = "Skonto 1 Tage",
                           .Typ = "Zahl",
                           .Laenge = 3,
                           .NKS = 0,
                           .MaxLaenge = 3,
                           .MussFeld = False})
            ' Named "Skonto 2 %" with a space, unlike "Skonto 1%". A row key must copy that
            ' spelling exactly to fill this column.
            .Add(New DATEVFeldbeschreibung With {.Nr = 6,
                           .Feldname = "Skonto 2 %",
                           .Typ = "Betrag",
                           .Laenge = 2,
                           .NKS = 2,
                           .MaxLaenge = 5,
                           .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 7,
                           .Feldname = "Skonto 2 Tage",
                           .Typ = "Zahl",
                           .Laenge = 3,
                           .NKS = 0,
                           .MaxLaenge = 3,
                           .MussFeld = False})
            ' Filled from Zeitraum2 of the term.
            .Add(New DATEVFeldbeschreibung With {.Nr = 8,
                           .Feldname = "Fällig Tage",
                           .Typ = "Zahl",
                           .Laenge = 3,
                           .NKS = 0,
                           .MaxLaenge = 3,
                           .MussFeld = False})
            ' Columns 9 to 29 repeat one seven-column pattern for Zeitraum 1, 2 and 3: Rechnung
            ' bis, then Skonto1, Skonto 2 and Fällig, each as a date and a month.
            ' TabellenZeileErzeugen sets none of them.
            .Add(New DATEVFeldbeschreibung With {.Nr = 9,
                           .Feldname = "Rechnung bis / Zeitraum 1",
                           .Typ = "Zahl",
                           .Laenge = 2,
                           .NKS = 0,
                           .MaxLaenge = 2,
                           .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 10,
                           .Feldname = "Skonto1 Datum / Zeitraum 1",
                           .Typ = "Zahl",
                           .Laenge = 2,
                           .NKS = 0,
                           .MaxLaenge = 2,
                           .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 11,
                           .Feldname = "Skonto 1 Monat / Zeitraum 1",
                           .Typ = "Zahl",
                           .Laenge = 1,
                           .NKS = 0,
                           .MaxLaenge = 1,
                           .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 12,
                           .Feldname = "Skonto 2 Datum / Zeitraum 1",
                           .Typ = "Zahl",
                           .Laenge = 2,
                           .NKS = 0,
                           .MaxLaenge = 2,
                           .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 13,
                           .Feldname = "Skonto 2 Monat / Zeitraum 1",
                           .Typ = "Zahl",
                           .Laenge = 1,
                           .NKS = 0,
                           .MaxLaenge = 1,
                           .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 14,
                           .Feldname = "Fällig Datum / Zeitraum 1",
                           .Typ = "Zahl",
                           .Laenge = 2,
                           .NKS = 0,
                           .MaxLaenge = 2,
                           .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 15,
                           .Feldname = "Fällig Monat / Zeitraum 1",
                           .Typ = "Zahl",
                           .Laenge = 1,
                           .NKS = 0,
                           .MaxLaenge = 1,
                           .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 16,
                           .Feldname = "Rechnung bis / Zeitraum 2",
                           .Typ = "Zahl",
                           .Laenge = 2,
                           .NKS = 0,
                           .MaxLaenge = 2,
                           .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 17,
                           .Feldname = "Skonto1 Datum / Zeitraum 2",
                           .Typ = "Zahl",
                           .Laenge = 2,
                           .NKS = 0,
                           .MaxLaenge = 2,
                           .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 18,
                           .Feldname = "Skonto 1 Monat / Zeitraum 2",
                           .Typ = "Zahl",
                           .Laenge = 1,
                           .NKS = 0,
                           .MaxLaenge = 1,
                           .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 19,
                           .Feldname = "Skonto 2 Datum / Zeitraum 2",
                           .Typ = "Zahl",
                           .Laenge = 2,
                           .NKS = 0,
                           .MaxLaenge = 2,
                           .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 20,
                           .Feldname = "Skonto 2 Monat / Zeitraum 2",
                           .Typ = "Zahl",
                           .Laenge = 1,
                           .NKS = 0,
                           .MaxLaenge = 1,
                           .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 21,
                           .Feldname = "Fällig Datum / Zeitraum 2",
                           .Typ = "Zahl",
                           .Laenge = 2,
                           .NKS = 0,
                           .MaxLaenge = 2,
                           .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 22,
                           .Feldname = "Fällig Monat / Zeitraum 2",
                           .Typ = "Zahl",
                           .Laenge = 1,
                           .NKS = 0,
                           .MaxLaenge = 1,
                           .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 23,
                           .Feldname = "Rechnung bis / Zeitraum 3",
                           .Typ = "Zahl",
                           .Laenge = 2,
                           .NKS = 0,
                           .MaxLaenge = 2,
                           .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 24,
                           .Feldname = "Skonto1 Datum / Zeitraum 3",
                           .Typ = "Zahl",
                           .Laenge = 2,
                           .NKS = 0,
                           .MaxLaenge = 2,
                           .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 25,
                           .Feldname = "Skonto1 Monat / Zeitraum 3",
                           .Typ = "Zahl",
                           .Laenge = 1,
                           .NKS = 0,
                           .MaxLaenge = 1,
                           .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 26,
                           .Feldname = "Skonto 2 Datum / Zeitraum 3",
                           .Typ = "Zahl",
                           .Laenge = 2,
                           .NKS = 0,
                           .MaxLaenge = 2,
                           .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 27,
                           .Feldname = "Skonto 2 Monat / Zeitraum 3",
                           .Typ = "Zahl",
                           .Laenge = 1,
                           .NKS = 0,
                           .MaxLaenge = 1,
                           .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 28,
                           .Feldname = "Fällig Datum / Zeitraum 3",
                           .Typ = "Zahl",
                           .Laenge = 2,
                           .NKS = 0,
                           .MaxLaenge = 2,
                           .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 29,
                           .Feldname = "Fällig Monat / Zeitraum 3",
                           .Typ = "Zahl",
                           .Laenge = 1,
                           .NKS = 0,
                           .MaxLaenge = 1,
                           .MussFeld = False})
            ' Text of up to 36 characters, the length of a GUID written in its hyphenated form.
            .Add(New DATEVFeldbeschreibung With {.Nr = 30,
                           .Feldname = "AWGuid",
                           .Typ = "Text",
                           .Laenge = 36,
                           .NKS = 0,
                           .MaxLaenge = 36,
                           .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 31,
                           .Feldname = "Verwendung",
                           .Typ = "Zahl",
                           .Laenge = 1,
                           .NKS = 0,
                           .MaxLaenge = 1,
                           .MussFeld = False})

        End With

        ' List(Of T) is not covariant, so the list of DATEVFeldbeschreibung is re-typed element by
        ' element into a list of the interface.
        Return lstFelder.OfType(Of Interfaces.IFeldbeschreibung).ToList
    End Function

    ''' <summary>
    ''' The header is rebuilt on every call from constants plus the WJ_Beginn given to the
    ''' constructor.
    ''' </summary>
    Protected Overrides Function HeaderErzeugen() As PelsariaHeader
        Return New PelsariaHeader With {.DATEVFormat_KZ = "EXTF",
                                     .Datenkategorie = "46",
                                     .Formatname = "Zahlungsbedingungen",
                                     .WJ_Beginn = Me.WJ_Beginn}
    End Function

    ''' <summary>
    ''' Maps one term to a dictionary keyed by column name. Keys that are never set stay absent from
    ''' the dictionary rather than holding Nothing.
    ''' </summary>
    Private Function TabellenZeileErzeugen(ByVal pZBed As Common.VB.Data.Entities.Zahlungsbedingung) As Dictionary(Of String, Object)

        Dim lstZeileWerte = New Dictionary(Of String, Object)
        ' A number of 0 means the term has no values, and every column of its row
        ' stays unset.
        If pZBed.DATEVNummer <> 0 Then
            lstZeileWerte("Nummer") = pZBed.DATEVNummer
            ' A 45-character Text keeps only its first 40 characters; a Text of 40 or fewer
            ' characters is copied unchanged.
            If pZBed.Text.Length > 40 Then
                lstZeileWerte("Bezeichnung") = pZBed.Text.Substring(0, 40)
            Else
                lstZeileWerte("Bezeichnung") = pZBed.Text
            End If

            ' Every exported term gets Fälligkeitstyp 1, whatever the stored term holds.
            lstZeileWerte("Fälligkeitstyp") = 1
            lstZeileWerte("Skonto 1%") = pZBed.Skonto
            ' For example, a term with Skonto 2, Zeitraum1 10 and Zeitraum2 30 yields Skonto 1% =
            ' 2, Skonto 1 Tage = 10 and Fällig Tage = 30.
            lstZeileWerte("Skonto 1 Tage") = pZBed.Zeitraum1
            lstZeileWerte("Fällig Tage") = pZBed.Zeitraum2
        End If

        ' For DATEVNummer 0 this is an empty dictionary, but AusDBLesen never passes such terms
        ' in.
        Return lstZeileWerte

    End Function

End Class
End Namespace
