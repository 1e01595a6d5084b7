' Derives the column values for one customer booking and one supplier booking at a time, and finds
' the matching receipt file for each. Everything is Shared, so there is one current state for the
' whole process. The caller stores the current records in BuchungsStapelKunden or
' BuchungsStapelLieferanten and sets the helper values such as Konto, Sachbearbeiter or
' WartungsPrjNr. Only then should it read the computed properties. Each computed getter reads the
' stored record again on every call, so changing the record between reads changes the results. The
' file-name lookups only use the folder taken from AppSettings.DateiPfad and two private string
' helpers, so they do not depend on the booking state.
Namespace Classes
Public Class BuchungsStapelZusatz

#Region "Felder zu Belegfeld_1 Rechnungsnummer"

    ''' <summary>
    ''' Shared value that Kostenstelle1Kunden also returns for the kind "BAUSTELLE", so one
    ''' assignment feeds both the document number and that cost centre.
    ''' </summary>
    Private Shared _BNr As String
    Public Shared Property BNr() As String
        Get
            Return _BNr
        End Get
        Set(Wert As String)
            Dim strWert As String

            ' Keeps at most BNrMaxLen characters, so a 60-character input is stored as its first
            ' 50 characters and shorter input is stored unchanged.
            strWert = Left(Wert, BNrMaxLen)

            If String.Equals(strWert, _BNr) = False Then
                _BNr = strWert
            End If
        End Set
    End Property
    Public Const BNrMaxLen As Integer = 50

    ''' <summary>
    ''' Current customer record that every property ending in Kunden reads. Reading any of them
    ''' before this is assigned dereferences Nothing and throws a NullReferenceException.
    ''' </summary>
    Private Shared _BuchungsStapelKunden As BuchungenKunden
    Public Shared Property BuchungsStapelKunden() As BuchungenKunden
        Get
            Return _BuchungsStapelKunden
        End Get
        Set(Wert As BuchungenKunden)
            _BuchungsStapelKunden = Wert
        End Set
    End Property

    ''' <summary>
    ''' Current supplier record that every property ending in Lieferanten reads, with the same rule:
    ''' assign it before reading them.
    ''' </summary>
    Private Shared _BuchungsStapelLieferanten As BuchungenLieferanten
    Public Shared Property BuchungsStapelLieferanten() As BuchungenLieferanten
        Get
            Return _BuchungsStapelLieferanten
        End Get
        Set(Wert As BuchungenLieferanten)
            _BuchungsStapelLieferanten = Wert
        End Set
    End Property

    ''' <summary>
    ''' Prefixes credit notes with "G", so the invoice number 4711 becomes "G4711" when Buchungsart
    ''' is "Gutschrift". Any other Buchungsart returns the number unchanged.
    ''' </summary>
    Public Shared ReadOnly Property Belegfeld1Kunden() As String
        Get
            'Belegfeld_1 = Spalte 5
            If BuchungsStapelKunden.Buchungsart = "Gutschrift" Then
                Return "G" & BuchungsStapelKunden.RechnungsNr
            Else
                Return BuchungsStapelKunden.RechnungsNr
            End If
        End Get
    End Property

    Public Shared ReadOnly Property Belegfeld1Lieferanten() As String
        Get
            'Belegfeld_1 = Spalte 5
            If BuchungsStapelLieferanten.Buchungsart = "Gutschrift" Then
                Return "G" & BuchungsStapelLieferanten.RechnungsNr
            Else
                Return BuchungsStapelLieferanten.RechnungsNr
            End If
        End Get
    End Property

#End Region

