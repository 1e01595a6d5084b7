' Converts bookings in both directions between the application's database and a flat booking-batch
' table. For export, AusDBLesen picks the customer or supplier reader. Each reader loads the
' bookings for the configured number and date range and resolves their accounts. For every booking
' it first loads the inherited BuchungsStapelZusatz with the booking, Konto and Gegenkonto, then
' calls a TabellenZeileErzeugen method that reads this shared state into one dictionary row of
' Tabelle. Row keys match the Feldname values from GetFeldBeschreibungen. InDBSchreiben reads rows
' with the same keys back as supplier bookings, registers their receipt files and inserts them.
Imports Common.VB.Classes
Imports Common.VB.Data.Entities
Imports Common.VB.Data.Repositories

Namespace Classes
''' <summary>
''' All options are fixed when the object is constructed and the properties only expose them, so a
''' different option set needs a new instance.
''' </summary>
Public Class PelsariaTabelleBuchungsstapel
    Inherits PelsariaTabelleBase

    Private _AusgabeBemerkung As Boolean
    Private _BeiSchlussRechNurRestbetrag As Boolean
    Private _BezeichnungBuchungsstapel As String
    ''' <summary>
    ''' Text handed to BuchungstextKunden for each customer row; supplier rows take their text from
    ''' the booking's Bemerkung instead.
    ''' </summary>
    Private _Buchungstext As String
    Private _BuchungstypUebergabe As Boolean
    ''' <summary>
    ''' Database access from the caller; every repository built in this class and the direct project
    ''' and repair queries run on it.
    ''' </summary>
    Private _DA As DataAccess
    ''' <summary>
    ''' Kept as text and passed unchanged to the repository range queries, while HeaderErzeugen
    ''' parses it strictly as yyyyMMdd and throws a FormatException on any other layout.
    ''' </summary>
    Private _Datum_bis As String
    Private _Datum_von As String
    ''' <summary>
    ''' Written both to the header and to every customer row, as 1 or 0.
    ''' </summary>
    Private _Festschreibung As Boolean
    ''' <summary>
    ''' Supplier export only: a non-zero Gegenkonto from the supplier's FIBU record is used as
    ''' partner account instead of the supplier number.
    ''' </summary>
    Private _GegenkontoStattLiefeNr As Boolean
    ''' <summary>
    ''' Passed together with the payment flag to GetListByRange, so the repository decides which
    ''' booking types are included.
    ''' </summary>
    Private _GutschriftExportieren As Boolean
    ''' <summary>
    ''' Default cost centres handed to the Kostenstelle functions of the shared state, whose return
    ''' value becomes the column value of each customer row.
    ''' </summary>
    Private _Kostenstelle1 As String
    Private _Kostenstelle2 As String
    Private _Kreditoren As Boolean
    ''' <summary>
    ''' Lower and upper bounds of the number range, passed unchanged to GetListByRange for both
    ''' customers and suppliers, together with the dates.
    ''' </summary>
    Private _KundenNrBis As String
    ''' <summary>
    ''' When set, customer or supplier numbers used as accounts are cut to their last seven
    ''' characters, the account length announced in the header.
    ''' </summary>
    Private _KundenNrNachSachkonto As Boolean
    ''' <summary>
    ''' When set, 1000000 is added to a numeric customer number used as account, for example 4711
    ''' becomes 1004711.
    ''' </summary>
    Private _KundenNrSachkontoAuffuellen As Boolean
    Private _KundenNrVon As String
    ''' <summary>
    ''' Instance option that adds a receipt link to customer rows; moving and registering files
    ''' depends on AppSettings.MitBelegen instead.
    ''' </summary>
    Private _MitBelegen As Boolean
    ''' <summary>
    ''' The swap flags exchange which side of a row receives which account: bank and partner for
    ''' payments, revenue and partner for invoices and credit notes.
    ''' </summary>
    Private _RechGutKontoGegenkontoTauschen As Boolean
    ''' <summary>
    ''' Fallback bank account whenever a booking's bank abbreviation has no match or its match holds
    ''' an empty or "0" account.
    ''' </summary>
    Private _StandardBankKonto As String
    Private _WKZ As String
    Private _ZahlungExportieren As Boolean
    Private _ZahlungKontoGegenkontoTauschen As Boolean

    Public ReadOnly Property AusgabeBemerkung As Boolean
        Get
            Return _AusgabeBemerkung
        End Get
    End Property

    Public ReadOnly Property BeiSchlussRechnungNurRestbetrag As Boolean
        Get
            Return _BeiSchlussRechNurRestbetrag
        End Get
    End Property

    Public ReadOnly Property BezeichnungBuchungsstapel As String
        Get
            Return _BezeichnungBuchungsstapel
        End Get
    End Property

    Public ReadOnly Property Buchungstext As String
        Get
            Return _Buchungstext
        End Get
    End Property

    Public ReadOnly Property BuchungstypUebergabe As Boolean
        Get
            Return _BuchungstypUebergabe
        End Get
    End Property

    Public ReadOnly Property DA As DataAccess
        Get
            Return _DA
        End Get
    End Property

    Public ReadOnly Property Datum_bis As String
        Get
            Return _Datum_bis
        End Get
    End Property

    Public ReadOnly Property Datum_von As String
        Get
            Return _Datum_von
        End Get
    End Property

    Public ReadOnly Property Festschreibung As Boolean
        Get
            Return _Festschreibung
        End Get
    End Property

    Public ReadOnly Property GegenkontoStattLieferantenNr As Boolean
        Get
            Return _GegenkontoStattLiefeNr
        End Get
    End Property

    Public ReadOnly Property GutschriftExportieren As Boolean
        Get
            Return _GutschriftExportieren
        End Get
    End Property

    Public ReadOnly Property Kostenstelle1 As String
        Get
            Return _Kostenstelle1
        End Get
    End Property

    Public ReadOnly Property Kostenstelle2 As String
        Get
            Return _Kostenstelle2
        End Get
    End Property

    Public ReadOnly Property Kreditoren As Boolean
        Get
            Return _Kreditoren
        End Get
    End Property

    Public ReadOnly Property KundenNrBis As String
        Get
            Return _KundenNrBis
        End Get
    End Property

    Private ReadOnly Property KundenNrNachSachkonto As Boolean
        Get
            Return _KundenNrNachSachkonto
        End Get
    End Property

    Private ReadOnly Property KundenNrSachKontoAuffuellen As Boolean
        Get
            Return _KundenNrSachkontoAuffuellen
        End Get
    End Property

    Public ReadOnly Property KundenNrVon As String
        Get
            Return _KundenNrVon
        End Get
    End Property

    Public ReadOnly Property MitBelegen As Boolean
        Get
            Return _MitBelegen
        End Get
    End Property

    Public ReadOnly Property RechGutschriftKontoGegenkontoTauschen As Boolean
        Get
            Return _RechGutKontoGegenkontoTauschen
        End Get
    End Property

    Public ReadOnly Property StandardBankKonto As String
        Get
            Return _StandardBankKonto
        End Get
    End Property

    Public ReadOnly Property WKZ As String
        Get
            Return _WKZ
        End Get
    End Property

    Public ReadOnly Property ZahlungExportieren As Boolean
        Get
            Return _ZahlungExportieren
        End Get
    End Property

    Public ReadOnly Property ZahlungKontoGegenkontoTauschen As Boolean
        Get
            Return _ZahlungKontoGegenkontoTauschen
        End Get
    End Property


#Region "Funktionen"

    ''' <summary>
    ''' Only stores the options; nothing is read from the database here. The base is given the
    ''' Buchungsstapel data category. DatumsFormat is fixed to dd.MM.yyyy, which is the layout used
    ''' to write Belegdatum in exported rows and the layout InDBSchreiben expects when parsing it
    ''' back.
    ''' </summary>
    Public Sub New(ByVal pDA As DataAccess,
                   ByVal pbolKreditoren As Boolean,
                   ByVal pblnKundenNrNachSachkonto As Boolean,
                   ByVal pstrKundenNrVon As String,
                   ByVal pstrKundenNrBis As String,
                   ByVal pstrDatumVon As String,
                   ByVal pstrDatumBis As String,
                   ByVal pstrBezBuchungsstapel As String,
                   ByVal pstrKostenstelle1 As String,
                   ByVal pstrKostenstelle2 As String,
                   ByVal pstrBuchungstext As String,
                   ByVal pblnZahlungExportieren As Boolean,
                   ByVal pblnGutschriftExportieren As Boolean,
                   ByVal pblnZahlungKontoGegenKontoTauschen As Boolean,
                   ByVal pblnRechGutGegenKontoTauschen As Boolean,
                   ByVal pblnBeiSchlussRechnungNurRestbetrag As Boolean,
                   ByVal pblnGegenKontoStattLieferantNr As Boolean,
                   ByVal pstrStandardBankKonto As String,
                   ByVal pblnKundenNrSachkontoAuffuellen As Boolean,
                   ByVal pblnBuchungstypUebergabe As Boolean,
                   ByVal pblnMitBelegen As Boolean,
                   ByVal pblnFestschreibung As Boolean)
        MyBase.New(EnumDATEVDatenkategorie.Buchungsstapel)

        _DA = pDA
        _Kreditoren = pbolKreditoren
        _KundenNrNachSachkonto = pblnKundenNrNachSachkonto
        _KundenNrSachkontoAuffuellen = pblnKundenNrSachkontoAuffuellen
        DatumsFormat = "dd.MM.yyyy"
        TausenderPunkt = "."
        _KundenNrVon = pstrKundenNrVon
        _KundenNrBis = pstrKundenNrBis
        _Datum_von = pstrDatumVon
        _Datum_bis = pstrDatumBis
        _BezeichnungBuchungsstapel = pstrBezBuchungsstapel
        _Kostenstelle1 = pstrKostenstelle1
        _Kostenstelle2 = pstrKostenstelle2
        _Buchungstext = pstrBuchungstext
        _ZahlungExportieren = pblnZahlungExportieren
        _GutschriftExportieren = pblnGutschriftExportieren
        _ZahlungKontoGegenkontoTauschen = pblnZahlungKontoGegenKontoTauschen
        _RechGutKontoGegenkontoTauschen = pblnRechGutGegenKontoTauschen
        _BeiSchlussRechNurRestbetrag = pblnBeiSchlussRechnungNurRestbetrag
        _GegenkontoStattLiefeNr = pblnGegenKontoStattLieferantNr
        _StandardBankKonto = pstrStandardBankKonto
        _BuchungstypUebergabe = pblnBuchungstypUebergabe
        _MitBelegen = pblnMitBelegen
        _Festschreibung = pblnFestschreibung

    End Sub

    ''' <summary>
    ''' Chooses the supplier reader when Kreditoren is set and the customer reader otherwise. The
    ''' initial value of Result is always replaced. The readers handle errors differently: the
    ''' customer reader returns exceptions raised inside its Try block within the result, while the
    ''' supplier reader lets every exception reach the caller.
    ''' </summary>
    Protected Overrides Function AusDBLesen() As AlvaRiaResult

        Dim Result As AlvaRiaResult = New AlvaRiaResult(Nothing, AlvaRiaResult.enumTypeOfError.Info)

        If Kreditoren Then
            Result = AusDBLesenLieferanten()
        Else
            Result = AusDBLesenKunden()
        End If

        Return Result

    End Function

    ''' <summary>
    ''' Works in two passes. The first pass builds a BuchungenLieferanten object for every imported
    ''' row and validates the account numbers, throwing before anything is written. The second pass
    ''' adds supplier address data, skips bookings that already exist, registers the receipt file
    ''' and inserts. An exception in the second pass stops the loop, and rows inserted before it
    ''' stay stored.
    ''' </summary>
    Protected Overrides Sub InDBSchreiben(plstImportBuchungen As System.Collections.Generic.List(Of System.Collections.Generic.Dictionary(Of String, Object)))

        Dim strErrorString As String = ""
        Dim lstBuchungenOut As New List(Of BuchungenLieferanten)

        ' Two progress steps are reserved per row, matching the two increments around the file
        ' handling and the insert in the second pass.
        AlvaRiaModel.Progress.StepsCount += plstImportBuchungen.Count * 2

        Dim lstLieferantenNummern As New List(Of String)

        ' we need the repository to get the buchungsnummer
        Dim repFibu As New BuchungenLieferantenRepository(DA)
        ' Booking numbers are assigned here as the highest stored number plus one and counted up
        ' per row. For example, a highest number of 120 and three rows give 121, 122 and 123. A
        ' row later skipped as a duplicate still consumes its number.
        Dim intBuchungsNr As Integer = repFibu.GetHighestBuchungsNr + 1

        For Each item As Dictionary(Of String, Object) In plstImportBuchungen

            ' Bemerkung starts empty; TabellenZeileErzeugenLieferanten later exports it as the
            ' row's Buchungstext.
            Dim _tmpBuchung As New BuchungenLieferanten()
            _tmpBuchung.Bemerkung = ""
            ' Values are read by column name, so the keys must equal the Feldname entries from
            ' GetFeldBeschreibungen; a missing key throws KeyNotFoundException and aborts the
            ' import before any insert.
            _tmpBuchung.Betrag = item("Bruttobetrag")
            ' Belegdatum must match DatumsFormat exactly, because ParseExact with the invariant
            ' culture throws a FormatException on any other layout.
            _tmpBuchung.Datum = DateTime.ParseExact(item("Belegdatum").ToString, DatumsFormat, Globalization.CultureInfo.InvariantCulture)
            _tmpBuchung.MWST = item("Steuersatz")
            _tmpBuchung.RechnungsNr = item("Belegnummer")

            Dim strSollKontoNr As String
            Dim strHabenKontoNr As String

            ' items present up to 6 or  10 digits
            strSollKontoNr = item("Sollkontonummer")
            strHabenKontoNr = item("Habenkontonummer")

            ' bring all numbers to 7 digits
            strSollKontoNr = strSollKontoNr.PadLeft(7, "0")
            strHabenKontoNr = strHabenKontoNr.PadLeft(7, "0")

            ' check whether Soll or Haben is the Lieferantennummer
            If lstLieferantenNummern.Contains(strSollKontoNr) OrElse checkIfNumberIsLieferantenNr(strSollKontoNr) Then
                _tmpBuchung.LieferantNr = strSollKontoNr
                If Not lstLieferantenNummern.Contains(strSollKontoNr) Then lstLieferantenNummern.Add(strSollKontoNr)

                ' Invoices are stored with the opposite sign of the imported gross amount, for
                ' example 119 becomes -119; payments and credit notes keep the sign.
                _tmpBuchung.Betrag = _tmpBuchung.Betrag * -1

                _tmpBuchung.Buchungsart = "Rechnung"
                _tmpBuchung.BuchungsNrBezug = 0
            ElseIf Not checkIfNumberIsLieferantenNr(strHabenKontoNr) Then
                Dim e As New ArgumentException($"Weder {strSollKontoNr} noch {strHabenKontoNr} konnte als Kundennummer erkannt werden. Der Import wird abgebrochen")
                Throw e
            Else
                _tmpBuchung.LieferantNr = strHabenKontoNr
                lstLieferantenNummern.Add(strHabenKontoNr)

                ' A supplier on the Haben side means a payment, or a credit note when the document
                ' number starts with G. StartsWith is case-sensitive, so only an upper-case G
                ' counts.
                If _tmpBuchung.RechnungsNr.StartsWith("G") Then
                    _tmpBuchung.Buchungsart = "Gutschrift"
                Else
                    _tmpBuchung.Buchungsart = "Zahlung"
                End If

                ' BuchungsNrBezug ermitteln
                Dim ListExistierendeBuchung As List(Of BuchungenLieferanten) = repFibu.GetByRechnungsNr(_tmpBuchung.RechnungsNr, strErrorString)

                If ListExistierendeBuchung.Count > 0 Then
                    _tmpBuchung.BuchungsNrBezug = ListExistierendeBuchung.First.BuchungsNr
                End If

            End If

            ' Zahlungsziel splitten
            Dim strZahlungsziel = item("Zahlungsziel").ToString

            ' Zahlungsziel is split by position into due days, discount days and discount rate. A
            ' ten-character value is treated exactly like a six-character one, using only its
            ' first six characters. Example: 301420 gives Fälligkeit 30, SkontoZeit 14 and Skonto
            ' from the text 2,0. This is the inverse of how the row builders assemble the column.
            Select Case strZahlungsziel.Count
                Case 6
                    _tmpBuchung.Fälligkeit = strZahlungsziel.Substring(0, 2)
                    _tmpBuchung.SkontoZeit = strZahlungsziel.Substring(2, 2)
                    _tmpBuchung.Skonto = strZahlungsziel.Substring(4, 2).Insert(1, ",")
                Case 10
                    _tmpBuchung.Fälligkeit = strZahlungsziel.Substring(0, 2)
                    _tmpBuchung.SkontoZeit = strZahlungsziel.Substring(2, 2)
                    _tmpBuchung.Skonto = strZahlungsziel.Substring(4, 2).Insert(1, ",")
            End Select

            ' set additional values
            _tmpBuchung.BuchungsNr = intBuchungsNr
            _tmpBuchung.ProjektNr = ""
            ' Any other length, including an empty value, sets discount and discount days to zero,
            ' and Fälligkeit is left untouched.
            If strZahlungsziel.Count <> 6 AndAlso strZahlungsziel.Count <> 10 Then
                _tmpBuchung.Skonto = 0
                _tmpBuchung.SkontoZeit = 0
            End If
            ' These fields have no source column in the import row and receive fixed empty or zero
            ' values.
            _tmpBuchung.Datevkonto = 0
            _tmpBuchung.Datevkonto2 = ""
            _tmpBuchung.DatevSkontoKonto = 0
            _tmpBuchung.DatevSkontoKonto2 = ""
            _tmpBuchung.MandatDatum = Nothing
            _tmpBuchung.MandatID = ""

            _tmpBuchung.ZahlungsArt = ""
            ' DMS-ID holds the receipt file name relative to the import folder;
            ' CopyFileToCorrectLocation later replaces it with the archive path.
            _tmpBuchung.Dokument = item("DMS-ID")

            lstBuchungenOut.Add(_tmpBuchung)

            intBuchungsNr += 1

        Next


        ' get the lieferanten name, we need it later to add to the objekt
        Dim repAdresse As New AdresseRepository(DA, EnumAdressgruppe.Lieferant)
        ' Addresses and FIBU records are fetched in one query each for all numbers collected in
        ' the first pass, not once per booking.
        Dim repFIBULieferanten As New FIBURepository(DA, EnumAdressgruppe.Lieferant)

        Dim lstAdressen As List(Of Adresse) = repAdresse.GetListByKundenNrList(lstLieferantenNummern, strErrorString)
        If Not String.IsNullOrEmpty(strErrorString) Then
            Throw New Exception("Fehler beim Lesen der Lieferantendaten aus der Datenbank" & " - " & strErrorString)
        End If
        Dim lstFIBUs As List(Of FIBU) = repFIBULieferanten.GetListByKundenNrList(lstLieferantenNummern, strErrorString)

        If Not String.IsNullOrEmpty(strErrorString) Then
            Throw New Exception("Fehler beim Lesen der Lieferantendaten aus der Datenbank" & " - " & strErrorString)
        End If

        ' open dictionary to work with adress data
        Dim dicAdressDaten As Dictionary(Of String, List(Of Adresse))
        ' Grouping by KundenNr tolerates several addresses with the same number, which a direct
        ' ToDictionary would reject with a duplicate-key exception; the first address of each
        ' group is used below.
        dicAdressDaten = lstAdressen.GroupBy(Function(adresse) adresse.KundenNr).ToDictionary(Function(adresse) adresse.Key, Function(Adresse) Adresse.ToList)

        ' go through buchungen to add data from adresse
        For Each buchung As BuchungenLieferanten In lstBuchungenOut

            ' The lookup uses the exact string, so address numbers must have the same padded
            ' seven-digit form as LieferantNr. Bookings without an address are inserted without
            ' name and location.
            If dicAdressDaten.Keys.Contains(buchung.LieferantNr) Then
                If dicAdressDaten(buchung.LieferantNr).Count > 0 Then
                    Dim tmpLieferantenAdresse As Adresse = dicAdressDaten(buchung.LieferantNr).First
                    buchung.LieferantName = tmpLieferantenAdresse.Name1
                    buchung.LieferantNKZ = tmpLieferantenAdresse.NKZ
                    buchung.LieferantOrt = tmpLieferantenAdresse.Ort
                    buchung.LieferantPLZ = tmpLieferantenAdresse.PLZ
                    buchung.LieferantStraße = tmpLieferantenAdresse.Straße
                End If

            End If

            ' The file is handled before Insert so the stored record already carries the archive
            ' path and the DMS GUID. A booking found as duplicate is skipped completely, including
            ' its file.
            If Not CheckForDoubleBuchung(buchung) Then
                CopyFileToCorrectLocation(buchung)
                AlvaRiaModel.Progress.CurrentStep += 1
                repFibu.Insert(buchung, strErrorString)
                AlvaRiaModel.Progress.CurrentStep += 1

                ' Insert reports failure through strErrorString rather than an exception; any
                ' non-empty text stops the remaining rows.
                If Not strErrorString.Equals("") Then
                    Throw New Exception("Fehler beim Import der Buchung in die Datenbank")
                End If
            End If


        Next

    End Sub

    ''' <summary>
    ''' Two lookups in order: first a supplier address whose KundenNr equals the number, then a
    ''' supplier FIBU record whose Gegenkonto equals it. Only a returned object counts, and text in
    ''' strErrorString does not change the result. Each call builds new repositories and queries the
    ''' database, which is why InDBSchreiben caches recognised numbers.
    ''' </summary>
    Private Function checkIfNumberIsLieferantenNr(ByVal kontonummer As String) As Boolean

        Dim repAdresse As New AdresseRepository(DA, EnumAdressgruppe.Lieferant)
        Dim repFIBU As New FIBURepository(DA, EnumAdressgruppe.Lieferant)

        Dim strErrorString As String = ""
        Dim obj As Adresse = repAdresse.GetByKundenNr(kontonummer, strErrorString)

        If Not IsNothing(obj) Then
            Return True
        End If

        Dim fibuobj As FIBU = repFIBU.GetByGegenkonto(kontonummer, strErrorString)

        If Not IsNothing(fibuobj) Then
            Return True
        End If

        Return False

    End Function

    ''' <summary>
    ''' Does nothing unless receipts are enabled in AppSettings and the booking names a file.
    ''' Otherwise it checks that the file lies inside the import folder and registers it with the
    ''' document management under category I65. It then copies the file into a per-supplier folder
    ''' below Dokumente next to the database and rewrites Dokument and ArchivDMSGUID accordingly.
    ''' </summary>
    Private Sub CopyFileToCorrectLocation(pBuchungOut As BuchungenLieferanten)

        Dim strFileName As String = pBuchungOut.Dokument

        ' copy belegdatei 
        If AppSettings.MitBelegen And Not strFileName.Equals("") Then

            ' copy document from import path to path of the program
            Dim strSourceOrdner As String = AppSettings.OrdnerPfad
            ' The imported name is appended to the folder as given, so it may contain relative
            ' segments; IstDateiImOrdner resolves them before the file is used.
            Dim strSourceDatei As String = $"{strSourceOrdner}{IO.Path.DirectorySeparatorChar}{strFileName}"

            If Not IstDateiImOrdner(strSourceOrdner, strSourceDatei) Then
                Throw New ArgumentException($"Die Belegdatei {strFileName} liegt nicht im Importordner. Der Import wird abgebrochen")
            End If

            ' define export document data
            Dim strBeschreibung As String = "RechnungTest"
            Dim strBezeichnung As String = "Rechnung"

            ' Update Dokuman 
            Dim strGuid = AppSettings.DokuMan.DokumentHinzufuegen(AppSettings.DataAccess.FirmenNr, strSourceDatei, "I65", pBuchungOut.RechnungsNr,
                                                              strBeschreibung, strBezeichnung, "", "", pBuchungOut.LieferantNr,
                                                              "", "", "", "", "", Nothing, "", "", "", "", "")

            ' DokumentHinzufuegen signals failure through LastError rather than an exception; any
            ' text there aborts the import.
            If Not AppSettings.DokuMan.LastError.Equals("") Then Throw New Exception("Fehler beim Import ins DMS")

            ' ins DMS kopieren
            Dim strDokuBasePath As String = IO.Path.GetDirectoryName(AppSettings.DataAccess.DatabasePath) & IO.Path.DirectorySeparatorChar & "Dokumente"

            Dim dmsKategorie As Dokumentenmanagement.API.Kategorie
            dmsKategorie = AppSettings.DokuMan.GetKategorie("I65")

            ' Relative target layout below Dokumente: Lieferanten, then the supplier number, the
            ' category's Bezeichnung and the file name. Only this relative part is kept in
            ' Dokument.
            Dim strTargetDatei As String = "Lieferanten" & IO.Path.DirectorySeparatorChar & pBuchungOut.LieferantNr & IO.Path.DirectorySeparatorChar & dmsKategorie.Bezeichnung & IO.Path.DirectorySeparatorChar & IO.Path.GetFileName(strSourceDatei)
            Dim strTargetOrdner As String = strDokuBasePath & IO.Path.DirectorySeparatorChar & strTargetDatei
            ' Overwrite is true, so an existing file with the same name in that folder is
            ' replaced.
            My.Computer.FileSystem.CopyFile(strSourceDatei, strTargetOrdner, True)

            ' change Dokument name to new path in Dokuman
            pBuchungOut.ArchivDMSGUID = strGuid
            ' Dokument now holds the relative archive path, which TabellenZeileErzeugenLieferanten
            ' later splits to obtain the file name.
            pBuchungOut.Dokument = strTargetDatei

        End If

    End Sub

    ''' <summary>
    ''' Both paths go through GetFullPath, so relative segments are resolved before comparing. The
    ''' folder gets exactly one trailing separator, which keeps a sibling such as Import2 from
    ''' matching Import. Example: folder C:\Import and file C:\Import\..\Other\x.pdf resolve to
    ''' C:\Other\x.pdf, and the result is false. An empty folder falls back to the separator alone,
    ''' which GetFullPath turns into a root. The comparison ignores case.
    ''' </summary>
    Private Shared Function IstDateiImOrdner(ByVal pstrOrdner As String, ByVal pstrDatei As String) As Boolean

        Dim strOrdner As String = If(String.IsNullOrEmpty(pstrOrdner), IO.Path.DirectorySeparatorChar.ToString, pstrOrdner)
        Dim strOrdnerVoll As String = IO.Path.GetFullPath(strOrdner).TrimEnd(IO.Path.DirectorySeparatorChar, IO.Path.AltDirectorySeparatorChar) & IO.Path.DirectorySeparatorChar
        Dim strDateiVoll As String = IO.Path.GetFullPath(pstrDatei)

        Return strDateiVoll.StartsWith(strOrdnerVoll, StringComparison.OrdinalIgnoreCase)

    End Function

    ''' <summary>
    ''' True when the repository returns at least one stored supplier booking matching this one;
    ''' which fields count as a match is decided by GetByBuchung.
    ''' </summary>
    Private Function CheckForDoubleBuchung(ByVal buchung As BuchungenLieferanten) As Boolean

        Dim repBuchungen As New BuchungenLieferantenRepository(DA)
        Dim strErrorString As String = ""

        Return repBuchungen.GetByBuchung(buchung, strErrorString).Count > 0

    End Function

    ''' <summary>
    ''' For each customer booking in range it derives, in order, the partner account, the bank
    ''' account, the invoice a payment refers to, project or repair data, tax rate and revenue
    ''' account, booking type and tax key, and then writes one to three rows. All of these travel
    ''' through the shared BuchungsStapelZusatz, so each assignment must come before the
    ''' TabellenZeileErzeugenKunden call that reads it.
    ''' </summary>
    Private Function AusDBLesenKunden() As AlvaRiaResult

        ' Clearing first makes every call rebuild the table instead of appending to rows from an
        ' earlier run.
        Tabelle.Clear()

        ' Read the BuchungenKunden within the given date range
        Dim repBuchungen As New BuchungenKundenRepository(DA)
        Dim strErrorString = ""
        ' This query runs before the Try block, so an exception thrown by the call itself reaches
        ' the caller. An error reported through strErrorString becomes a returned result inside
        ' the block.
        Dim lstBuchungen As List(Of BuchungenKunden) = repBuchungen.GetListByRange(_KundenNrVon, _KundenNrBis, _Datum_von, _Datum_bis, _ZahlungExportieren, _GutschriftExportieren, strErrorString)

        Try

            If Not String.IsNullOrEmpty(strErrorString) Then
                Throw New Exception("Fehler beim Lesen der Buchungsdaten Kunden aus der Datenbank" & " - " & strErrorString)
            End If

            ' Read all opbankverbindungen
            Dim repOPBankverbindungen As New OPBankverbindungenRepository(DA)
            ' Bank, FIBU and tax-rate tables are loaded once and then searched in memory for each
            ' booking.
            Dim lstOpBankverbindungen = repOPBankverbindungen.GetList(strErrorString)

            If Not String.IsNullOrEmpty(strErrorString) Then
                Throw New Exception("Fehler beim Lesen der Bankverbindungsdaten aus der Datenbank" & " - " & strErrorString)
            End If

            ' Read all FIBU data
            Dim repFIBU As New FIBURepository(DA, EnumAdressgruppe.Kunde)
            Dim lstFIBUs As List(Of FIBU) = repFIBU.GetList(strErrorString)

            If Not String.IsNullOrEmpty(strErrorString) Then
                Throw New Exception("Fehler beim Lesen der FIBU-Daten aus der Datenbank" & " - " & strErrorString)
            End If

            ' Lese Daten aus der Firmental -> FirmenMwSt
            Dim repFirmenMWSt As New FirmenMWStRepository(DA)
            Dim lstFirmenMwSt As List(Of FirmenMWSt) = repFirmenMWSt.GetList(strErrorString)

            If Not String.IsNullOrEmpty(strErrorString) Then
                Throw New Exception("Fehler beim Lesen der FirmenMwSt-Daten aus der Datenbank" & " - " & strErrorString)
            End If

            ' define BuchungsStapelZusatz
            BuchungsStapelZusatz.BeiSchlussRechnungNurRest = BeiSchlussRechnungNurRestbetrag

            ' Progress Setzen
            AlvaRiaModel.Progress.StepsCount += lstBuchungen.Count

            ' Each iteration first replaces the booking in the shared state, so everything set
            ' below applies to this booking until the next one.
            For Each objBuchungKunde In lstBuchungen

                ' Set Standard Values
                BuchungsStapelZusatz.BuchungsStapelKunden = objBuchungKunde
                Dim strGegenkonto As String = ""

                ' Lese das zur KundenNr gehörige Datenbank-Gegenkonto heraus
                Dim objFIBUKunde As FIBU = lstFIBUs.FirstOrDefault(Function(f As FIBU) f.KundenNr = objBuchungKunde.KundenNr)
                AlvaRiaModel.Progress.CurrentStep += 1

                If IsNothing(objFIBUKunde) Then
                    strGegenkonto = objBuchungKunde.KundenNr.ToString

                    If KundenNrSachKontoAuffuellen Then
                        If IsNumeric(strGegenkonto) Then
                            ' Add 1000000 to display the customer as CreditorAccount
                            strGegenkonto = CLng(strGegenkonto) + 1000000
                        End If
                    End If

                    If KundenNrNachSachkonto Then
                        strGegenkonto = Right(strGegenkonto, 7)
                    End If
                Else
                    If objFIBUKunde.Gegenkonto <> 0 Then
                        strGegenkonto = objFIBUKunde.Gegenkonto.ToString
                    Else
                        strGegenkonto = objFIBUKunde.KundenNr.ToString

                        If KundenNrSachKontoAuffuellen Then
                            If IsNumeric(strGegenkonto) Then
                                ' Add 1000000 to display the customer as CreditorAccount
                                strGegenkonto = CLng(strGegenkonto) + 1000000
                            End If
                        End If

                        If KundenNrNachSachkonto Then
                            strGegenkonto = Right(strGegenkonto, 7)
                        End If
                    End If
                End If


                ' get the bank account
                Dim strBankKonto As String = ""

                Dim objOPBankverbindungen As OPBankverbindungen = lstOpBankverbindungen.FirstOrDefault(Function(f As OPBankverbindungen) f.Kürzel = objBuchungKunde.Bank)

                If Not IsNothing(objOPBankverbindungen) Then
                    ' The bank's own account is used only when it is neither empty nor "0"; every
                    ' other case, including an unknown bank abbreviation, falls back to
                    ' StandardBankKonto.
                    If Not String.IsNullOrEmpty(objOPBankverbindungen.DATEVKonto) And Not objOPBankverbindungen.DATEVKonto = "0" Then
                        strBankKonto = objOPBankverbindungen.DATEVKonto
                    Else
                        strBankKonto = StandardBankKonto
                    End If
                Else
                    strBankKonto = StandardBankKonto
                End If


                ' Lese das zu Rechnungsnummer gehörige Datenbank-Gegenkonto heraus
                Dim objBuchungenKundeZumGegenkonto As BuchungenKunden = Nothing

                ' Nur bei Zahlung oder Gewährzahlung
                If objBuchungKunde.Buchungsart = "Zahlung" Or objBuchungKunde.Buchungsart = "GewährZahlung" Then
                    Dim lstBuchungenKunden As List(Of BuchungenKunden) = repBuchungen.GetListByRechNrPrjNr(objBuchungKunde.KundenNr, objBuchungKunde.ProjektNr, objBuchungKunde.RechnungsNr, strErrorString)
                    If Not String.IsNullOrEmpty(strErrorString) Then
                        Throw New Exception("Fehler beim Lesen der Buchungsdaten zur Zahlung aus der Datenbank" & " - " & strErrorString)
                    End If
                    objBuchungenKundeZumGegenkonto = lstBuchungenKunden.FirstOrDefault(Function(f As BuchungenKunden) (f.Buchungsart = "Rechnung" Or f.Buchungsart = "Gutschrift") And f.RechnungsNr = objBuchungKunde.RechnungsNr)
                End If

                ' Wenn "nur Restbetrag bei Schlussrechnung" nicht ausgewählt ist, dann erst alle Beträge ermitteln, bevor einzeln weiterverarbeitet
                If Not BeiSchlussRechnungNurRestbetrag = True And (objBuchungKunde.Buchungsart = "Rechnung" Or objBuchungKunde.Buchungsart = "Gutschrift") AndAlso objBuchungKunde.RechnungsKZ = 3 Then
                    ' Lese die Daten aus der DB. 
                    strErrorString = ""
                    Dim lstBuchungenKunden As List(Of BuchungenKunden) = repBuchungen.GetListByRange(_KundenNrVon, _KundenNrBis, "01.01.1900", _Datum_bis, _ZahlungExportieren, _GutschriftExportieren, strErrorString)
                    If Not String.IsNullOrEmpty(strErrorString) Then
                        Throw New Exception("Fehler beim Lesen der Buchungsdaten Kunden aus der Datenbank" & " - " & strErrorString)
                    End If
                    ' Alle BuchungStapelKunden mit gleicher Kundennummer und gleicher Projektnummer herauslesen und in eine Liste mit Beträgen für diese Kombination
                    Dim lstBuchungsStapelKundenMitZahlungen = From b As BuchungenKunden In lstBuchungenKunden Where b.ProjektNr = objBuchungKunde.ProjektNr And b.KundenNr = objBuchungKunde.KundenNr And (b.Buchungsart = "Rechnung" Or b.Buchungsart = "Gutschrift")
                    ' Betrag summieren
                    BuchungsStapelZusatz.GesamtBetragBeiSchlussRechnung = lstBuchungsStapelKundenMitZahlungen.Sum(Function(b) b.Betrag)
                End If

                ' Lese aufgrund der längsten Projektnummer die übergeordneten Projektdaten aus
                If Left(objBuchungKunde.ProjektNr, 1) = "P" Then
                    ' Table names come from DA.GetTableName, and the number is passed as the
                    ' @PrjNr parameter rather than concatenated into the statement.
                    Dim strSqlSelect As String = "Select PrjNr, PrjSuchbegriff, PrjBezeichnung, BNr, ProjektArt, Sachbearbeiter, WartungPrjNr From " & DA.GetTableName("Projek", "Vormaske") & " INNER JOIN " & DA.GetTableName("Projek", "Vormaske2") & " ON " & DA.GetTableName("Projek", "Vormaske") & ".PrjNr = " & DA.GetTableName("Projek", "Vormaske2") & ".PrjNr2  Where PrjNr = @PrjNr"
                    Dim dctSqlParameters As New Dictionary(Of String, Object)
                    dctSqlParameters.Add("PrjNr", objBuchungKunde.ProjektNr.Substring(1))
                    Dim RS As DataSet = DA.DBSelectDS("Projek", strSqlSelect, dctSqlParameters)
                    If RS.Tables(0).Rows.Count > 0 Then
                        With RS.Tables(0).Rows(0)
                            BuchungsStapelZusatz.RepPrjSuchbegriff = DataAccess.CStr(.Item("PrjSuchbegriff"))
                            BuchungsStapelZusatz.RepPrjBezeichnung = DataAccess.CStr(.Item("PrjBezeichnung"))
                            BuchungsStapelZusatz.BNr = DataAccess.CStr(.Item("BNr"))
                            BuchungsStapelZusatz.Projektart = DataAccess.CStr(.Item("Projektart"))
                            BuchungsStapelZusatz.Sachbearbeiter = DataAccess.CStr(.Item("Sachbearbeiter"))
                            BuchungsStapelZusatz.WartungsPrjNr = DataAccess.CStr(.Item("WartungPrjNr"))
                        End With
                    End If
                ElseIf Left(objBuchungKunde.ProjektNr, 1) = "R" Then
                    Dim strSqlSelect As String = "Select RepNr, RepBezeichnung, RepSuchbegriff, BNr, Sachbearbeiter From " & DA.GetTableName("Repara", "Vormaske") & " Where RepNr = @RepNr"
                    Dim dctSqlParameters As New Dictionary(Of String, Object)
                    dctSqlParameters.Add("RepNr", objBuchungKunde.ProjektNr.Substring(1))
                    Dim RS As DataSet = DA.DBSelectDS("Repara", strSqlSelect, dctSqlParameters)
                    If RS.Tables(0).Rows.Count > 0 Then
                        With RS.Tables(0).Rows(0)
                            BuchungsStapelZusatz.RepPrjSuchbegriff = DataAccess.CStr(.Item("RepSuchbegriff"))
                            BuchungsStapelZusatz.RepPrjBezeichnung = DataAccess.CStr(.Item("RepBezeichnung"))
                            BuchungsStapelZusatz.BNr = DataAccess.CStr(.Item("BNr"))
                            BuchungsStapelZusatz.Sachbearbeiter = DataAccess.CStr(.Item("Sachbearbeiter"))
                            BuchungsStapelZusatz.WartungsPrjNr = ""
                        End With
                    End If
                End If

                Dim sinMWST As Double = 0
                Dim sinRechnungsKZ As Integer = 0
                Dim strHabenKontoNummer As String = ""
                Dim strSkonto As String = ""
                Dim strSkontoNummer As String = ""

                ' Lese den zum Firmen-MwST-Satz gehörigen Konten heraus 
                If objBuchungKunde.Buchungsart = "Rechnung" Or objBuchungKunde.Buchungsart = "Gutschrift" Or objBuchungKunde.Buchungsart = "Gewährleistung" Then
                    ' Without a numeric rate on the booking, the first FirmenMWSt entry is used.
                    ' First throws on an empty list, and the Catch returns that exception in the
                    ' result. Payments take rate and RechnungsKZ from the referenced invoice when
                    ' one was found; otherwise RechnungsKZ stays 0.
                    If IsNothing(objBuchungKunde.MWST) Or Not IsNumeric(objBuchungKunde.MWST) Then
                        Dim objFirmenMWSt As FirmenMWSt = lstFirmenMwSt.First
                        sinMWST = objFirmenMWSt.MWSt
                    Else
                        sinMWST = objBuchungKunde.MWST
                    End If
                    sinRechnungsKZ = objBuchungKunde.RechnungsKZ
                ElseIf objBuchungKunde.Buchungsart = "Zahlung" Or objBuchungKunde.Buchungsart = "GewährZahlung" Then
                    If IsNothing(objBuchungenKundeZumGegenkonto) Then
                        Dim objFirmenMWSt As FirmenMWSt = lstFirmenMwSt.First
                        sinMWST = objFirmenMWSt.MWSt
                    Else
                        If Not IsNumeric(objBuchungenKundeZumGegenkonto.MWST) Then
                            Dim objFirmenMWSt As FirmenMWSt = lstFirmenMwSt.First
                            sinMWST = objFirmenMWSt.MWSt
                        Else
                            sinMWST = objBuchungenKundeZumGegenkonto.MWST
                        End If
                        sinRechnungsKZ = objBuchungenKundeZumGegenkonto.RechnungsKZ
                    End If

                End If
                ' The revenue account needs an exact rate match and is chosen by RechnungsKZ: 0
                ' and 1 use EKonto, 2 uses TRKonto and 3 uses SRKonto. SKonto and MinKonto become
                ' the discount and reduction accounts for payment rows.
                Dim objFirmenMWStZuordnung As FirmenMWSt = lstFirmenMwSt.FirstOrDefault(Function(f As FirmenMWSt) f.MWSt = sinMWST)
                AlvaRiaModel.Progress.CurrentStep += 1

                If Not IsNothing(objFirmenMWStZuordnung) Then
                    Select Case sinRechnungsKZ
                        Case 0, 1
                            strHabenKontoNummer = objFirmenMWStZuordnung.EKonto.ToString
                        Case 2
                            strHabenKontoNummer = objFirmenMWStZuordnung.TRKonto.ToString
                        Case 3
                            strHabenKontoNummer = objFirmenMWStZuordnung.SRKonto.ToString
                    End Select
                    strSkonto = objFirmenMWStZuordnung.SKonto.ToString
                    strSkontoNummer = objFirmenMWStZuordnung.MinKonto.ToString
                End If

                ' A missing rate match, a RechnungsKZ outside 0 to 3 or an account of "0" leave no
                ' usable revenue account and abort the export.
                If String.IsNullOrEmpty(strHabenKontoNummer) Or strHabenKontoNummer = "0" Then
                    Throw New Exception("Prüfen Sie die DATEV-Konten-Einstellungen" & vbCrLf & "zur Mehrwertsteuer (" & sinMWST.ToString & " % )" & vbCrLf & "in den Firmendaten." & vbCrLf & "Der Export wird abgebrochen" & " - " & strErrorString)
                End If

                ' Buchungstyp und USt-Schlüsel ermitteln. Überschreibt die Vorbelegung in der Datenbank
                If objBuchungKunde.Buchungsart = "Zahlung" Or objBuchungKunde.Buchungsart = "GewährZahlung" Then
                    Select Case sinRechnungsKZ
                        Case 0
                            BuchungsStapelZusatz.Buchungstyp = "SO"
                        Case 1, 3
                            BuchungsStapelZusatz.Buchungstyp = "SG"
                        Case 2
                            BuchungsStapelZusatz.Buchungstyp = "AG"
                    End Select

                ElseIf objBuchungKunde.Buchungsart = "Rechnung" Or objBuchungKunde.Buchungsart = "Gutschrift" Or objBuchungKunde.Buchungsart = "Gewährleistung" Then
                    Select Case sinRechnungsKZ
                        Case 0
                            BuchungsStapelZusatz.Buchungstyp = "SO"
                        Case 1, 3
                            BuchungsStapelZusatz.Buchungstyp = "SR"
                        Case 2
                            BuchungsStapelZusatz.Buchungstyp = "AA"
                    End Select

                    ' Tax key for invoice-like bookings: when UStG13bHinweisGedruckt is set the
                    ' key is 46 regardless of rate. Otherwise 19 % gives 9 for RechnungsKZ 2 and 3
                    ' for the others, and 0 % gives 1. Any other rate assigns nothing here.
                    If objBuchungKunde.UStG13bHinweisGedruckt Then
                        BuchungsStapelZusatz.UStSchluessel = 46
                    ElseIf sinMWST = 19 Then
                        If sinRechnungsKZ = 2 Then
                            BuchungsStapelZusatz.UStSchluessel = 9
                        Else
                            BuchungsStapelZusatz.UStSchluessel = 3
                        End If
                    ElseIf sinMWST = 0 Then
                        BuchungsStapelZusatz.UStSchluessel = 1
                    End If
                End If

                ' Füge eine Tabellenzeile für den Buchungsbetrag hinzu
                Dim dicBuchungsZeile As New Dictionary(Of String, Object)

                If objBuchungKunde.Buchungsart = "Zahlung" Or objBuchungKunde.Buchungsart = "GewährZahlung" Then
                    ' For payments, Konto is normally the bank and Gegenkonto the customer
                    ' account, or the revenue account when RechnungsKZ is 2; the swap option
                    ' exchanges the two sides.
                    If _ZahlungKontoGegenkontoTauschen Then
                        If sinRechnungsKZ = 2 Then
                            BuchungsStapelZusatz.Konto = strHabenKontoNummer
                            BuchungsStapelZusatz.Gegenkonto = strBankKonto
                        Else
                            BuchungsStapelZusatz.Konto = strGegenkonto
                            BuchungsStapelZusatz.Gegenkonto = strBankKonto
                        End If
                    Else
                        If sinRechnungsKZ = 2 Then
                            BuchungsStapelZusatz.Konto = strBankKonto
                            BuchungsStapelZusatz.Gegenkonto = strHabenKontoNummer
                        Else
                            BuchungsStapelZusatz.Konto = strBankKonto
                            BuchungsStapelZusatz.Gegenkonto = strGegenkonto
                        End If
                    End If

                    ' Writes up to three rows in fixed order: the payment amount, then a discount
                    ' row if the discount amount is non-zero, then a reduction row if the
                    ' reduction amount is non-zero. The second and third rows replace only the
                    ' bank side with the discount or reduction account, so the customer side set
                    ' before the loop is kept throughout.
                    For sinAnzahlDurläufe As Integer = 1 To 3
                        Select Case sinAnzahlDurläufe
                            Case 1
                                dicBuchungsZeile = TabellenZeileErzeugenKunden(objBuchungKunde, EnumBetrag.Umsatz)
                                Tabelle.Add(dicBuchungsZeile)
                            Case 2
                                If Not BuchungsStapelZusatz.SkontoBetragKunden = 0 Then
                                    If _ZahlungKontoGegenkontoTauschen Then
                                        BuchungsStapelZusatz.Gegenkonto = strSkonto
                                    Else
                                        BuchungsStapelZusatz.Konto = strSkonto
                                    End If
                                    dicBuchungsZeile = TabellenZeileErzeugenKunden(objBuchungKunde, EnumBetrag.Skonto)
                                    Tabelle.Add(dicBuchungsZeile)
                                End If
                            Case 3
                                If Not BuchungsStapelZusatz.MinderungBetragKunden = 0 Then
                                    If _ZahlungKontoGegenkontoTauschen Then
                                        BuchungsStapelZusatz.Gegenkonto = strSkontoNummer
                                    Else
                                        BuchungsStapelZusatz.Konto = strSkontoNummer
                                    End If
                                    dicBuchungsZeile = TabellenZeileErzeugenKunden(objBuchungKunde, EnumBetrag.Minderung)
                                    Tabelle.Add(dicBuchungsZeile)
                                End If
                        End Select
                    Next

                ElseIf objBuchungKunde.Buchungsart = "Rechnung" Or objBuchungKunde.Buchungsart = "Gutschrift" Or objBuchungKunde.Buchungsart = "Gewährleistung" Then

                    ' Invoice, credit note and warranty bookings give a single row; without the
                    ' swap, Konto is the revenue account and Gegenkonto the customer account.
                    If _RechGutKontoGegenkontoTauschen Then
                        BuchungsStapelZusatz.Konto = strGegenkonto
                        BuchungsStapelZusatz.Gegenkonto = strHabenKontoNummer
                    Else
                        BuchungsStapelZusatz.Konto = strHabenKontoNummer
                        BuchungsStapelZusatz.Gegenkonto = strGegenkonto
                    End If

                    dicBuchungsZeile = TabellenZeileErzeugenKunden(objBuchungKunde, EnumBetrag.Umsatz)
                    Tabelle.Add(dicBuchungsZeile)
                End If

            Next

        Catch ex As Exception

            ' Errors are returned as a result of type Info rather than thrown, and rows added to
            ' Tabelle before the failure remain there.
            Return New AlvaRiaResult(ex, AlvaRiaResult.enumTypeOfError.Info)

        End Try

        Return New AlvaRiaResult(Nothing, AlvaRiaResult.enumTypeOfError.Info)

    End Function

    ''' <summary>
    ''' Supplier version of the customer reader. Accounts come mainly from the booking's own
    ''' Datevkonto2 and DatevSkontoKonto2. The partner account is the supplier number or its FIBU
    ''' Gegenkonto. Every error is thrown rather than returned. The table is written without a
    ''' column header.
    ''' </summary>
    Private Function AusDBLesenLieferanten() As AlvaRiaResult

        Tabelle.Clear()
        ' Switches off the column header for this export; the customer reader does not touch this
        ' setting.
        Me.MitSpaltenkopf = False

        Dim lstRechnungsnummern As New List(Of String)

        ' Lese die BuchugsdatenLieferanten im Zeitrahmen
        Dim repBuchungen As New BuchungenLieferantenRepository(DA)
        Dim strErrorString = ""

        Dim lstBuchungen As List(Of BuchungenLieferanten) = repBuchungen.GetListByRange(_KundenNrVon, _KundenNrBis, _Datum_von, _Datum_bis, _ZahlungExportieren, _GutschriftExportieren, strErrorString)

        If Not String.IsNullOrEmpty(strErrorString) Then

            Throw New Exception("Fehler beim Lesen der Buchungsdaten Kunden aus der Datenbank" & " - " & strErrorString)

        End If

        ' Lese alle Bankverbindungen
        Dim repOPBankverbindungen As New OPBankverbindungenRepository(DA)
        Dim lstOpBankverbindungen = repOPBankverbindungen.GetList(strErrorString)

        If Not String.IsNullOrEmpty(strErrorString) Then

            Throw New Exception("Fehler beim Lesen der Bankverbindungsdaten aus der Datenbank" & " - " & strErrorString)

        End If

        ' Lese alle FIBU Daten
        Dim repFIBU As New FIBURepository(DA, EnumAdressgruppe.Lieferant)
        Dim lstFIBUs = repFIBU.GetList(strErrorString)

        If Not String.IsNullOrEmpty(strErrorString) Then

            Throw New Exception("Fehler beim Lesen der FIBU-Daten aus der Datenbank" & " - " & strErrorString)

        End If

        ' Lese Daten aus der Firmental -> FirmenMwSt
        Dim repFirmenMWSt As New FirmenMWStRepository(DA)
        repFirmenMWSt.GetList(strErrorString)

        If Not String.IsNullOrEmpty(strErrorString) Then

            Throw New Exception("Fehler beim Lesen der FirmenMwSt-Daten aus der Datenbank" & " - " & strErrorString)

        End If


        For Each objBuchungLieferant In lstBuchungen

            ' Set Standard Values
            BuchungsStapelZusatz.BuchungsStapelLieferanten = objBuchungLieferant
            Dim strGegenkonto As String = ""

            ' get the bank account
            Dim strBankKonto As String = ""
            ' Uses the same bank account fallback as the customer reader.
            Dim objOPBankverbindungen As OPBankverbindungen = lstOpBankverbindungen.FirstOrDefault(Function(f As OPBankverbindungen) f.Kürzel = objBuchungLieferant.Bank)

            If Not IsNothing(objOPBankverbindungen) Then
                If Not String.IsNullOrEmpty(objOPBankverbindungen.DATEVKonto) And Not objOPBankverbindungen.DATEVKonto = "0" Then
                    strBankKonto = objOPBankverbindungen.DATEVKonto
                Else
                    strBankKonto = StandardBankKonto
                End If
            Else
                strBankKonto = StandardBankKonto
            End If


            ' Lese aufgrund der längsten Projektnummer die übergeordneten Projektdaten aus
            If Left(objBuchungLieferant.ProjektNr, 1) = "P" Then
                ' Unlike the customer query, only the first project table is read, and
                ' WartungsPrjNr is not assigned.
                Dim strSqlSelect As String = "Select PrjNr, PrjSuchbegriff, PrjBezeichnung, BNr, ProjektArt, Sachbearbeiter From " & DA.GetTableName("Projek", "Vormaske") & " Where PrjNr = @PrjNr"
                Dim dctSqlParameters As New Dictionary(Of String, Object)
                dctSqlParameters.Add("PrjNr", objBuchungLieferant.ProjektNr.Substring(1))
                Dim RS As DataSet = DA.DBSelectDS("Projek", strSqlSelect, dctSqlParameters)
                If RS.Tables(0).Rows.Count > 0 Then
                    With RS.Tables(0).Rows(0)
                        BuchungsStapelZusatz.RepPrjSuchbegriff = DataAccess.CStr(.Item("PrjSuchbegriff"))
                        BuchungsStapelZusatz.RepPrjBezeichnung = DataAccess.CStr(.Item("PrjBezeichnung"))
                        BuchungsStapelZusatz.BNr = DataAccess.CStr(.Item("BNr"))
                        BuchungsStapelZusatz.Projektart = DataAccess.CStr(.Item("Projektart"))
                        BuchungsStapelZusatz.Sachbearbeiter = DataAccess.CStr(.Item("Sachbearbeiter"))
                    End With
                End If
            ElseIf Left(objBuchungLieferant.ProjektNr, 1) = "R" Then
                Dim strSqlSelect As String = "Select RepNr, RepBezeichnung, RepSuchbegriff, BNr, Sachbearbeiter From " & DA.GetTableName("Repara", "Vormaske") & " Where RepNr = @RepNr"
                Dim dctSqlParameters As New Dictionary(Of String, Object)
                dctSqlParameters.Add("RepNr", objBuchungLieferant.ProjektNr.Substring(1))
                Dim RS As DataSet = DA.DBSelectDS("Repara", strSqlSelect, dctSqlParameters)
                If RS.Tables(0).Rows.Count > 0 Then
                    With RS.Tables(0).Rows(0)
                        BuchungsStapelZusatz.RepPrjSuchbegriff = DataAccess.CStr(.Item("RepSuchbegriff"))
                        BuchungsStapelZusatz.RepPrjBezeichnung = DataAccess.CStr(.Item("RepBezeichnung"))
                        BuchungsStapelZusatz.BNr = DataAccess.CStr(.Item("BNr"))
                        BuchungsStapelZusatz.Sachbearbeiter = DataAccess.CStr(.Item("Sachbearbeiter"))
                    End With
                End If
            End If

            Dim strBuchungsschlüssel As String = ""
            Dim strSkonto As String = ""
            Dim strSkontoNummer As String = ""

            ' Datevkonto2 is split into its last four characters and the leading rest: 403400
            ' gives strBuchungsschlüssel 3400 and strGegenkonto 40. Exactly four characters give
            ' only strBuchungsschlüssel, and shorter values are taken whole. The empty check comes
            ' first because the later cases read Length, which would throw on Nothing.
            Select Case True
                Case String.IsNullOrEmpty(objBuchungLieferant.Datevkonto2)
                    strBuchungsschlüssel = objBuchungLieferant.Datevkonto2
                    strGegenkonto = ""
                Case objBuchungLieferant.Datevkonto2.Length = 4
                    strBuchungsschlüssel = Right(objBuchungLieferant.Datevkonto2, 4)
                    strGegenkonto = ""
                Case objBuchungLieferant.Datevkonto2.Length > 4
                    strBuchungsschlüssel = Right(objBuchungLieferant.Datevkonto2, 4)
                    strGegenkonto = Left(objBuchungLieferant.Datevkonto2, Len(objBuchungLieferant.Datevkonto2) - 4)
                Case Else
                    strBuchungsschlüssel = objBuchungLieferant.Datevkonto2
                    strGegenkonto = ""
            End Select

            ' DatevSkontoKonto2 is split the same way: the last four characters become the
            ' discount account, and the leading rest becomes the key of the discount row.
            Select Case True
                Case String.IsNullOrEmpty(objBuchungLieferant.DatevSkontoKonto2)
                    strSkonto = objBuchungLieferant.DatevSkontoKonto2
                    strSkontoNummer = ""
                Case objBuchungLieferant.DatevSkontoKonto2.Length = 4
                    strSkonto = Right(objBuchungLieferant.DatevSkontoKonto2, 4)
                    strSkontoNummer = ""
                Case objBuchungLieferant.DatevSkontoKonto2.Length > 4
                    strSkonto = Right(objBuchungLieferant.DatevSkontoKonto2, 4)
                    strSkontoNummer = Left(objBuchungLieferant.DatevSkontoKonto2, Len(objBuchungLieferant.DatevSkontoKonto2) - 4)
                Case Else
                    strSkonto = objBuchungLieferant.DatevSkontoKonto2
                    strSkontoNummer = ""
            End Select

            ' check Längste Rechnungsnummer > 16 Zeichen
            If objBuchungLieferant.RechnungsNr.Count > 16 Then
                lstRechnungsnummern.Add(objBuchungLieferant.RechnungsNr)
            End If

            ' Neue Ermittlung des Lieferanten als Gegenkonto statt Lieferantenummer
            Dim strGegenKontoOderLieferantNummer As String = ""
            ' With GegenkontoStattLieferantenNr, a non-zero Gegenkonto from the supplier's FIBU
            ' record wins. In every other case the supplier number is used: cut to its last seven
            ' characters when KundenNrNachSachkonto is set, otherwise converted to a number, so
            ' 0070001 becomes 70001. CLng throws on a non-numeric value, and that exception
            ' reaches the caller.
            If GegenkontoStattLieferantenNr Then
                ' Lese das Datenbank-Gegenkonto heraus
                Dim objGegenkontoLieferant As FIBU = lstFIBUs.FirstOrDefault(Function(f As FIBU) f.KundenNr = objBuchungLieferant.LieferantNr)

                If Not IsNothing(objGegenkontoLieferant) Then
                    If objGegenkontoLieferant.Gegenkonto <> 0 Then
                        strGegenKontoOderLieferantNummer = objGegenkontoLieferant.Gegenkonto.ToString
                    Else
                        ' check if falls back to Nummer der Kundenadresse 
                        ' Kundennummer muss immer auf Sachkontenrahmen dargestellt werden, 
                        ' sonst werden Lieferantenummern als Debitor dargestellt und das will die Buchhaltung nicht
                        If KundenNrNachSachkonto Then
                            strGegenKontoOderLieferantNummer = Right(objGegenkontoLieferant.KundenNr.ToString, 7)
                        Else
                            strGegenKontoOderLieferantNummer = CLng(objGegenkontoLieferant.KundenNr).ToString
                        End If

                    End If
                Else
                    If KundenNrNachSachkonto Then
                        strGegenKontoOderLieferantNummer = Right(objBuchungLieferant.LieferantNr.ToString, 7)
                    Else
                        strGegenKontoOderLieferantNummer = CLng(objBuchungLieferant.LieferantNr).ToString
                    End If
                End If
            Else
                If KundenNrNachSachkonto Then
                    strGegenKontoOderLieferantNummer = Right(objBuchungLieferant.LieferantNr.ToString, 7)
                Else
                    strGegenKontoOderLieferantNummer = CLng(objBuchungLieferant.LieferantNr).ToString
                End If
            End If

            ' Alle Buchungen für einen Kunden zusammenstellen
            Dim dictTabellenZeile As New Dictionary(Of String, Object)

            ' A payment gives one row for the amount and, if the discount amount is non-zero, a
            ' second row in which the discount account replaces the bank. Only the discount row
            ' carries a Buchungsschlüssel.
            If objBuchungLieferant.Buchungsart = "Zahlung" Then

                ' Füge eine Tabellenzeile für den Buchungsbetrag hinzu
                For sinAnzahlDurläufe As Integer = 1 To 2
                    Select Case sinAnzahlDurläufe
                        Case 1
                            If ZahlungKontoGegenkontoTauschen Then
                                BuchungsStapelZusatz.Konto = strGegenKontoOderLieferantNummer
                                BuchungsStapelZusatz.Gegenkonto = strBankKonto
                            Else
                                BuchungsStapelZusatz.Konto = strBankKonto
                                BuchungsStapelZusatz.Gegenkonto = strGegenKontoOderLieferantNummer
                            End If
                            BuchungsStapelZusatz.Buchungsschlüssel = ""
                            dictTabellenZeile = TabellenZeileErzeugenLieferanten(objBuchungLieferant, EnumBetrag.Umsatz)
                            Tabelle.Add(dictTabellenZeile)
                        Case 2
                            If Not BuchungsStapelZusatz.SkontoBetragLieferanten = 0 Then
                                If ZahlungKontoGegenkontoTauschen Then
                                    BuchungsStapelZusatz.Konto = strGegenKontoOderLieferantNummer
                                    BuchungsStapelZusatz.Gegenkonto = strSkonto
                                Else
                                    BuchungsStapelZusatz.Konto = strSkonto
                                    BuchungsStapelZusatz.Gegenkonto = strGegenKontoOderLieferantNummer
                                End If
                                BuchungsStapelZusatz.Buchungsschlüssel = strSkontoNummer
                                dictTabellenZeile = TabellenZeileErzeugenLieferanten(objBuchungLieferant, EnumBetrag.Skonto)
                                Tabelle.Add(dictTabellenZeile)
                            End If
                    End Select
                Next

            ElseIf objBuchungLieferant.Buchungsart = "Rechnung" Or objBuchungLieferant.Buchungsart = "Gutschrift" Then

                ' Invoices and credit notes require Datevkonto2, and also DatevSkontoKonto2
                ' whenever they carry a discount; otherwise the whole export stops with an
                ' ArgumentException.
                If String.IsNullOrEmpty(objBuchungLieferant.Datevkonto2) Then
                    Throw New ArgumentException("Prüfen Sie die DATEV-Konten-Einstellungen in Velvelor. Konto nicht angegeben! Rechnungsnummer: " & objBuchungLieferant.RechnungsNr & " " & vbCrLf & "Der Export wird abgebrochen!")
                End If
                If objBuchungLieferant.Skonto <> 0 Then
                    If String.IsNullOrEmpty(objBuchungLieferant.DatevSkontoKonto2) Then
                        Throw New ArgumentException("Prüfen Sie die DATEV-Konten-Einstellungen in Velvelor. Skontokonto nicht angegeben! Rechnungsnummer: " & objBuchungLieferant.RechnungsNr & " " & vbCrLf & "Der Export wird abgebrochen!")
                    End If
                End If

                ' The leading part split off Datevkonto2 always goes into Buchungsschlüssel; the
                ' swap option only exchanges Konto and Gegenkonto.
                If RechGutschriftKontoGegenkontoTauschen Then
                    BuchungsStapelZusatz.Konto = strGegenKontoOderLieferantNummer
                    BuchungsStapelZusatz.Gegenkonto = strBuchungsschlüssel
                    BuchungsStapelZusatz.Buchungsschlüssel = strGegenkonto
                Else
                    BuchungsStapelZusatz.Konto = strBuchungsschlüssel
                    BuchungsStapelZusatz.Gegenkonto = strGegenKontoOderLieferantNummer
                    BuchungsStapelZusatz.Buchungsschlüssel = strGegenkonto
                End If

                ' Füge eine Tabellenzeile für den Buchungsbetrag hinzu
                dictTabellenZeile = TabellenZeileErzeugenLieferanten(objBuchungLieferant, EnumBetrag.Umsatz)
                Tabelle.Add(dictTabellenZeile)

            End If

        Next

        ' The result stays of type Info but carries a message with the first over-long number and
        ' its length, for example (20) for a 20-character number; all rows are already complete at
        ' this point.
        If lstRechnungsnummern.Count > 0 Then
            Dim strMessage As String = "In Ihrem Dokument sind Rechnungsnummern vorhanden, die zu lange sind. Diese wurden für Pelsaria auf 16 Zeichen gekürzt. Beispiel: " & lstRechnungsnummern.First & " (" & lstRechnungsnummern.First.Count & ")."
            Return New AlvaRiaResult(New Exception(strMessage), AlvaRiaResult.enumTypeOfError.Info)
        End If

        Return New AlvaRiaResult(Nothing, AlvaRiaResult.enumTypeOfError.Info)

    End Function

    ''' <summary>
    ''' Position defines column number: from the tenth entry on, Nr is Count + 1 at the moment the
    ''' entry is added. With AdressArt Kunde ten extra columns are inserted, so Währung becomes 20
    ''' instead of 10 and the list ends at 28 instead of 18 entries. Feldname values are the
    ''' dictionary keys written by the row builders and read by InDBSchreiben.
    ''' </summary>
    Protected Overrides Function GetFeldBeschreibungen() As List(Of Interfaces.IFeldbeschreibung)

        Dim lstAllFeldbeschreibungen As New List(Of Interfaces.IFeldbeschreibung)
        Dim lstFeldbeschreibungenDATEV As New List(Of DATEVFeldbeschreibung)

        ' Column definitions must be sorted exactly like shown here. 
        ' If this is changed wrong values will be inserted into DATEVColumns in the App settings file
        ' If a column is 'must' you can deactivate it but you cannot reorder it
        ' If a column is optional you can simply not put it into the lstFeldbeschreibung 
        Dim lstFeldbeschreibungSITM2 As New List(Of PelsariaFeldbeschreibung)

        With lstFeldbeschreibungSITM2
            ' The first nine columns carry fixed numbers 1 to 9 and are present in every
            ' configuration.
            .Add(New PelsariaFeldbeschreibung With {.Nr = 1, .Feldname = "Buchungsart", .Typ = "Text", .Laenge = 1, .NKS = 0, .MaxLaenge = 1, .MussFeld = True})
            .Add(New PelsariaFeldbeschreibung With {.Nr = 2, .Feldname = "Belegdatum", .Typ = "Datum", .Laenge = 10, .NKS = 0, .MaxLaenge = 10, .MussFeld = True})
            .Add(New PelsariaFeldbeschreibung With {.Nr = 3, .Feldname = "Belegnummer", .Typ = "Text", .Laenge = 16, .NKS = 0, .MaxLaenge = 16, .MussFeld = True})
            .Add(New PelsariaFeldbeschreibung With {.Nr = 4, .Feldname = "Sollkontonummer", .Typ = "Konto", .Laenge = 7, .NKS = 0, .MaxLaenge = 7, .MussFeld = True})
            .Add(New PelsariaFeldbeschreibung With {.Nr = 5, .Feldname = "Habenkontonummer", .Typ = "Konto", .Laenge = 7, .NKS = 0, .MaxLaenge = 7, .MussFeld = True})
            .Add(New PelsariaFeldbeschreibung With {.Nr = 6, .Feldname = "Buchungstext", .Typ = "Text", .Laenge = 35, .NKS = 0, .MaxLaenge = 35, .MussFeld = False})
            .Add(New PelsariaFeldbeschreibung With {.Nr = 7, .Feldname = "Bruttobetrag", .Typ = "Betrag", .Laenge = 12, .NKS = 2, .MaxLaenge = 12, .MussFeld = True})
            .Add(New PelsariaFeldbeschreibung With {.Nr = 8, .Feldname = "Steuersatz", .Typ = "Zahl", .Laenge = 5, .NKS = 2, .MaxLaenge = 5, .MussFeld = False})
            .Add(New PelsariaFeldbeschreibung With {.Nr = 9, .Feldname = "Steuerbetrag", .Typ = "Betrag", .Laenge = 12, .NKS = 2, .MaxLaenge = 12, .MussFeld = False})
            ' AppSettings.AdressArt, not the Kreditoren option, decides whether the cost-centre
            ' and remark columns are part of the list.
            If AppSettings.AdressArt.Equals("Kunde") Then
                .Add(New PelsariaFeldbeschreibung With {.Nr = lstFeldbeschreibungSITM2.Count + 1, .Feldname = "Kostenstelle1", .Typ = "Text", .Laenge = 7, .NKS = 0, .MaxLaenge = 7, .MussFeld = False})
                .Add(New PelsariaFeldbeschreibung With {.Nr = lstFeldbeschreibungSITM2.Count + 1, .Feldname = "Kostenstelle2/Kostenträger", .Typ = "Text", .Laenge = 7, .NKS = 0, .MaxLaenge = 7, .MussFeld = False})
                .Add(New PelsariaFeldbeschreibung With {.Nr = lstFeldbeschreibungSITM2.Count + 1, .Feldname = "Kostenstelle3", .Typ = "Text", .Laenge = 7, .NKS = 0, .MaxLaenge = 7, .MussFeld = False})
                .Add(New PelsariaFeldbeschreibung With {.Nr = lstFeldbeschreibungSITM2.Count + 1, .Feldname = "Kostenstelle4", .Typ = "Text", .Laenge = 7, .NKS = 0, .MaxLaenge = 7, .MussFeld = False})
                .Add(New PelsariaFeldbeschreibung With {.Nr = lstFeldbeschreibungSITM2.Count + 1, .Feldname = "Kostenstelle5", .Typ = "Text", .Laenge = 7, .NKS = 0, .MaxLaenge = 7, .MussFeld = False})
                .Add(New PelsariaFeldbeschreibung With {.Nr = lstFeldbeschreibungSITM2.Count + 1, .Feldname = "Kostenstelle6", .Typ = "Text", .Laenge = 7, .NKS = 0, .MaxLaenge = 7, .MussFeld = False})
                .Add(New PelsariaFeldbeschreibung With {.Nr = lstFeldbeschreibungSITM2.Count + 1, .Feldname = "Bemerkung", .Typ = "Text", .Laenge = 40, .NKS = 0, .MaxLaenge = 40, .MussFeld = False})
                .Add(New PelsariaFeldbeschreibung With {.Nr = lstFeldbeschreibungSITM2.Count + 1, .Feldname = "Bemerkung 2", .Typ = "Text", .Laenge = 40, .NKS = 0, .MaxLaenge = 40, .MussFeld = False})
                .Add(New PelsariaFeldbeschreibung With {.Nr = lstFeldbeschreibungSITM2.Count + 1, .Feldname = "F/V-Kennung", .Typ = "Text", .Laenge = 1, .NKS = 0, .MaxLaenge = 1, .MussFeld = False})
                .Add(New PelsariaFeldbeschreibung With {.Nr = lstFeldbeschreibungSITM2.Count + 1, .Feldname = "Kostenteilbetrag", .Typ = "Betrag", .Laenge = 12, .NKS = 0, .MaxLaenge = 12, .MussFeld = False})
            End If
            .Add(New PelsariaFeldbeschreibung With {.Nr = lstFeldbeschreibungSITM2.Count + 1, .Feldname = "Währung", .Typ = "Text", .Laenge = 4, .NKS = 0, .MaxLaenge = 4, .MussFeld = False})
            .Add(New PelsariaFeldbeschreibung With {.Nr = lstFeldbeschreibungSITM2.Count + 1, .Feldname = "GW-Betrag", .Typ = "Betrag", .Laenge = 12, .NKS = 2, .MaxLaenge = 12, .MussFeld = False})
            .Add(New PelsariaFeldbeschreibung With {.Nr = lstFeldbeschreibungSITM2.Count + 1, .Feldname = "Zahlungsziel", .Typ = "Text", .Laenge = 10, .NKS = 0, .MaxLaenge = 10, .MussFeld = False})
            .Add(New PelsariaFeldbeschreibung With {.Nr = lstFeldbeschreibungSITM2.Count + 1, .Feldname = "Valutadatum", .Typ = "Datum", .Laenge = 10, .NKS = 0, .MaxLaenge = 10, .MussFeld = False})
            .Add(New PelsariaFeldbeschreibung With {.Nr = lstFeldbeschreibungSITM2.Count + 1, .Feldname = "OP-Belegnummer", .Typ = "Zahl", .Laenge = 16, .NKS = 0, .MaxLaenge = 16, .MussFeld = False})
            .Add(New PelsariaFeldbeschreibung With {.Nr = lstFeldbeschreibungSITM2.Count + 1, .Feldname = "ESR-Nummer", .Typ = "Zahl", .Laenge = 53, .NKS = 0, .MaxLaenge = 53, .MussFeld = False})
            .Add(New PelsariaFeldbeschreibung With {.Nr = lstFeldbeschreibungSITM2.Count + 1, .Feldname = "Buchungstext 2", .Typ = "Text", .Laenge = 35, .NKS = 0, .MaxLaenge = 35, .MussFeld = False})
            .Add(New PelsariaFeldbeschreibung With {.Nr = lstFeldbeschreibungSITM2.Count + 1, .Feldname = "DMS-ID", .Typ = "Text", .Laenge = 100, .NKS = 0, .MaxLaenge = 100, .MussFeld = False})
            .Add(New PelsariaFeldbeschreibung With {.Nr = lstFeldbeschreibungSITM2.Count + 1, .Feldname = "IST-Erzeugung", .Typ = "Text", .Laenge = 11, .NKS = 0, .MaxLaenge = 11, .MussFeld = False})

        End With

        With lstFeldbeschreibungenDATEV
            .Add(New DATEVFeldbeschreibung With {.Nr = 1, .Feldname = "Umsatz (ohne Soll/Haben-Kz)", .Typ = "Betrag", .Laenge = 10, .NKS = 2, .MaxLaenge = 16, .MussFeld = True})
            .Add(New DATEVFeldbeschreibung With {.Nr = 2, .Feldname = "Soll/Haben-Kennzeichen", .Typ = "Text", .Laenge = 1, .NKS = 0, .MaxLaenge = 1, .MussFeld = True})
            .Add(New DATEVFeldbeschreibung With {.Nr = 3, .Feldname = "WKZ Umsatz", .Typ = "Text", .Laenge = 3, .NKS = 0, .MaxLaenge = 3, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 4, .Feldname = "Kurs", .Typ = "Zahl", .Laenge = 4, .NKS = 6, .MaxLaenge = 12, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 5, .Feldname = "Basis-Umsatz", .Typ = "Betrag", .Laenge = 10, .NKS = 2, .MaxLaenge = 16, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 6, .Feldname = "WKZ Basis-Umsatz", .Typ = "Text", .Laenge = 3, .NKS = 0, .MaxLaenge = 3, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 7, .Feldname = "Kontonummer", .Typ = "Konto", .Laenge = 9, .NKS = 0, .MaxLaenge = 9, .MussFeld = True})
            .Add(New DATEVFeldbeschreibung With {.Nr = 8, .Feldname = "Gegenkonto (ohne BU-Schlüssel)", .Typ = "Konto", .Laenge = 9, .NKS = 0, .MaxLaenge = 9, .MussFeld = True})
            .Add(New DATEVFeldbeschreibung With {.Nr = 9, .Feldname = "BU-Schlüssel", .Typ = "Text", .Laenge = 2, .NKS = 0, .MaxLaenge = 2, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 10, .Feldname = "Belegdatum", .Typ = "Datum", .Laenge = 8, .NKS = 0, .MaxLaenge = 10, .MussFeld = True})
            .Add(New DATEVFeldbeschreibung With {.Nr = 11, .Feldname = "Belegfeld 1", .Typ = "Text", .Laenge = 12, .NKS = 0, .MaxLaenge = 12, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 12, .Feldname = "Belegfeld 2", .Typ = "Text", .Laenge = 12, .NKS = 0, .MaxLaenge = 12, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 13, .Feldname = "Skonto", .Typ = "Betrag", .Laenge = 8, .NKS = 2, .MaxLaenge = 13, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 14, .Feldname = "Buchungstext", .Typ = "Text", .Laenge = 60, .NKS = 0, .MaxLaenge = 60, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 15, .Feldname = "Postensperre", .Typ = "Zahl", .Laenge = 1, .NKS = 0, .MaxLaenge = 1, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 16, .Feldname = "Diverse Adressnummer", .Typ = "Text", .Laenge = 9, .NKS = 0, .MaxLaenge = 9, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 17, .Feldname = "Geschäftspartnerbank", .Typ = "Zahl", .Laenge = 3, .NKS = 0, .MaxLaenge = 3, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 18, .Feldname = "Sachverhalt", .Typ = "Zahl", .Laenge = 2, .NKS = 0, .MaxLaenge = 2, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 19, .Feldname = "Zinssperre", .Typ = "Zahl", .Laenge = 1, .NKS = 0, .MaxLaenge = 1, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 20, .Feldname = "Beleglink", .Typ = "Text", .Laenge = 210, .NKS = 0, .MaxLaenge = 210, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 21, .Feldname = "Beleginfo - Art 1", .Typ = "Text", .Laenge = 20, .NKS = 0, .MaxLaenge = 20, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 22, .Feldname = "Beleginfo - Inhalt 1", .Typ = "Text", .Laenge = 210, .NKS = 0, .MaxLaenge = 210, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 23, .Feldname = "Beleginfo - Art 2", .Typ = "Text", .Laenge = 20, .NKS = 0, .MaxLaenge = 20, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 24, .Feldname = "Beleginfo - Inhalt 2", .Typ = "Text", .Laenge = 210, .NKS = 0, .MaxLaenge = 210, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 25, .Feldname = "Beleginfo - Art 3", .Typ = "Text", .Laenge = 20, .NKS = 0, .MaxLaenge = 20, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 26, .Feldname = "Beleginfo - Inhalt 3", .Typ = "Text", .Laenge = 210, .NKS = 0, .MaxLaenge = 210, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 27, .Feldname = "Beleginfo - Art 4", .Typ = "Text", .Laenge = 20, .NKS = 0, .MaxLaenge = 20, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 28, .Feldname = "Beleginfo - Inhalt 4", .Typ = "Text", .Laenge = 210, .NKS = 0, .MaxLaenge = 210, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 29, .Feldname = "Beleginfo - Art 5", .Typ = "Text", .Laenge = 20, .NKS = 0, .MaxLaenge = 20, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 30, .Feldname = "Beleginfo - Inhalt 5", .Typ = "Text", .Laenge = 210, .NKS = 0, .MaxLaenge = 210, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 31, .Feldname = "Beleginfo - Art 6", .Typ = "Text", .Laenge = 20, .NKS = 0, .MaxLaenge = 20, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 32, .Feldname = "Beleginfo - Inhalt 6", .Typ = "Text", .Laenge = 210, .NKS = 0, .MaxLaenge = 210, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 33, .Feldname = "Beleginfo - Art 7", .Typ = "Text", .Laenge = 20, .NKS = 0, .MaxLaenge = 20, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 34, .Feldname = "Beleginfo - Inhalt 7", .Typ = "Text", .Laenge = 210, .NKS = 0, .MaxLaenge = 210, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 35, .Feldname = "Beleginfo - Art 8", .Typ = "Text", .Laenge = 20, .NKS = 0, .MaxLaenge = 20, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 36, .Feldname = "Beleginfo - Inhalt 8", .Typ = "Text", .Laenge = 210, .NKS = 0, .MaxLaenge = 210, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 37, .Feldname = "Kost 1 - Kostenstelle", .Typ = "Text", .Laenge = 8, .NKS = 0, .MaxLaenge = 8, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 38, .Feldname = "Kost 2 - Kostenstelle", .Typ = "Text", .Laenge = 8, .NKS = 0, .MaxLaenge = 8, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 39, .Feldname = "Kost-Menge", .Typ = "Zahl", .Laenge = 9, .NKS = 2, .MaxLaenge = 14, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 40, .Feldname = "EU-Land u. UStID", .Typ = "Text", .Laenge = 15, .NKS = 0, .MaxLaenge = 15, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 41, .Feldname = "EU-Steuersatz", .Typ = "Zahl", .Laenge = 2, .NKS = 2, .MaxLaenge = 5, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 42, .Feldname = "Abw. Versteuerungsart", .Typ = "Text", .Laenge = 1, .NKS = 0, .MaxLaenge = 1, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 43, .Feldname = "Sachverhalt L+L", .Typ = "Zahl", .Laenge = 3, .NKS = 0, .MaxLaenge = 3, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 44, .Feldname = "Funktionsergänzung L+L", .Typ = "Zahl", .Laenge = 3, .NKS = 0, .MaxLaenge = 3, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 45, .Feldname = "BU 49 Hauptfunktionstyp", .Typ = "Zahl", .Laenge = 1, .NKS = 0, .MaxLaenge = 1, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 46, .Feldname = "BU 49 Hauptfunktionsnummer", .Typ = "Zahl", .Laenge = 2, .NKS = 0, .MaxLaenge = 2, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 47, .Feldname = "BU 49 Funktionsergänzung", .Typ = "Zahl", .Laenge = 3, .NKS = 0, .MaxLaenge = 3, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 48, .Feldname = "Zusatzinformation - Art 1", .Typ = "Text", .Laenge = 20, .NKS = 0, .MaxLaenge = 20, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 49, .Feldname = "Zusatzinformation- Inhalt 1", .Typ = "Text", .Laenge = 210, .NKS = 0, .MaxLaenge = 210, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 50, .Feldname = "Zusatzinformation - Art 2", .Typ = "Text", .Laenge = 20, .NKS = 0, .MaxLaenge = 20, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 51, .Feldname = "Zusatzinformation- Inhalt 2", .Typ = "Text", .Laenge = 210, .NKS = 0, .MaxLaenge = 210, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 52, .Feldname = "Zusatzinformation - Art 3", .Typ = "Text", .Laenge = 20, .NKS = 0, .MaxLaenge = 20, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 53, .Feldname = "Zusatzinformation- Inhalt 3", .Typ = "Text", .Laenge = 210, .NKS = 0, .MaxLaenge = 210, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 54, .Feldname = "Zusatzinformation - Art 4", .Typ = "Text", .Laenge = 20, .NKS = 0, .MaxLaenge = 20, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 55, .Feldname = "Zusatzinformation- Inhalt 4", .Typ = "Text", .Laenge = 210, .NKS = 0, .MaxLaenge = 210, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 56, .Feldname = "Zusatzinformation - Art 5", .Typ = "Text", .Laenge = 20, .NKS = 0, .MaxLaenge = 20, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 57, .Feldname = "Zusatzinformation- Inhalt 5", .Typ = "Text", .Laenge = 210, .NKS = 0, .MaxLaenge = 210, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 58, .Feldname = "Zusatzinformation - Art 6", .Typ = "Text", .Laenge = 20, .NKS = 0, .MaxLaenge = 20, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 59, .Feldname = "Zusatzinformation- Inhalt 6", .Typ = "Text", .Laenge = 210, .NKS = 0, .MaxLaenge = 210, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 60, .Feldname = "Zusatzinformation - Art 7", .Typ = "Text", .Laenge = 20, .NKS = 0, .MaxLaenge = 20, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 61, .Feldname = "Zusatzinformation- Inhalt 7", .Typ = "Text", .Laenge = 210, .NKS = 0, .MaxLaenge = 210, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 62, .Feldname = "Zusatzinformation - Art 8", .Typ = "Text", .Laenge = 20, .NKS = 0, .MaxLaenge = 20, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 63, .Feldname = "Zusatzinformation- Inhalt 8", .Typ = "Text", .Laenge = 210, .NKS = 0, .MaxLaenge = 210, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 64, .Feldname = "Zusatzinformation - Art 9", .Typ = "Text", .Laenge = 20, .NKS = 0, .MaxLaenge = 20, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 65, .Feldname = "Zusatzinformation- Inhalt 9", .Typ = "Text", .Laenge = 210, .NKS = 0, .MaxLaenge = 210, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 66, .Feldname = "Zusatzinformation - Art 10", .Typ = "Text", .Laenge = 20, .NKS = 0, .MaxLaenge = 20, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 67, .Feldname = "Zusatzinformation- Inhalt 10", .Typ = "Text", .Laenge = 210, .NKS = 0, .MaxLaenge = 210, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 68, .Feldname = "Zusatzinformation - Art 11", .Typ = "Text", .Laenge = 20, .NKS = 0, .MaxLaenge = 20, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 69, .Feldname = "Zusatzinformation- Inhalt 11", .Typ = "Text", .Laenge = 210, .NKS = 0, .MaxLaenge = 210, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 70, .Feldname = "Zusatzinformation - Art 12", .Typ = "Text", .Laenge = 20, .NKS = 0, .MaxLaenge = 20, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 71, .Feldname = "Zusatzinformation- Inhalt 12", .Typ = "Text", .Laenge = 210, .NKS = 0, .MaxLaenge = 210, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 72, .Feldname = "Zusatzinformation - Art 13", .Typ = "Text", .Laenge = 20, .NKS = 0, .MaxLaenge = 20, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 73, .Feldname = "Zusatzinformation- Inhalt 13", .Typ = "Text", .Laenge = 210, .NKS = 0, .MaxLaenge = 210, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 74, .Feldname = "Zusatzinformation - Art 14", .Typ = "Text", .Laenge = 20, .NKS = 0, .MaxLaenge = 20, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 75, .Feldname = "Zusatzinformation- Inhalt 14", .Typ = "Text", .Laenge = 210, .NKS = 0, .MaxLaenge = 210, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 76, .Feldname = "Zusatzinformation - Art 15", .Typ = "Text", .Laenge = 20, .NKS = 0, .MaxLaenge = 20, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 77, .Feldname = "Zusatzinformation- Inhalt 15", .Typ = "Text", .Laenge = 210, .NKS = 0, .MaxLaenge = 210, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 78, .Feldname = "Zusatzinformation - Art 16", .Typ = "Text", .Laenge = 20, .NKS = 0, .MaxLaenge = 20, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 79, .Feldname = "Zusatzinformation- Inhalt 16", .Typ = "Text", .Laenge = 210, .NKS = 0, .MaxLaenge = 210, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 80, .Feldname = "Zusatzinformation - Art 17", .Typ = "Text", .Laenge = 20, .NKS = 0, .MaxLaenge = 20, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 81, .Feldname = "Zusatzinformation- Inhalt 17", .Typ = "Text", .Laenge = 210, .NKS = 0, .MaxLaenge = 210, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 82, .Feldname = "Zusatzinformation - Art 18", .Typ = "Text", .Laenge = 20, .NKS = 0, .MaxLaenge = 20, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 83, .Feldname = "Zusatzinformation- Inhalt 18", .Typ = "Text", .Laenge = 210, .NKS = 0, .MaxLaenge = 210, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 84, .Feldname = "Zusatzinformation - Art 19", .Typ = "Text", .Laenge = 20, .NKS = 0, .MaxLaenge = 20, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 85, .Feldname = "Zusatzinformation- Inhalt 19", .Typ = "Text", .Laenge = 210, .NKS = 0, .MaxLaenge = 210, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 86, .Feldname = "Zusatzinformation - Art 20", .Typ = "Text", .Laenge = 20, .NKS = 0, .MaxLaenge = 20, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 87, .Feldname = "Zusatzinformation- Inhalt 20", .Typ = "Text", .Laenge = 210, .NKS = 0, .MaxLaenge = 210, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 88, .Feldname = "Stück", .Typ = "Zahl", .Laenge = 8, .NKS = 0, .MaxLaenge = 8, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 89, .Feldname = "Gewicht", .Typ = "Zahl", .Laenge = 8, .NKS = 2, .MaxLaenge = 13, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 90, .Feldname = "Zahlweise", .Typ = "Zahl", .Laenge = 2, .NKS = 0, .MaxLaenge = 2, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 91, .Feldname = "Forderungsart", .Typ = "Text", .Laenge = 10, .NKS = 0, .MaxLaenge = 10, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 92, .Feldname = "Veranlagungsjahr", .Typ = "Zahl", .Laenge = 4, .NKS = 0, .MaxLaenge = 4, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 93, .Feldname = "Zugeordnete Fälligkeit", .Typ = "Datum", .Laenge = 8, .NKS = 0, .MaxLaenge = 10, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 94, .Feldname = "Skontotyp", .Typ = "Zahl", .Laenge = 1, .NKS = 0, .MaxLaenge = 1, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 95, .Feldname = "Auftragsnummer", .Typ = "Text", .Laenge = 30, .NKS = 0, .MaxLaenge = 30, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 96, .Feldname = "Buchungstyp", .Typ = "Text", .Laenge = 2, .NKS = 0, .MaxLaenge = 2, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 97, .Feldname = "USt-Schlüssel (Anzahlungen)", .Typ = "Zahl", .Laenge = 2, .NKS = 0, .MaxLaenge = 2, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 98, .Feldname = "EU-Land (Anzahlungen)", .Typ = "Text", .Laenge = 2, .NKS = 0, .MaxLaenge = 2, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 99, .Feldname = "Sachverhalt L+L (Anzahlungen)", .Typ = "Zahl", .Laenge = 3, .NKS = 0, .MaxLaenge = 3, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 100, .Feldname = "EU-Steuersatz (Anzahlungen)", .Typ = "Zahl", .Laenge = 2, .NKS = 2, .MaxLaenge = 5, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 101, .Feldname = "Erlöskonto (Anzahlungen)", .Typ = "Konto", .Laenge = 9, .NKS = 0, .MaxLaenge = 9, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 102, .Feldname = "Herkunft-Kz", .Typ = "Text", .Laenge = 2, .NKS = 0, .MaxLaenge = 2, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 103, .Feldname = "Buchungs GUID", .Typ = "Text", .Laenge = 36, .NKS = 0, .MaxLaenge = 36, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 104, .Feldname = "Kost-Datum", .Typ = "Datum", .Laenge = 8, .NKS = 0, .MaxLaenge = 10, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 105, .Feldname = "SEPA-Mandatsreferenz", .Typ = "Text", .Laenge = 35, .NKS = 0, .MaxLaenge = 35, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 106, .Feldname = "Skontosperre", .Typ = "Zahl", .Laenge = 1, .NKS = 0, .MaxLaenge = 1, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 107, .Feldname = "Gesellschaftername", .Typ = "Text", .Laenge = 76, .NKS = 0, .MaxLaenge = 76, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 108, .Feldname = "Beteiligtennummer", .Typ = "Zahl", .Laenge = 4, .NKS = 0, .MaxLaenge = 4, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 109, .Feldname = "Identifikationsnummer", .Typ = "Text", .Laenge = 11, .NKS = 0, .MaxLaenge = 11, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 110, .Feldname = "Zeichnernummer", .Typ = "Text", .Laenge = 20, .NKS = 0, .MaxLaenge = 20, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 111, .Feldname = "Postensperre bis", .Typ = "Datum", .Laenge = 8, .NKS = 0, .MaxLaenge = 10, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 112, .Feldname = "Bezeichnung SoBil-Sachverhalt", .Typ = "Text", .Laenge = 30, .NKS = 0, .MaxLaenge = 30, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 113, .Feldname = "Kennzeichen SoBil-Buchung", .Typ = "Zahl", .Laenge = 2, .NKS = 0, .MaxLaenge = 2, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 114, .Feldname = "Festschreibung", .Typ = "Zahl", .Laenge = 1, .NKS = 0, .MaxLaenge = 1, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 115, .Feldname = "Leistungsdatum", .Typ = "Datum", .Laenge = 8, .NKS = 0, .MaxLaenge = 10, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 116, .Feldname = "Datum Zuord. Steuerperiode", .Typ = "Datum", .Laenge = 2, .NKS = 0, .MaxLaenge = 2, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 117, .Feldname = "Fälligkeit", .Typ = "Datum", .Laenge = 8, .NKS = 0, .MaxLaenge = 10, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 118, .Feldname = "Generalumkehr (GU)", .Typ = "Text", .Laenge = 1, .NKS = 0, .MaxLaenge = 1, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 119, .Feldname = "Steuersatz", .Typ = "Zahl", .Laenge = 2, .NKS = 2, .MaxLaenge = 5, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 120, .Feldname = "Land", .Typ = "Text", .Laenge = 2, .NKS = 0, .MaxLaenge = 2, .MussFeld = False})
        End With


        ' The list built first is the one returned, with OfType casting each entry to
        ' IFeldbeschreibung.
        Dim lstAll = lstFeldbeschreibungSITM2.OfType(Of Interfaces.IFeldbeschreibung).ToList()

        Return lstAll

    End Function

    ''' <summary>
    ''' The period dates are parsed and reformatted with the same yyyyMMdd pattern, so valid values
    ''' pass through unchanged, but ParseExact throws a FormatException for any other layout. An
    ''' account length of 7 matches the seven-digit padding and trimming of account numbers
    ''' elsewhere in this class.
    ''' </summary>
    Protected Overrides Function HeaderErzeugen() As PelsariaHeader

        Dim InDateFmt As String = "yyyyMMdd"
        Dim header As New PelsariaHeader

        With header
            .DATEVFormat_KZ = "EXTF"
            .Datenkategorie = "21"
            .Formatname = "Buchungsstapel"
            .Sachkontennummernlaenge = 7
            .Datum_von = Format(Date.ParseExact(Datum_von, InDateFmt, Globalization.CultureInfo.InvariantCulture), InDateFmt)
            .Datum_bis = Format(Date.ParseExact(Datum_bis, InDateFmt, Globalization.CultureInfo.InvariantCulture), InDateFmt)
            .Festschreibung = "1"
            .WKZ = WKZ

            ' This choice sets Festschreibung from the option and replaces the value assigned
            ' above.
            If Festschreibung Then
                .Festschreibung = "1"
            Else
                .Festschreibung = "0"
            End If

        End With

        Return header

    End Function

    ''' <summary>
    ''' Builds one customer row from the booking and the shared BuchungsStapelZusatz; penuBetrag
    ''' only chooses which of the three amounts becomes Bruttobetrag. When receipts are enabled, it
    ''' also moves the archived receipt file into the Ablage folder next to the export file.
    ''' </summary>
    Private Function TabellenZeileErzeugenKunden(ByVal pBuchungen As BuchungenKunden, ByVal penuBetrag As EnumBetrag) As Dictionary(Of String, Object)

        Dim dictSatz As New Dictionary(Of String, Object)
        Dim dblBetrag As Double = 0.0

        dictSatz("Buchungsart") = "L"

        ' Gesamtbetrag für die Zeile ermitteln
        Select Case penuBetrag
            Case EnumBetrag.Umsatz
                dblBetrag = BuchungsStapelZusatz.UmsatzKunden
            Case EnumBetrag.Skonto
                dblBetrag = BuchungsStapelZusatz.SkontoBetragKunden
            Case EnumBetrag.Minderung
                dblBetrag = BuchungsStapelZusatz.MinderungBetragKunden
        End Select

        dictSatz("Belegdatum") = Format(pBuchungen.Datum, DatumsFormat)
        dictSatz("Belegnummer") = pBuchungen.RechnungsNr

        ' Debit and credit sides follow a sign. Invoice-like types use the sign of the row amount,
        ' while payments and credit notes use the sign of the booking amount. A negative value
        ' swaps the sides, and Bruttobetrag is written as an absolute value, so -50 becomes 50
        ' with Konto on the debit side. Other types get no account columns.
        Select Case pBuchungen.Buchungsart
            Case "Rechnung", "Minderung", "Gewährleistung"
                If dblBetrag >= 0 Then
                    dictSatz("Habenkontonummer") = BuchungsStapelZusatz.Konto
                    dictSatz("Sollkontonummer") = BuchungsStapelZusatz.Gegenkonto
                Else
                    dictSatz("Habenkontonummer") = BuchungsStapelZusatz.Gegenkonto
                    dictSatz("Sollkontonummer") = BuchungsStapelZusatz.Konto
                End If
            Case "Zahlung", "GewährZahlung", "Gutschrift"
                If pBuchungen.Betrag >= 0 Then
                    dictSatz("Habenkontonummer") = BuchungsStapelZusatz.Konto
                    dictSatz("Sollkontonummer") = BuchungsStapelZusatz.Gegenkonto
                Else
                    dictSatz("Habenkontonummer") = BuchungsStapelZusatz.Gegenkonto
                    dictSatz("Sollkontonummer") = BuchungsStapelZusatz.Konto
                End If
        End Select

        ' Buchungstext muss immer in Funktion ermittelt werden, da ankommender Buchungstext die Platzhalter für Rechnungsnr und Prjnr + Wartungspr enthalten kann
        dictSatz("Buchungstext") = BuchungsStapelZusatz.BuchungstextKunden(_Buchungstext)

        ' Füge eine Tabellenzeile für den Buchungsbetrag hinzu
        dictSatz("Bruttobetrag") = Math.Abs(dblBetrag)
        dictSatz("Steuersatz") = pBuchungen.MWST
        ' Tax is taken out of the gross booking amount: 119 at 19 % gives 119 - 119 / 1.19 = 19,
        ' written as an absolute value.
        dictSatz("Steuerbetrag") = Math.Abs(pBuchungen.Betrag - (pBuchungen.Betrag / ((pBuchungen.MWST + 100) / 100)))
        dictSatz("Bemerkung") = BuchungsStapelZusatz.Belegfeld1Kunden
        dictSatz("Bemerkung 2") = BuchungsStapelZusatz.Belegfeld2Kunden
        dictSatz("Kostenstelle1") = BuchungsStapelZusatz.Kostenstelle1Kunden(_Kostenstelle1)
        dictSatz("Kostenstelle2/Kostenträger") = BuchungsStapelZusatz.Kostenstelle2Kunden(_Kostenstelle2)
        ' Packs due days, discount days and discount rate times ten into two digits each, so 30,
        ' 14 and 2.0 % give 301420. The rate is first rounded to one decimal, so 2.04 also gives
        ' 20; a rate of 10 % or more yields three digits.
        dictSatz("Zahlungsziel") = pBuchungen.Fälligkeit.ToString.PadLeft(2, "0") & pBuchungen.SkontoZeit.ToString.PadLeft(2, "0") & Math.Truncate(Math.Round(pBuchungen.Skonto, 1) * 10).ToString.PadLeft(2, "0")

        ' set path for mitbelegen
        If AppSettings.MitBelegen And Not pBuchungen.ArchivDMSGUID.Equals("") Then
            ' get current Dokument
            Dim strCurrentBelegFilePathName As String = AppSettings.DokuMan.GetDokumentDatei(pBuchungen.ArchivDMSGUID)
            ' The file name combines company number, customer, document number, project number and
            ' GUID, and keeps the extension of the stored file.
            Dim strBelegName As String = AppSettings.DataAccess.FirmenNr & "_" & pBuchungen.KundenNr & "-" & pBuchungen.RechnungsNr & "-" & pBuchungen.ProjektNr _
                    & "-" & pBuchungen.ArchivDMSGUID & IO.Path.GetExtension(strCurrentBelegFilePathName)

            Dim strKundenPfad2 As String = Format(pBuchungen.Datum, "yyyy") & IO.Path.DirectorySeparatorChar & strBelegName

            ' Year folder plus name is limited to 63 characters. Longer values keep their first 59
            ' characters, then a dot and the text after the last dot, so 80 characters ending in
            ' .pdf become 59 + 4 = 63. strBelegName is re-read so the moved file matches DMS-ID.
            If strKundenPfad2.Length > 63 Then
                strKundenPfad2 = strKundenPfad2.Substring(0, 59) & "." & strKundenPfad2.Split(".").Last
                strBelegName = strKundenPfad2.Split(IO.Path.DirectorySeparatorChar).Last
            End If

            dictSatz("DMS-ID") = strKundenPfad2

            ' Copy the Belegdatei to the export ablage, but in the right path!!!
            Dim strBlegPathDataNormAblage As String = IO.Path.GetDirectoryName(AppSettings.DateiPfad) & IO.Path.DirectorySeparatorChar & "Ablage" & IO.Path.DirectorySeparatorChar & Format(pBuchungen.Datum, "yyyy")
            ' exist subordner for year? if not create it
            If Not My.Computer.FileSystem.DirectoryExists(strBlegPathDataNormAblage) Then
                ' Create the directory.
                My.Computer.FileSystem.CreateDirectory(strBlegPathDataNormAblage)
            End If
            ' move the Belegdatei to the export ablage
            My.Computer.FileSystem.MoveFile(strCurrentBelegFilePathName, strBlegPathDataNormAblage & IO.Path.DirectorySeparatorChar & strBelegName, True)

        End If


        ' Order number, booking type and tax key are written only when BuchungstypUebergabe is
        ' set, using the values the customer reader computed for this booking.
        If BuchungstypUebergabe Then
            dictSatz("Auftragsnummer") = pBuchungen.ProjektNr
            dictSatz("Buchungstyp") = BuchungsStapelZusatz.Buchungstyp
            dictSatz("USt-Schlüssel (Anzahlungen)") = BuchungsStapelZusatz.UStSchluessel
        End If

        ' The receipt link goes only on the amount row of invoices and credit notes, never on
        ' discount or reduction rows, and depends on the instance option rather than on
        ' AppSettings.
        If MitBelegen AndAlso penuBetrag = EnumBetrag.Umsatz And (pBuchungen.Buchungsart = "Rechnung" Or pBuchungen.Buchungsart = "Gutschrift") Then
            dictSatz("Beleglink") = BuchungsStapelZusatz.GetDateiNameBelegKunde(pBuchungen.ProjektNr, pBuchungen.RechnungsNr)
        End If

        If Festschreibung Then
            dictSatz("Festschreibung") = 1
        Else
            dictSatz("Festschreibung") = 0
        End If

        ' Ausgabe der Bemerkung in separater Spalte ?
        If AusgabeBemerkung And Not String.IsNullOrEmpty(pBuchungen.GrundAusgebucht) Then
            dictSatz("Zusatzinformation - Art 1") = "Bemerkung"
            dictSatz("Zusatzinformation- Inhalt 1") = pBuchungen.GrundAusgebucht
        End If

        Return dictSatz

    End Function

    ''' <summary>
    ''' Supplier row builder. Unlike the customer version, the sides are fixed by booking type
    ''' rather than by sign, and the amounts from BuchungsStapelZusatz are written without taking
    ''' absolute values.
    ''' </summary>
    Private Function TabellenZeileErzeugenLieferanten(ByVal pBuchungen As BuchungenLieferanten, ByVal penuBetrag As EnumBetrag) As Dictionary(Of String, Object)

        Dim dictSatz As New Dictionary(Of String, Object)

        dictSatz("Buchungsart") = "L"
        dictSatz("Belegdatum") = Format(pBuchungen.Datum, DatumsFormat)

        Select Case pBuchungen.Buchungsart
            ' Invoices and reductions put Gegenkonto on the debit side, while payments and credit
            ' notes put Konto there; any other type gets no account columns.
            Case "Rechnung", "Minderung"
                dictSatz("Sollkontonummer") = BuchungsStapelZusatz.Gegenkonto
                dictSatz("Habenkontonummer") = BuchungsStapelZusatz.Konto
            Case "Zahlung", "Gutschrift"
                dictSatz("Sollkontonummer") = BuchungsStapelZusatz.Konto
                dictSatz("Habenkontonummer") = BuchungsStapelZusatz.Gegenkonto
        End Select

        dictSatz("Belegnummer") = pBuchungen.RechnungsNr
        dictSatz("Buchungstext") = pBuchungen.Bemerkung

        ' Gesamtbetrag für die Zeile ermitteln
        Select Case penuBetrag
            Case EnumBetrag.Umsatz
                dictSatz("Bruttobetrag") = BuchungsStapelZusatz.UmsatzLieferanten
            Case EnumBetrag.Skonto
                dictSatz("Bruttobetrag") = BuchungsStapelZusatz.SkontoBetragLieferanten
        End Select

        dictSatz("Steuersatz") = pBuchungen.MWST
        ' Tax is computed from this row's own amount: 238 at 19 % gives 238 - 238 / 1.19 = 238 -
        ' 200 = 38.
        dictSatz("Steuerbetrag") = Math.Abs(CDbl(dictSatz("Bruttobetrag")) - CDbl(dictSatz("Bruttobetrag")) / ((pBuchungen.MWST + 100) / 100))

        ' set path for mitbelegen
        If AppSettings.MitBelegen And Not pBuchungen.ArchivDMSGUID.Equals("") Then
            ' get current Dokument
            Dim aryStrDatei = pBuchungen.Dokument.Split("\").ToList
            Dim strDateiname As String = aryStrDatei.Last


            Dim strKundenPfad2 As String = Format(pBuchungen.Datum, "yyyy") & IO.Path.DirectorySeparatorChar & strDateiname

            ' Uses the same 63-character limit as customer rows; strDateiname is re-read so the
            ' moved file carries the shortened name.
            If strKundenPfad2.Length > 63 Then
                strKundenPfad2 = strKundenPfad2.Substring(0, 59) & "." & strKundenPfad2.Split(".").Last
                strDateiname = strKundenPfad2.Split(IO.Path.DirectorySeparatorChar).Last
            End If

            dictSatz("DMS-ID") = strKundenPfad2

            ' The file's current location is looked up by GUID in the document management, and the
            ' file is then moved, with overwrite, into the Ablage year folder next to the export
            ' file.
            Dim strCurrentBelegFilePathName As String = AppSettings.DokuMan.GetDokumentDatei(pBuchungen.ArchivDMSGUID)

            ' Copy the Belegdatei to the export ablage, but in the right path!!!
            Dim strBlegPathDataNormAblage As String = IO.Path.GetDirectoryName(AppSettings.DateiPfad) & IO.Path.DirectorySeparatorChar & "Ablage" & IO.Path.DirectorySeparatorChar & Format(pBuchungen.Datum, "yyyy")
            ' exist subordner for year? if not create it
            If Not My.Computer.FileSystem.DirectoryExists(strBlegPathDataNormAblage) Then
                ' Create the directory.
                My.Computer.FileSystem.CreateDirectory(strBlegPathDataNormAblage)
            End If
            ' move the Belegdatei to the export ablage
            My.Computer.FileSystem.MoveFile(strCurrentBelegFilePathName, strBlegPathDataNormAblage & IO.Path.DirectorySeparatorChar & strDateiname, True)

        End If

        ' Uses the same two-digit packing of due days, discount days and rate times ten as
        ' customer rows, so 30, 14 and 3.0 % give 301430.
        dictSatz("Zahlungsziel") = pBuchungen.Fälligkeit.ToString.PadLeft(2, "0") & pBuchungen.SkontoZeit.ToString.PadLeft(2, "0") & Math.Truncate(Math.Round(pBuchungen.Skonto, 1) * 10).ToString.PadLeft(2, "0")

        Return dictSatz

    End Function

#End Region

#Region "Enumeration Business Classes"

    ''' <summary>
    ''' Selects which amount of BuchungsStapelZusatz a row carries; Minderung is requested only for
    ''' customer payment rows.
    ''' </summary>
    Private Enum EnumBetrag
        Umsatz = 0
        Skonto = 1
        Minderung = 2
    End Enum

#End Region

End Class
End Namespace