#Region "Felder zu Belegfeld_2 Fälligkeit Datum"

    ''' <summary>
    ''' Yields a six-digit day, month and two-digit year string. When Fälligkeit is set, it is added
    ''' as days to Datum, so the due date is written. Otherwise Datum itself is written.
    ''' </summary>
    Public Shared ReadOnly Property Belegfeld2Kunden() As String
        Get
            'Belegfeld_2 = Spalte 6
            Dim strBelegFeld2 As String = ""

            If Not IsNothing(BuchungsStapelKunden.Fälligkeit) Then
                strBelegFeld2 = Format(DateAdd("d", BuchungsStapelKunden.Fälligkeit, BuchungsStapelKunden.Datum), "ddMMyy")
            Else
                strBelegFeld2 = Format(BuchungsStapelKunden.Datum, "ddMMyy")
            End If

            Return strBelegFeld2
        End Get
    End Property

    ''' <summary>
    ''' Same rule as Belegfeld2Kunden, applied to the supplier record.
    ''' </summary>
    Public Shared ReadOnly Property Belegfeld2Lieferanten() As String
        Get
            'Belegfeld_2 = Spalte 6
            Dim strBelegFeld2 As String = ""

            If Not IsNothing(BuchungsStapelLieferanten.Fälligkeit) Then
                ' Fälligkeit is a whole number of days, added to Datum.
                strBelegFeld2 = Format(DateAdd("d", BuchungsStapelLieferanten.Fälligkeit, BuchungsStapelLieferanten.Datum), "ddMMyy")
            Else
                strBelegFeld2 = Format(BuchungsStapelLieferanten.Datum, "ddMMyy")
            End If

            Return strBelegFeld2
        End Get
    End Property

#End Region

#Region "Felder zu Buchung: Konto, Gegenkonto, UmsatzLieferanten, UmsatzKunden"

    ''' <summary>
    ''' Only payments ("Zahlung") can carry a write-off. The rounded amount decides whether there is
    ''' one, but the unrounded Ausbuchen is returned, so 0.004 gives 0 and 4.126 gives 4.126.
    ''' </summary>
    Public Shared ReadOnly Property MinderungBetragKunden() As Double
        Get
            Dim dblMinderungBetrag As Double = 0

            If BuchungsStapelKunden.Buchungsart = "Zahlung" Then
                If Math.Round(BuchungsStapelKunden.Ausbuchen, 2, MidpointRounding.AwayFromZero) <> 0 Then
                    dblMinderungBetrag = BuchungsStapelKunden.Ausbuchen
                End If
            End If
            Return dblMinderungBetrag
        End Get
    End Property

    ''' <summary>
    ''' Uses exactly the same test as MinderungBetragKunden, so this flag is True exactly when that
    ''' amount is non-zero. UmsatzKunden relies on the two agreeing.
    ''' </summary>
    Public Shared ReadOnly Property MitMinderungKunden() As Boolean
        Get
            Dim blnMitMinderung As Boolean

            If BuchungsStapelKunden.Buchungsart = "Zahlung" Then
                If Math.Round(BuchungsStapelKunden.Ausbuchen, 2, MidpointRounding.AwayFromZero) <> 0 Then
                    blnMitMinderung = True
                End If
            End If
            Return blnMitMinderung
        End Get
    End Property

    ''' <summary>
    ''' Skonto is treated as a percentage. Values that round to 0.00, such as 0.004, count as no
    ''' discount. Non-payments never get a discount.
    ''' </summary>
    Public Shared ReadOnly Property MitSkontoKunden() As Boolean
        Get
            Dim blnMitSkonto As Boolean = False

            If BuchungsStapelKunden.Buchungsart = "Zahlung" Then
                If Math.Round(BuchungsStapelKunden.Skonto, 2, MidpointRounding.AwayFromZero) <> 0 Then
                    blnMitSkonto = True
                End If
            End If
            Return blnMitSkonto
        End Get
    End Property

    ''' <summary>
    ''' Supplier counterpart of MitSkontoKunden with the same rounding rule.
    ''' </summary>
    Public Shared ReadOnly Property MitSkontoLieferanten() As Boolean
        Get
            Dim blnMitSkonto As Boolean = False

            If BuchungsStapelLieferanten.Buchungsart = "Zahlung" Then
                If Math.Round(BuchungsStapelLieferanten.Skonto, 2, MidpointRounding.AwayFromZero) <> 0 Then
                    blnMitSkonto = True
                End If
            End If
            Return blnMitSkonto
        End Get
    End Property

    ''' <summary>
    ''' Turns the percentage into an amount: a Betrag of 200 with Skonto 3 gives 200 * 3 / 100 = 6.
    ''' The result is not rounded here.
    ''' </summary>
    Public Shared ReadOnly Property SkontoBetragKunden As Double
        Get
            Dim dblSkontoBetrag As Double = 0

            If BuchungsStapelKunden.Buchungsart = "Zahlung" Then
                If Math.Round(BuchungsStapelKunden.Skonto, 2, MidpointRounding.AwayFromZero) <> 0 Then
                    dblSkontoBetrag = (BuchungsStapelKunden.Betrag * BuchungsStapelKunden.Skonto) / 100
                End If
            End If
            Return dblSkontoBetrag
        End Get
    End Property

    ''' <summary>
    ''' Supplier counterpart. For example, a Betrag of 150 with Skonto 2 gives 3. It is 0 whenever
    ''' MitSkontoLieferanten is False.
    ''' </summary>
    Public Shared ReadOnly Property SkontoBetragLieferanten As Double
        Get
            Dim dblSkontoBetrag As Double = 0

            If BuchungsStapelLieferanten.Buchungsart = "Zahlung" Then
                If Math.Round(BuchungsStapelLieferanten.Skonto, 2, MidpointRounding.AwayFromZero) <> 0 Then
                    dblSkontoBetrag = (BuchungsStapelLieferanten.Betrag * BuchungsStapelLieferanten.Skonto) / 100
                End If
            End If
            Return dblSkontoBetrag
        End Get
    End Property

    ''' <summary>
    ''' Only consulted by UmsatzKunden for a customer record that is not a payment and has
    ''' RechnungsKZ 3. When True, the record's own Betrag is used instead of
    ''' GesamtBetragBeiSchlussRechnung.
    ''' </summary>
    Private Shared _BeiSchlussRechnungNurRest As Boolean
    Public Shared Property BeiSchlussRechnungNurRest() As Boolean
        Get
            Return _BeiSchlussRechnungNurRest
        End Get
        Set(Wert As Boolean)
            _BeiSchlussRechnungNurRest = Wert
        End Set
    End Property
    ''' <summary>
    ''' Must be set by the caller before UmsatzKunden is read for a RechnungsKZ 3 record with
    ''' BeiSchlussRechnungNurRest False, because it is then returned as the amount. It is not
    ''' derived anywhere in this class.
    ''' </summary>
    Private Shared _GesamtBetragBeiSchlussRechnung As Double
    Public Shared Property GesamtBetragBeiSchlussRechnung() As Double
        Get
            Return _GesamtBetragBeiSchlussRechnung
        End Get
        Set(Wert As Double)
            _GesamtBetragBeiSchlussRechnung = Wert
        End Set
    End Property

    Public Shared ReadOnly Property UmsatzKunden() As Double
        Get
            'Umsatz in EUR inkl. Soll / Haben-Kennzeichen: Spalte 14
            'https://www.mein-datev.de/start-datev/buchen-so-einfach-wie-nie-zuvor/

            Dim dblUmsatz As Double = 0
            Dim blnMitSkonto As Boolean = False
            Dim blnMitMinderung As Boolean = False

            If BuchungsStapelKunden.Buchungsart = "Zahlung" Then
                blnMitSkonto = MitSkontoKunden
                blnMitMinderung = MitMinderungKunden
                ' Picks the first matching case. With Betrag 200, Skonto 3 (giving 6) and
                ' Ausbuchen 4, the first case gives 200 - 6 - 4 = 190. With only Ausbuchen 4 it
                ' gives 196, and with neither it gives 200.
                Select Case True
                    Case blnMitSkonto And blnMitMinderung
                        dblUmsatz = BuchungsStapelKunden.Betrag - SkontoBetragKunden - MinderungBetragKunden
                    Case blnMitMinderung And Not blnMitSkonto
                        dblUmsatz = BuchungsStapelKunden.Betrag - MinderungBetragKunden
                    Case blnMitSkonto And Not blnMitMinderung
                        dblUmsatz = BuchungsStapelKunden.Betrag - SkontoBetragKunden
                    Case Not blnMitMinderung And Not blnMitSkonto
                        dblUmsatz = BuchungsStapelKunden.Betrag
                    Case Else
                        'ohne weitere Berücksichtigung
                End Select
            Else
                ' RechnungsKZ 3 marks the final invoice. Every other non-payment record passes its
                ' Betrag through with its sign kept, because no Math.Abs is applied on the
                ' customer side.
                If BuchungsStapelKunden.RechnungsKZ = 3 Then
                    'Zahlung auf Schlussrechnung
                    If BeiSchlussRechnungNurRest Then
                        dblUmsatz = BuchungsStapelKunden.Betrag
                    Else
                        dblUmsatz = GesamtBetragBeiSchlussRechnung
                    End If
                Else
                    dblUmsatz = BuchungsStapelKunden.Betrag
                End If
            End If
            Return dblUmsatz
        End Get
    End Property

    ''' <summary>
    ''' Suppliers only deduct Skonto, never a write-off.
    ''' </summary>
    Public Shared ReadOnly Property UmsatzLieferanten() As Double
        Get
            'Umsatz in EUR inkl. Soll / Haben-Kennzeichen: Spalte 14
            'https://www.mein-datev.de/start-datev/buchen-so-einfach-wie-nie-zuvor/

            Dim dblUmsatz As Double = 0
            Dim blnWithSkonto As Boolean = False

            If BuchungsStapelLieferanten.Buchungsart = "Zahlung" Then
                blnWithSkonto = MitSkontoLieferanten
                If blnWithSkonto Then
                    dblUmsatz = BuchungsStapelLieferanten.Betrag - SkontoBetragLieferanten
                Else
                    dblUmsatz = BuchungsStapelLieferanten.Betrag
                End If
            Else
                dblUmsatz = BuchungsStapelLieferanten.Betrag
            End If

            ' The sign is dropped, so a Betrag of -100 without discount returns 100. The direction
            ' of the booking is therefore not carried by this value.
            Return Math.Abs(dblUmsatz)
        End Get
    End Property

#End Region

#Region "Felder zu Konto und Gegenkonto"

    ''' <summary>
    ''' Plain shared store set by the caller for the current booking. It starts as an empty string.
    ''' </summary>
    Private Shared _Konto As String = ""
    Public Shared Property Konto() As String
        Get
            Return _Konto
        End Get
        Set(Wert As String)
            _Konto = Wert
        End Set
    End Property

    Private Shared _GegenKonto As String = ""
    Public Shared Property Gegenkonto() As String
        Get
            Return _GegenKonto
        End Get
        Set(Wert As String)
            _GegenKonto = Wert
        End Set
    End Property

#End Region

#Region "Felder zu Buchungstext und Kostenstelle"

    ''' <summary>
    ''' The kind is matched case-insensitively through ToUpper, so "kundenname" works. Unknown kinds
    ''' return an empty string. A Nothing kind throws on ToUpper.
    ''' </summary>
    Public Shared ReadOnly Property BuchungstextKunden(pstrBuchungstextArt As String) As String
        Get
            Dim strBuchungsText As String = ""
            Select Case pstrBuchungstextArt.ToUpper()
                Case "SUCHBEGRIFF"
                    strBuchungsText = _RepPrjSuchbegriff

                Case "PROJEKTBEZEICHNUNG"
                    strBuchungsText = _RepPrjBezeichnung

                Case "KUNDENNAME"
                    strBuchungsText = BuchungsStapelKunden.KundenName

            End Select
            Return strBuchungsText
        End Get
    End Property

    ''' <summary>
    ''' Returned for the kind "SUCHBEGRIFF"; starts empty and is set by the caller.
    ''' </summary>
    Private Shared _RepPrjSuchbegriff As String = ""
    Public Shared Property RepPrjSuchbegriff() As String
        Get
            Return _RepPrjSuchbegriff
        End Get
        Set(Wert As String)
            _RepPrjSuchbegriff = Wert
        End Set
    End Property

    ''' <summary>
    ''' Has no initializer, so BuchungstextKunden returns Nothing for "PROJEKTBEZEICHNUNG" until
    ''' this has been assigned once.
    ''' </summary>
    Private Shared _RepPrjBezeichnung As String
    Public Shared Property RepPrjBezeichnung() As String
        Get
            Return _RepPrjBezeichnung
        End Get
        Set(Wert As String)
            'max. 255 Zeichen kopieren
            Dim strWert As String = Left(Wert, RepPrjBezeichnungMaxLen)

            If String.Equals(strWert, _RepPrjBezeichnung) = False Then
                _RepPrjBezeichnung = strWert
            End If
        End Set
    End Property
    Public Const RepPrjBezeichnungMaxLen As Integer = 255

    ''' <summary>
    ''' Supplier text lookup with the same case-insensitive matching. Only the two listed kinds
    ''' produce text; every other kind yields an empty string.
    ''' </summary>
    Public Shared ReadOnly Property BuchungstextLieferanten(pstrBuchungstextArt As String) As String
        Get
            Dim strBuchungsText As String = ""
            Select Case pstrBuchungstextArt.ToUpper()
                Case "LIEFERANTENNAME"
                    strBuchungsText = BuchungsStapelLieferanten.LieferantName

                Case "BEZEICHNUNG RECHNUNG"
                    strBuchungsText = BuchungsStapelLieferanten.Bemerkung

            End Select
            Return strBuchungsText
        End Get
    End Property

    ''' <summary>
    ''' Chooses the first cost centre by a case-insensitive kind. Unknown kinds give an empty
    ''' string, and the Projektart and WartungsPrjNr kinds give Nothing until those values are set.
    ''' </summary>
    Public Shared ReadOnly Property Kostenstelle1Kunden(pstrKostenStellenArt As String) As String
        Get
            Dim strKostenstelle1 As String = ""
            Select Case pstrKostenStellenArt.ToUpper()
                Case "PROJEKTNR"
                    ' Drops the first character of ProjektNr, so "A123" becomes "123". An empty
                    ' ProjektNr makes Substring(1) throw.
                    strKostenstelle1 = BuchungsStapelKunden.ProjektNr.Substring(1)
                Case "BAUSTELLE"
                    strKostenstelle1 = _BNr
                Case "PROJEKTART"
                    strKostenstelle1 = _Projektart
                Case "WARTUNGSPROJEKTNR"
                    strKostenstelle1 = _WartungsPrjNr
            End Select

            Return strKostenstelle1
        End Get
    End Property

    ''' <summary>
    ''' The second cost centre knows only two kinds. WartungsPrjNr is the one value that can fill
    ''' either cost-centre slot.
    ''' </summary>
    Public Shared ReadOnly Property Kostenstelle2Kunden(pstrKostenStellenArt As String) As String
        Get
            Dim strKostenstelle2 As String = ""
            Select Case pstrKostenStellenArt.ToUpper()
                Case "SACHBEARBEITER"
                    strKostenstelle2 = _Sachbearbeiter
                Case "WARTUNGSPROJEKTNR"
                    'Der 2. Kostenstellen Eintrag könnte die WartungsProjektNr beinhalten
                    strKostenstelle2 = _WartungsPrjNr
            End Select

            Return strKostenstelle2
        End Get
    End Property

    ''' <summary>
    ''' Plain shared store for the current booking, starting empty and never truncated.
    ''' </summary>
    Private Shared _Buchungsschlüssel As String = ""
    Public Shared Property Buchungsschlüssel() As String
        Get
            Return _Buchungsschlüssel
        End Get
        Set(Wert As String)
            _Buchungsschlüssel = Wert
        End Set
    End Property

    Private Shared _Buchungstyp As String = ""
    Public Shared Property Buchungstyp() As String
        Get
            Return _Buchungstyp
        End Get
        Set(Wert As String)
            _Buchungstyp = Wert
            ' The full value is stored first and then cut to BuchungstypMaxLen, so "ABC" ends up
            ' as "AB" and one- or two-character values stay as given.
            Dim strBuchungsTyp As String
            strBuchungsTyp = Left(Wert, BuchungstypMaxLen)

            If String.Equals(strBuchungsTyp, _Buchungstyp) = False Then
                _Buchungstyp = strBuchungsTyp
            End If
        End Set
    End Property
    Public Const BuchungstypMaxLen As Integer = 2

    ''' <summary>
    ''' Returned by Kostenstelle1Kunden for the kind "PROJEKTART". It is limited to ProjektartMaxLen
    ''' characters.
    ''' </summary>
    Private Shared _Projektart As String
    Public Shared Property Projektart() As String
        Get
            Return _Projektart
        End Get
        Set(Wert As String)
            Dim strWert As String
            strWert = Left(Wert, ProjektartMaxLen)

            If String.Equals(strWert, _Projektart) = False Then
                _Projektart = strWert
            End If
        End Set
    End Property
    Public Const ProjektartMaxLen As Integer = 255

    ''' <summary>
    ''' Returned by Kostenstelle2Kunden for the kind "SACHBEARBEITER". It is limited to 50
    ''' characters.
    ''' </summary>
    Private Shared _Sachbearbeiter As String
    Public Shared Property Sachbearbeiter() As String
        Get
            Return _Sachbearbeiter
        End Get
        Set(Wert As String)
            Dim strWert As String
            strWert = Left(Wert, SachbearbeiterMaxLen)

            If String.Equals(strWert, _Sachbearbeiter) = False Then
                _Sachbearbeiter = strWert
            End If
        End Set
    End Property
    Public Const SachbearbeiterMaxLen As Integer = 50

    ''' <summary>
    ''' Plain shared integer with no range check. It defaults to 0 until set.
    ''' </summary>
    Private Shared _UStSchluessel As Integer
    Public Shared Property UStSchluessel() As Integer
        Get
            Return _UStSchluessel
        End Get
        Set(Wert As Integer)
            _UStSchluessel = Wert
        End Set
    End Property

    ''' <summary>
    ''' Shared by Kostenstelle1Kunden and Kostenstelle2Kunden, so one assignment affects both. Input
    ''' longer than WartungsPrjNrMaxLen is cut, so a ten-character value keeps its first 8
    ''' characters.
    ''' </summary>
    Private Shared _WartungsPrjNr As String
    Public Shared Property WartungsPrjNr() As String
        Get
            Return _WartungsPrjNr
        End Get
        Set(Wert As String)
            'max. 8 Zeichen kopieren
            Dim strWert As String
            strWert = Left(Wert, WartungsPrjNrMaxLen)

            If String.Equals(strWert, _WartungsPrjNr) = False Then
                _WartungsPrjNr = strWert
            End If
        End Set
    End Property
    Public Const WartungsPrjNrMaxLen As Integer = 8

#End Region

#Region "Methode DateiName aus Kunden- und Rechnungsnummer"

    ''' <summary>
    ''' Returns only the file name, without its folder, of the first file in the folder of
    ''' AppSettings.DateiPfad whose name has "RNr" plus the invoice number and also contains the
    ''' project number. It returns an empty string when the folder does not exist or nothing
    ''' matches.
    ''' </summary>
    Public Shared ReadOnly Property GetDateiNameBelegKunde(pstrPrjNr As String, pstrRechNr As String) As String
        Get
            Dim strDateiNameBeleg As String = ""
            Dim strPfad As String = IO.Path.GetDirectoryName(AppSettings.DateiPfad).ToString()

            If IO.Directory.Exists(strPfad) Then
                ' Both numbers get the same character replacement before matching, so a number
                ' such as "12/34" is searched as "12_34".
                pstrRechNr = UnerlaubteZeichenKonvertieren(pstrRechNr, "_")
                pstrPrjNr = UnerlaubteZeichenKonvertieren(pstrPrjNr, "_")

                Dim pdfFiles = IO.Directory.EnumerateFiles(strPfad, "*.pdf")
                Dim xmlFiles = IO.Directory.EnumerateFiles(strPfad, "*.xml")
                ' All PDF files are enumerated before any XML file, so a PDF match is returned
                ' first when both kinds exist for the same numbers.
                Dim allFiles = pdfFiles.Concat(xmlFiles)
                For Each filename In allFiles
                    ' Only the file name is tested, not the folder. The invoice number must not be
                    ' followed by a further digit, so "RNr12" is not found inside "RNr123".
                    If EnthaeltNummer(IO.Path.GetFileName(filename), "RNr" & pstrRechNr) And IO.Path.GetFileName(filename).Contains(pstrPrjNr) Then
                        ' Exit For stops at the first hit, so later files with the same numbers
                        ' are never considered.
                        strDateiNameBeleg = New IO.FileInfo(filename).Name.ToString
                        Exit For
                    End If
                Next
            End If
            Return strDateiNameBeleg
        End Get
    End Property

    ''' <summary>
    ''' Supplier lookup with the same folder, order and return rules. Here the name must contain
    ''' "LiefNr" directly followed by the supplier number.
    ''' </summary>
    Public Shared ReadOnly Property GetDateiNameBelegLieferant(pstrLieferantNr As String, pstrRechNr As String) As String
        Get
            Dim strDateiNameBeleg As String = ""
            Dim strPfad As String = IO.Path.GetDirectoryName(AppSettings.DateiPfad).ToString()

            If IO.Directory.Exists(strPfad) Then
                pstrRechNr = UnerlaubteZeichenKonvertieren(pstrRechNr, "_")
                pstrLieferantNr = UnerlaubteZeichenKonvertieren(pstrLieferantNr, "_")

                Dim pdfFiles = IO.Directory.EnumerateFiles(strPfad, "*.pdf")
                Dim xmlFiles = IO.Directory.EnumerateFiles(strPfad, "*.xml")
                Dim allFiles = pdfFiles.Concat(xmlFiles)
                For Each filename In allFiles
                    ' The invoice number is tested on the file name alone, while the "LiefNr" test
                    ' uses the full path string produced by the enumeration.
                    If EnthaeltNummer(IO.Path.GetFileName(filename), "RNr" & pstrRechNr) And filename.Contains("LiefNr" & pstrLieferantNr) Then
                        strDateiNameBeleg = New IO.FileInfo(filename).Name.ToString
                        Exit For
                    End If
                Next
            End If

            Return strDateiNameBeleg
        End Get
    End Property

    ''' <summary>
    ''' True if pstrTeil occurs in pstrName and is not directly followed by a digit.
    ''' </summary>
    Private Shared Function EnthaeltNummer(pstrName As String, pstrTeil As String) As Boolean
        ' Ordinal search, so case and culture rules play no part in the comparison.
        Dim intPos As Integer = pstrName.IndexOf(pstrTeil, StringComparison.Ordinal)
        While intPos >= 0
            Dim intEnde As Integer = intPos + pstrTeil.Length
            ' Example: for the name "RNr123_RNr12.pdf" and the part "RNr12", the first hit at 0 is
            ' followed by the digit '3' and is skipped. The next hit at 7 is followed by '.' and
            ' returns True. A hit at the very end of the name also counts.
            If intEnde >= pstrName.Length OrElse Not Char.IsDigit(pstrName(intEnde)) Then Return True
            ' The search restarts one character after the last hit instead of after its end, so
            ' overlapping occurrences are checked as well.
            intPos = pstrName.IndexOf(pstrTeil, intPos + 1, StringComparison.Ordinal)
        End While
        Return False
    End Function

    ''' <summary>
    ''' An empty replacement falls back to "_", so the listed characters are always replaced and
    ''' never simply removed.
    ''' </summary>
    Private Shared Function UnerlaubteZeichenKonvertieren(pstrSearchText As String, pstrReplaceChar As String) As String
        Dim strSource As String = pstrSearchText
        'Nicht erlaubte Zeichen nach DATEV ASCII ersetzen
        If Len(pstrReplaceChar) = 0 Then pstrReplaceChar = "_"
        ' Fifteen characters are each replaced by the replacement text: ~ " # % & * : < > ? / \ {
        ' | }. For example, "A/B:C" becomes "A_B_C".
        Return strSource.Replace("~", pstrReplaceChar).Replace(Chr(34), pstrReplaceChar).Replace("#", pstrReplaceChar).Replace("%", pstrReplaceChar).Replace("&", pstrReplaceChar).Replace("*", pstrReplaceChar).Replace(":", pstrReplaceChar).Replace("<", pstrReplaceChar).Replace(">", pstrReplaceChar).Replace("?", pstrReplaceChar).Replace("/", pstrReplaceChar).Replace("\", pstrReplaceChar).Replace("{", pstrReplaceChar).Replace("|", pstrReplaceChar).Replace("}", pstrReplaceChar)
    End Function

#End Region

End Class
End Namespace
