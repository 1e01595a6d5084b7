' Builds the rows and the header of a DATEV booking batch (Buchungsstapel) export from customer or
' supplier bookings stored in the database. AusDBLesen takes the supplier path when Kreditoren is
' set and the customer path otherwise. Each path clears Tabelle, loads the bookings in the
' configured number and date range along with bank, FIBU and VAT lookup lists, works out the
' accounts for each booking and appends one or more rows. Per-booking values reach the row
' builders through the shared BuchungsStapelZusatz object, so each of its fields must be set
' before the matching TabellenZeileErzeugen call. GetFeldBeschreibungen lists the columns, whose
' Feldname strings are the keys the row builders use, and HeaderErzeugen fills the batch header
' from the constructor settings.
Imports System.Data
Imports System.Linq
Imports System.Windows
Imports Common.VB.Data.Entities
Imports Common.VB.Data.Repositories
Imports Common.VB.Dialogs
Imports Common.VB.Classes
Imports DataTable = System.Data.DataTable

Namespace Classes
    ''' <summary>
    ''' Export table for the Buchungsstapel category. Every setting is fixed in the constructor and
    ''' exposed read-only. Tabelle is cleared and refilled on each AusDBLesen call, so one instance
    ''' can be read again without rows piling up from an earlier run.
    ''' </summary>
    Public Class DATEVTabelleBuchungsstapel
        Inherits DATEVTabelleBase

        ''' <summary>
        ''' When set, customer rows whose booking carries a GrundAusgebucht text get that text as
        ''' additional information 1, labelled Bemerkung. TabellenZeileErzeugenLieferanten never
        ''' looks at this flag.
        ''' </summary>
        Private _AusgabeBemerkung As Boolean
        ''' <summary>
        ''' Copied once per customer read into BuchungsStapelZusatz.BeiSchlussRechNurRest. When it
        ''' is False, each customer Schlussrechnung booking also gets the total of all invoices and
        ''' credit notes of its project computed and stored in BuchungsStapelZusatz.
        ''' </summary>
        Private _BeiSchlussRechNurRestbetrag As Boolean
        ''' <summary>
        ''' Only matters for customer payments whose invoice has RechnungsKZ 2. When set, such a
        ''' payment is booked against the customer account instead of the Teilrechnung revenue
        ''' account, the same as every other payment.
        ''' </summary>
        Private _BeiZahlungTRKundenkontoStattErloese As Boolean
        ''' <summary>
        ''' The Berater and Mandant numbers go into the header only; no row uses them.
        ''' </summary>
        Private _BeraterNr As String
        Private _BezeichnungBuchungsstapel As String
        ''' <summary>
        ''' Handed to BuchungstextKunden or BuchungstextLieferanten on every row, and those getters
        ''' produce the row's Buchungstext from it.
        ''' </summary>
        Private _Buchungstext As String
        ''' <summary>
        ''' Gates the Auftragsnummer, Buchungstyp and USt-Schlüssel (Anzahlungen) columns of
        ''' customer rows. Buchungstyp and UStSchluessel are still worked out for every customer
        ''' booking, but without this flag they never reach a row.
        ''' </summary>
        Private _BuchungstypUebergabe As Boolean
        ''' <summary>
        ''' Shared by every repository the read methods create, and used directly for the project
        ''' and repair lookups by ProjektNr.
        ''' </summary>
        Private _DA As DataAccess
        ''' <summary>
        ''' Range end kept as text. It ends the booking query and the Schlussrechnung total query,
        ''' and HeaderErzeugen converts it with CDate, so it has to parse as a date under the
        ''' current culture.
        ''' </summary>
        Private _Datum_bis As String
        Private _Datum_von As String
        ''' <summary>
        ''' Decides both the header's Festschreibung value and the 1 or 0 written into the
        ''' Festschreibung column of every row.
        ''' </summary>
        Private _Festschreibung As Boolean
        ''' <summary>
        ''' Supplier side only. When set, the supplier's FIBU entry decides the supplier account.
        ''' When clear, LieferantNr is used directly, even if a FIBU entry exists.
        ''' </summary>
        Private _GegenkontoStattLiefeNr As Boolean
        Private _GutschriftExportieren As Boolean
        ''' <summary>
        ''' Customer rows pass both cost centre settings to the Kostenstelle1Kunden and
        ''' Kostenstelle2Kunden getters; supplier rows get no cost centre columns at all.
        ''' </summary>
        Private _Kostenstelle1 As String
        Private _Kostenstelle2 As String
        ''' <summary>
        ''' Chooses the supplier path in AusDBLesen. It is also the only setting that decides
        ''' whether FIBU data is loaded for the Lieferant or the Kunde address group.
        ''' </summary>
        Private _Kreditoren As Boolean
        ''' <summary>
        ''' The number range bounds both customer and supplier numbers. It is passed to
        ''' GetListByRange as text, together with the date range.
        ''' </summary>
        Private _KundenNrBis As String
        ''' <summary>
        ''' When set, a customer or supplier number used as an account is cut to its last
        ''' Sachkontenlaenge + 1 characters. For example, with a length of 4, number 123456 becomes
        ''' 23456. A FIBU Gegenkonto is never cut.
        ''' </summary>
        Private _KundenNrNachSachkonto As Boolean
        ''' <summary>
        ''' Customer side only. Adds 1000000 to a numeric customer number before any cut, so with a
        ''' length of 4, customer 1234 becomes 1001234 and then "01234".
        ''' </summary>
        Private _KundenNrSachkontoAuffuellen As Boolean
        Private _KundenNrVon As String
        Private _MandantenNr As String
        ''' <summary>
        ''' When set, Rechnung and Gutschrift rows get a Beleglink whose file name is built by
        ''' BuchungsStapelZusatz.
        ''' </summary>
        Private _MitBelegen As Boolean
        ''' <summary>
        ''' Swaps Konto and Gegenkonto on Rechnung and Gutschrift rows, and on the customer side
        ''' also on Gewährleistung rows.
        ''' </summary>
        Private _RechGutKontoGegenkontoTauschen As Boolean
        ''' <summary>
        ''' Goes into the header as text and sets the cut length (Sachkontenlaenge + 1) for customer
        ''' and supplier numbers in both read methods.
        ''' </summary>
        Private _SachkontenLaenge As Integer
        ''' <summary>
        ''' Used for the bank side of a payment when the booking's bank short name has no
        ''' OPBankverbindungen entry, or when that entry's DATEVKonto is empty or "0".
        ''' </summary>
        Private _StandardBankKonto As String
        ''' <summary>
        ''' Passed to the header as it is; unlike the date range, no CDate conversion is applied.
        ''' </summary>
        Private _WJ_Beginn As String
        ''' <summary>
        ''' Read from AppSettings once in the constructor, so a later change there does not reach an
        ''' instance that already exists.
        ''' </summary>
        Private _WKZ As String
        ''' <summary>
        ''' Passed to GetListByRange together with _GutschriftExportieren. Any filtering is left to
        ''' the repository; the loops below still handle every payment booking they receive.
        ''' </summary>
        Private _ZahlungExportieren As Boolean
        ''' <summary>
        ''' Swaps Konto and Gegenkonto on payment rows. On the customer side it also decides which
        ''' side the Skonto and Minderung rows replace.
        ''' </summary>
        Private _ZahlungKontoGegenkontoTauschen As Boolean

        Public ReadOnly Property AusgabeBemerkung() As Boolean
            Get
                Return _AusgabeBemerkung
            End Get
        End Property

        Public ReadOnly Property BeiSchlussRechnungNurRestbetrag As Boolean
            Get
                Return _BeiSchlussRechNurRestbetrag
            End Get
        End Property

        Public ReadOnly Property BeiZahlungTRKundenkontoStattErloese As Boolean
            Get
                Return _BeiZahlungTRKundenkontoStattErloese
            End Get
        End Property

        Public ReadOnly Property BeraterNr() As String
            Get
                Return _BeraterNr
            End Get
        End Property

        Public ReadOnly Property BezeichnungBuchungsstapel() As String
            Get
                Return _BezeichnungBuchungsstapel
            End Get
        End Property

        Public ReadOnly Property Buchungstext() As String
            Get
                Return _Buchungstext
            End Get
        End Property

        Public ReadOnly Property BuchungstypUebergabe() As Boolean
            Get
                Return _BuchungstypUebergabe
            End Get
        End Property

        Public ReadOnly Property DA() As DataAccess
            Get
                Return _DA
            End Get
        End Property

        Public ReadOnly Property Datum_bis() As String
            Get
                Return _Datum_bis
            End Get
        End Property

        Public ReadOnly Property Datum_von() As String
            Get
                Return _Datum_von
            End Get
        End Property

        Public ReadOnly Property Festschreibung() As Boolean
            Get
                Return _Festschreibung
            End Get
        End Property

        Public ReadOnly Property GegenkontoStattLieferantenNr As Boolean
            Get
                Return _GegenkontoStattLiefeNr
            End Get
        End Property

        Public ReadOnly Property GutschriftExportieren() As Boolean
            Get
                Return _GutschriftExportieren
            End Get
        End Property

        Public ReadOnly Property Kostenstelle1() As String
            Get
                Return _Kostenstelle1
            End Get
        End Property

        Public ReadOnly Property Kostenstelle2() As String
            Get
                Return _Kostenstelle2
            End Get
        End Property

        Public ReadOnly Property Kreditoren() As Boolean
            Get
                Return _Kreditoren
            End Get
        End Property

        Public ReadOnly Property KundenNrBis() As String
            Get
                Return _KundenNrBis
            End Get
        End Property

        ''' <summary>
        ''' Private, like Sachkontenlaenge and KundenNrSachKontoAuffuellen, because only the read
        ''' methods and the header need these values.
        ''' </summary>
        Private ReadOnly Property KundenNrNachSachkonto() As Boolean
            Get
                Return _KundenNrNachSachkonto
            End Get
        End Property

        Private ReadOnly Property KundenNrSachKontoAuffuellen() As Boolean
            Get
                Return _KundenNrSachkontoAuffuellen
            End Get
        End Property

        Public ReadOnly Property KundenNrVon() As String
            Get
                Return _KundenNrVon
            End Get
        End Property

        Public ReadOnly Property MandantenNr() As String
            Get
                Return _MandantenNr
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

        Private ReadOnly Property Sachkontenlaenge() As Integer
            Get
                Return _SachkontenLaenge
            End Get
        End Property

        Public ReadOnly Property StandardBankKonto() As String
            Get
                Return _StandardBankKonto
            End Get
        End Property

        Public ReadOnly Property WJ_Beginn() As String
            Get
                Return _WJ_Beginn
            End Get
        End Property

        Public ReadOnly Property WKZ() As String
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

        ''' <summary>
        ''' Selects which amount from BuchungsStapelZusatz a row carries. Only the customer path
        ''' produces Minderung rows, and TabellenZeileErzeugenLieferanten has no case for Minderung.
        ''' </summary>
        Private Enum EnumBetrag
            Umsatz
            Skonto
            Minderung
        End Enum

        ''' <summary>
        ''' Only stores the arguments and reads WKZ from AppSettings; nothing touches the database
        ''' until AusDBLesen runs. The range and date arguments stay text and reach the repositories
        ''' and CDate unchanged.
        ''' </summary>
        Public Sub New(pDA As DataAccess,
                       penuDATEVVersion As EnumDATEVVersion,
                       pbolKreditoren As Boolean,
                       pstrBeraterNr As String,
                       pstrMandantenNr As String,
                       pstrWJ_Beginn As String,
                       pintSachkontenLaenge As Integer,
                       pblnKundenNrNachSachkonto As Boolean,
                       pstrKundenNrVon As String,
                       pstrKundenNrBis As String,
                       pstrDatumVon As String,
                       pstrDatumBis As String,
                       pstrBezBuchungsstapel As String,
                       pstrKostenstelle1 As String,
                       pstrKostenstelle2 As String,
                       pstrBuchungstext As String,
                       pblnZahlungExportieren As Boolean,
                       pblnGutschriftExportieren As Boolean,
                       pblnZahlungKontoGegenKontoTauschen As Boolean,
                       pblnRechGutGegenKontoTauschen As Boolean,
                       pblnBeiSchlussRechnungNurRestbetrag As Boolean,
                       pblnGegenKontoStattLieferantNr As Boolean,
                       pstrStandardBankKonto As String,
                       pblnKundenNrSachkontoAuffuellen As Boolean,
                       pblnBuchungstypUebergabe As Boolean,
                       pblnMitBelegen As Boolean,
                       pblnFestschreibung As Boolean,
                       pblnAusgabeBemerkung As Boolean,
                       pblnBeiZahlungTRKundenkontoStattErloese As Boolean)

            ' VB requires MyBase.New to be the first statement of a constructor. It hands the
            ' format version and the Buchungsstapel category to the base class before any field
            ' here is set.
            MyBase.New(penuDATEVVersion, EnumDATEVDatenkategorie.Buchungsstapel)

            _DA = pDA
            _Kreditoren = pbolKreditoren
            _BeraterNr = pstrBeraterNr
            _MandantenNr = pstrMandantenNr
            _WJ_Beginn = pstrWJ_Beginn
            _SachkontenLaenge = pintSachkontenLaenge
            _KundenNrNachSachkonto = pblnKundenNrNachSachkonto
            _KundenNrSachkontoAuffuellen = pblnKundenNrSachkontoAuffuellen

            ' Base-class formatting settings for this table: dates as day, month and year without
            ' separators, and a dot as the thousands separator.
            DatumsFormat = "ddMMyyyy"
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
            _AusgabeBemerkung = pblnAusgabeBemerkung
            _BeiZahlungTRKundenkontoStattErloese = pblnBeiZahlungTRKundenkontoStattErloese
            _WKZ = AppSettings.WKZ

        End Sub


        ''' <summary>
        ''' Entry point called through the base class. It chooses one path by Kreditoren, so a
        ''' single instance only ever exports customers or only suppliers.
        ''' </summary>
        Protected Overrides Sub AusDBLesen()
            Try
                If Kreditoren Then
                    AusDBLesenLieferanten()
                Else
                    AusDBLesenKunden()
                End If

            Catch ex As Exception
                ' Both read methods already catch and display their own exceptions, so this
                ' handler only sees what escapes the dispatch itself.
                CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            End Try
        End Sub

        ''' <summary>
        ''' Turns customer bookings into rows. The lookup lists are loaded once before the loop.
        ''' Each booking then gets its customer account, bank account, optional invoice reference,
        ''' project fields, VAT-based accounts, Buchungstyp and USt key, and adds one row for an
        ''' invoice or up to three rows for a payment.
        ''' </summary>
        Private Sub AusDBLesenKunden()
            Try

                ' Cleared first, so an early Exit Sub before the loop leaves an empty table. An
                ' Exit Sub inside the loop keeps the rows added up to that point.
                Tabelle.Clear()

                Dim BLRepository As New BuchungenKundenRepository(DA)

                ' Each repository call reports failure through strErrMsg. The checks after each
                ' call rely on the value being empty whenever execution gets past a check, which
                ' is why it is not reset before the next call.
                Dim strErrMsg As String = ""

                ' The main selection: the customer range, the date range and the two export flags
                ' all go to the repository, which returns the bookings to export in the order this
                ' loop processes them.
                Dim listKnd As List(Of BuchungenKunden) = BLRepository.GetListByRange(_KundenNrVon,
                                                                                      _KundenNrBis,
                                                                                      _Datum_von,
                                                                                      _Datum_bis,
                                                                                      _ZahlungExportieren,
                                                                                      _GutschriftExportieren,
                                                                                      strErrMsg)

                If Not String.IsNullOrEmpty(strErrMsg) Then
                    Dim strMsg As String = "Fehler beim Lesen der Buchungsdaten Kunden aus der Datenbank"
                    CdMsgBox.ShowMsg(strMsg, "Fehlermeldung", strMsg & vbNewLine & vbNewLine & strErrMsg, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                    Exit Sub
                End If

                ' Bank, FIBU and VAT lists are loaded in full once and searched in memory with
                ' FirstOrDefault for each booking, instead of being queried per booking.
                Dim Bankverbindungen As OPBankverbindungenRepository = New OPBankverbindungenRepository(DA)
                Dim listBank As List(Of OPBankverbindungen) = Bankverbindungen.GetList(strErrMsg)
                If Not String.IsNullOrEmpty(strErrMsg) Then
                    Dim strMsg As String = "Fehler beim Lesen der Bankverbindungsdaten aus der Datenbank"
                    CdMsgBox.ShowMsg(strMsg, "Fehlermeldung", strMsg & vbNewLine & vbNewLine & strErrMsg, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                    Exit Sub
                End If

                ' The Kunde address group keeps supplier FIBU entries out of this list; entries
                ' are matched by KundenNr below.
                Dim fibuRepository As FIBURepository = New FIBURepository(DA, EnumAdressgruppe.Kunde)
                Dim listFibu As List(Of FIBU) = fibuRepository.GetList(strErrMsg)
                If Not String.IsNullOrEmpty(strErrMsg) Then
                    Dim strMsg As String = "Fehler beim Lesen der FIBU-Daten aus der Datenbank"
                    CdMsgBox.ShowMsg(strMsg, "Fehlermeldung", strMsg & vbNewLine & vbNewLine & strErrMsg, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                    Exit Sub
                End If

                ' The first entry of this list is the default rate whenever a booking or its
                ' invoice has no numeric MWST. If the list is empty, First throws and the Catch at
                ' the end of the method stops the export.
                Dim mwst As FirmenMWStRepository = New FirmenMWStRepository(DA)
                Dim listMWSt As List(Of FirmenMWSt) = mwst.GetList(strErrMsg)
                If Not String.IsNullOrEmpty(strErrMsg) Then
                    Dim strMsg As String = "Fehler beim Lesen der FirmenMwSt-Daten aus der Datenbank"
                    CdMsgBox.ShowMsg(strMsg, "Fehlermeldung", strMsg & vbNewLine & vbNewLine & strErrMsg, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                    Exit Sub
                End If

                ' Set once before the loop, because the setting is the same for every booking of
                ' this run.
                BuchungsStapelZusatz.BeiSchlussRechnungNurRest = BeiSchlussRechnungNurRestbetrag

                '''''''''''''''''''''''''''''''''
                ''    DATEN AUSLESEN           ''
                '''''''''''''''''''''''''''''''''

                For Each BuchungsStapelKunden As BuchungenKunden In listKnd

                    ' Must be assigned first in each pass. The row builder reads this booking's
                    ' amounts, texts and Belegfelder from BuchungsStapelZusatz, not from the
                    ' booking passed to it.
                    BuchungsStapelZusatz.BuchungsStapelKunden = BuchungsStapelKunden

                    Dim KD_Konto As String = ""
                    ' The customer account comes from the FIBU entry when one exists: a non-zero
                    ' Gegenkonto is used verbatim. Otherwise, and also when no entry exists, the
                    ' customer number is used, after the optional +1000000 and the optional cut to
                    ' Sachkontenlaenge + 1 characters.
                    Dim Fibudata As FIBU = listFibu.FirstOrDefault(Function(f) f.KundenNr = BuchungsStapelKunden.KundenNr)
                    If Not IsNothing(Fibudata) Then
                        If Fibudata.Gegenkonto <> 0 Then
                            KD_Konto = Fibudata.Gegenkonto.ToString
                        Else
                            KD_Konto = Fibudata.KundenNr.ToString

                            ' 1000000 hinzu addieren, sofern die Kunden-Nummer aufgefüllt werden soll
                            If KundenNrSachKontoAuffuellen AndAlso IsNumeric(KD_Konto) Then
                                ' IsNumeric guards CLng, which would throw on a non-numeric
                                ' number. The sum is turned back into text because the cut below
                                ' works on characters.
                                KD_Konto = CStr(CLng(KD_Konto) + 1000000)
                            End If

                            ' NUR letzten Stellen gemäß der eingestellten Sachkontenlänge zur Kunden-Nummer anzeigen
                            If KundenNrNachSachkonto Then
                                ' Right returns the whole string when it is shorter than the
                                ' requested length, so short numbers pass unchanged.
                                KD_Konto = Right(KD_Konto, Sachkontenlaenge + 1)
                            End If
                        End If
                    Else
                        KD_Konto = BuchungsStapelKunden.KundenNr.ToString

                        ' 1000000 hinzu addieren, sofern die Kunden-Nummer aufgefüllt werden soll
                        If KundenNrSachKontoAuffuellen AndAlso IsNumeric(KD_Konto) Then
                            KD_Konto = CStr(CLng(KD_Konto) + 1000000)
                        End If

                        ' NUR letzten Stellen gemäß der eingestellten Sachkontenlänge zur Kunden-Nummer anzeigen
                        If KundenNrNachSachkonto Then
                            KD_Konto = Right(KD_Konto, Sachkontenlaenge + 1)
                        End If
                    End If

                    Dim BLZ_Kto As String = ""
                    ' The bank is matched by its short name (Kürzel). The first entry with that
                    ' name wins.
                    Dim BankverbindungsData As OPBankverbindungen = listBank.FirstOrDefault(Function(f) f.Kürzel = BuchungsStapelKunden.Bank)
                    If Not IsNothing(BankverbindungsData) Then
                        ' Prüfen, ob DATEV-Konto eingetragen, nur dann übernehmen
                        If Not String.IsNullOrEmpty(BankverbindungsData.DATEVKonto) And BankverbindungsData.DATEVKonto <> "0" Then
                            BLZ_Kto = BankverbindungsData.DATEVKonto
                        Else
                            BLZ_Kto = StandardBankKonto
                        End If
                    Else
                        BLZ_Kto = StandardBankKonto
                    End If

                    ' bln is only looked up for payments. For every other Buchungsart it stays
                    ' Nothing, and the VAT code below does not read it.
                    Dim bln As BuchungenKunden = Nothing
                    If BuchungsStapelKunden.Buchungsart = "Zahlung" Or BuchungsStapelKunden.Buchungsart = "GewährZahlung" Then
                        ' Fetches the bookings of the same customer, project and invoice number,
                        ' so that the payment can inherit the VAT rate and RechnungsKZ of the
                        ' invoice it settles.
                        Dim listTempBln As List(Of BuchungenKunden) = BLRepository.GetListByRechNrPrjNr(BuchungsStapelKunden.KundenNr, BuchungsStapelKunden.ProjektNr, BuchungsStapelKunden.RechnungsNr, strErrMsg)

                        If Not String.IsNullOrEmpty(strErrMsg) Then
                            Dim strMsg As String = "Fehler beim Lesen der Buchungsdaten zur Zahlung aus der Datenbank"
                            CdMsgBox.ShowMsg(strMsg, "Fehlermeldung", strMsg & vbNewLine & vbNewLine & strErrMsg, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                            Exit Sub
                        End If

                        ' Takes the first Rechnung or Gutschrift with the same RechnungsNr as the
                        ' payment's invoice. If none exists, bln stays Nothing, and the payment
                        ' later uses the default VAT rate and RechnungsKZ 0.
                        bln = listTempBln.FirstOrDefault(Function(f) (f.Buchungsart = "Rechnung" Or f.Buchungsart = "Gutschrift") And f.RechnungsNr = BuchungsStapelKunden.RechnungsNr)
                    End If

                    ' Only a Rechnung or Gutschrift with RechnungsKZ 3 triggers this, and only
                    ' when the full amount of a Schlussrechnung is exported. And and AndAlso have
                    ' equal precedence here, so all three conditions must hold.
                    If Not BeiSchlussRechnungNurRestbetrag And (BuchungsStapelKunden.Buchungsart = "Rechnung" Or BuchungsStapelKunden.Buchungsart = "Gutschrift") AndAlso BuchungsStapelKunden.RechnungsKZ = 3 Then
                        strErrMsg = ""

                        ' Rereads the customer range from a fixed early start date up to
                        ' Datum_bis, so that invoices of the project from before the export period
                        ' count toward the total.
                        Dim listTempBln As List(Of BuchungenKunden) = BLRepository.GetListByRange(_KundenNrVon, _KundenNrBis, "01.01.1900", _Datum_bis, _ZahlungExportieren, _GutschriftExportieren, strErrMsg)

                        If Not String.IsNullOrEmpty(strErrMsg) Then
                            Dim strMsg As String = "Fehler beim Lesen der Buchungsdaten Kunden aus der Datenbank"
                            CdMsgBox.ShowMsg(strMsg, "Fehlermeldung", strMsg & vbNewLine & vbNewLine & strErrMsg, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                            Exit Sub
                        End If

                        ' Keeps only Rechnung and Gutschrift bookings of the same project and
                        ' customer; payments in the reread list are left out of the total.
                        Dim liste As IEnumerable(Of BuchungenKunden) = listTempBln.Where(Function(b) b.ProjektNr = BuchungsStapelKunden.ProjektNr And
                                                                                                     b.KundenNr = BuchungsStapelKunden.KundenNr And
                                                                                                    (b.Buchungsart = "Rechnung" Or b.Buchungsart = "Gutschrift"))

                        ' Sums the stored amounts, so credit notes count with their own sign. For
                        ' example, Teilrechnungen of 1000 and 2000 plus a Schlussrechnung of 500,
                        ' all up to Datum_bis, give 3500.
                        BuchungsStapelZusatz.GesamtBetragBeiSchlussRechnung = liste.Sum(Function(b) b.Betrag)
                    End If

                    ' The first character of ProjektNr selects the source: P reads from the Projek
                    ' tables, R from Repara. The rest is the key, so P1234 queries PrjNr 1234.
                    ' Left returns an empty string for Nothing, so a booking without a ProjektNr
                    ' skips both lookups. The project fields are cleared first, so a booking whose
                    ' project is not found carries none of the previous booking's.
                    BuchungsStapelZusatz.RepPrjSuchbegriff = ""
                    BuchungsStapelZusatz.RepPrjBezeichnung = ""
                    BuchungsStapelZusatz.BNr = ""
                    BuchungsStapelZusatz.Projektart = ""
                    BuchungsStapelZusatz.Sachbearbeiter = ""
                    BuchungsStapelZusatz.WartungsPrjNr = ""
                    If Left(BuchungsStapelKunden.ProjektNr, 1) = "P" Then
                        ' Only the key goes in as a parameter. The table names come from
                        ' DA.GetTableName and are joined into the text, with Vormaske2 linked by
                        ' PrjNr = PrjNr2.
                        Dim SQL As String = "Select PrjNr, PrjSuchbegriff, PrjBezeichnung, BNr, ProjektArt, Sachbearbeiter, WartungPrjNr " &
                                            "From " & DA.GetTableName("Projek", "Vormaske") & " " &
                                            "INNER JOIN " & DA.GetTableName("Projek", "Vormaske2") & " ON " &
                                                    DA.GetTableName("Projek", "Vormaske") & ".PrjNr = " &
                                                    DA.GetTableName("Projek", "Vormaske2") & ".PrjNr2 " &
                                                    " Where PrjNr = @PrjNr"

                        Dim myParameters As New Dictionary(Of String, Object)
                        With myParameters
                            .Add("PrjNr", BuchungsStapelKunden.ProjektNr.Substring(1))
                        End With

                        Dim dsNr3 As DataSet = DA.DBSelectDS("Projek", SQL, myParameters)
                        ' Only the first returned row is used. If none is returned, the fields
                        ' keep the empty values set just above.
                        If dsNr3.Tables(0).Rows.Count > 0 Then
                            Dim drNr3 As DataRow = dsNr3.Tables(0).Rows(0)
                            BuchungsStapelZusatz.RepPrjSuchbegriff = DataAccess.CStr(drNr3.Item("PrjSuchbegriff"))
                            BuchungsStapelZusatz.RepPrjBezeichnung = DataAccess.CStr(drNr3.Item("PrjBezeichnung"))
                            BuchungsStapelZusatz.BNr = DataAccess.CStr(drNr3.Item("BNr"))
                            BuchungsStapelZusatz.Projektart = DataAccess.CStr(drNr3.Item("Projektart"))
                            BuchungsStapelZusatz.Sachbearbeiter = DataAccess.CStr(drNr3.Item("Sachbearbeiter"))

                            ' Only project bookings fill WartungsPrjNr; the repair branch below
                            ' sets it to an empty string.
                            BuchungsStapelZusatz.WartungsPrjNr = DataAccess.CStr(drNr3.Item("WartungPrjNr"))
                        End If
                    ElseIf Left(BuchungsStapelKunden.ProjektNr, 1) = "R" Then
                        Dim SQL As String = "Select RepNr, RepBezeichnung, RepSuchbegriff, BNr, Sachbearbeiter " &
                                            "From " & DA.GetTableName("Repara", "Vormaske") &
                                            " Where RepNr = @RepNr"

                        Dim myParameters As New Dictionary(Of String, Object)
                        With myParameters
                            .Add("RepNr", BuchungsStapelKunden.ProjektNr.Substring(1))
                        End With

                        Dim dsNr3 As DataSet = DA.DBSelectDS("Repara", SQL, myParameters)
                        If dsNr3.Tables(0).Rows.Count > 0 Then
                            Dim drNr3 As DataRow = dsNr3.Tables(0).Rows(0)
                            BuchungsStapelZusatz.RepPrjSuchbegriff = DataAccess.CStr(drNr3.Item("RepSuchbegriff"))
                            BuchungsStapelZusatz.RepPrjBezeichnung = DataAccess.CStr(drNr3.Item("RepBezeichnung"))
                            BuchungsStapelZusatz.BNr = DataAccess.CStr(drNr3.Item("BNr"))
                            BuchungsStapelZusatz.Sachbearbeiter = DataAccess.CStr(drNr3.Item("Sachbearbeiter"))
                            BuchungsStapelZusatz.WartungsPrjNr = ""
                        End If
                    End If


                    ' Starting values for a payment with no invoice found: a RechnungsKZ of 0
                    ' selects the EKonto revenue account and Buchungstyp SO below.
                    Dim dblMwSt As Double = 0
                    Dim intSonstRestBeiSchlussRechnung As Integer = 0

                    Dim MinderungKonto As String = ""
                    Dim SKontoKonto As String = ""
                    Dim VKontoKunde As String = ""

                    If BuchungsStapelKunden.Buchungsart = "Rechnung" Or BuchungsStapelKunden.Buchungsart = "Gutschrift" Or BuchungsStapelKunden.Buchungsart = "Gewährleistung" Then
                        ' A Rechnung, Gutschrift or Gewährleistung uses its own MWST when that
                        ' value is numeric, and otherwise the first rate of the company VAT list.
                        ' Its own RechnungsKZ decides the revenue account.
                        If IsNothing(BuchungsStapelKunden.MWST) Or Not IsNumeric(BuchungsStapelKunden.MWST) Then
                            Dim mwData As FirmenMWSt = listMWSt.First
                            dblMwSt = mwData.MWSt
                        Else
                            dblMwSt = BuchungsStapelKunden.MWST
                        End If
                        intSonstRestBeiSchlussRechnung = BuchungsStapelKunden.RechnungsKZ
                    ElseIf BuchungsStapelKunden.Buchungsart = "Zahlung" Or BuchungsStapelKunden.Buchungsart = "GewährZahlung" Then

                        ' A payment takes both the VAT rate and RechnungsKZ from its invoice.
                        ' Without an invoice it keeps RechnungsKZ 0 and the default rate.
                        If IsNothing(bln) Then
                            Dim mwData As FirmenMWSt = listMWSt.First
                            dblMwSt = mwData.MWSt
                        Else
                            If Not IsNumeric(bln.MWST) Then
                                Dim mwData As FirmenMWSt = listMWSt.First
                                dblMwSt = mwData.MWSt
                            Else
                                dblMwSt = bln.MWST
                            End If
                            intSonstRestBeiSchlussRechnung = bln.RechnungsKZ
                        End If
                    End If
                    ' The VAT entry is found by an exact Double comparison with the rate. If no
                    ' entry has that rate, all three accounts stay empty and the check below stops
                    ' the export.
                    Dim Mwstdaten As FirmenMWSt = listMWSt.FirstOrDefault(Function(f) f.MWSt = dblMwSt)
                    If Not IsNothing(Mwstdaten) Then
                        ' RechnungsKZ chooses the revenue account. A value outside 0 to 3 leaves
                        ' VKontoKunde empty, which also ends in the abort below.
                        Select Case intSonstRestBeiSchlussRechnung
                            Case 0, 1
                                'Einzelrechnung, Sonstige Rechnung
                                VKontoKunde = Mwstdaten.EKonto.ToString
                            Case 2
                                'Teilrechnung
                                VKontoKunde = Mwstdaten.TRKonto.ToString
                            Case 3
                                'Schlussrechnung
                                VKontoKunde = Mwstdaten.SRKonto.ToString
                        End Select
                        ' The Skonto and Minderung accounts come from the same VAT entry as the
                        ' revenue account, whatever the RechnungsKZ.
                        SKontoKonto = Mwstdaten.SKonto.ToString
                        MinderungKonto = Mwstdaten.MinKonto.ToString
                    End If

                    ' Prüfen, ob EKonto oder TRKonto gefüllt ist, ansonsten Abbruch
                    If String.IsNullOrEmpty(VKontoKunde) Or VKontoKunde = "0" Then
                        ' An empty or "0" revenue account means the VAT settings lack that
                        ' account. After the message, the End statement ends the whole application
                        ' at once, not just this export, and the Catch below never runs.
                        Dim strMsg As String = "Prüfen Sie die DATEV-Konten-Einstellungen" & vbCrLf &
                                               "zur Mehrwertsteuer (" & dblMwSt.ToString & " % )" & vbCrLf &
                                               "in den Firmendaten." & vbCrLf &
                                               "Der Export wird abgebrochen"
                        CdMsgBox.ShowMsg(strMsg, "Fehlermeldung", strMsg & vbNewLine & vbNewLine & strErrMsg, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                        End
                    End If
                    ' For payments the code depends on the invoice's RechnungsKZ: 0 gives SO, 1
                    ' and 3 give SG, 2 gives AG. Other values leave Buchungstyp as it was.
                    If BuchungsStapelKunden.Buchungsart = "Zahlung" Or BuchungsStapelKunden.Buchungsart = "GewährZahlung" Then
                        Select Case intSonstRestBeiSchlussRechnung
                            Case 0
                                BuchungsStapelZusatz.Buchungstyp = "SO"
                            Case 1, 3
                                BuchungsStapelZusatz.Buchungstyp = "SG"
                            Case 2
                                BuchungsStapelZusatz.Buchungstyp = "AG"
                        End Select
                    End If
                    ' For invoice-type bookings: 0 gives SO, 1 and 3 give SR, 2 gives AA. A
                    ' printed UStG 13b notice forces key 46 whatever the rate.
                    If BuchungsStapelKunden.Buchungsart = "Rechnung" Or BuchungsStapelKunden.Buchungsart = "Gutschrift" Or BuchungsStapelKunden.Buchungsart = "Gewährleistung" Then
                        Select Case intSonstRestBeiSchlussRechnung
                            Case 0
                                BuchungsStapelZusatz.Buchungstyp = "SO"
                            Case 1, 3
                                BuchungsStapelZusatz.Buchungstyp = "SR"
                            Case 2
                                BuchungsStapelZusatz.Buchungstyp = "AA"
                        End Select
                        If BuchungsStapelKunden.UStG13bHinweisGedruckt Then
                            BuchungsStapelZusatz.UStSchluessel = 46
                        Else
                            ' Exact comparisons: a rate of 19 gives key 9 for a Teilrechnung and 3
                            ' otherwise, and a rate of 0 gives key 1. Any other rate does not
                            ' assign UStSchluessel here.
                            If dblMwSt = 19 Then
                                If intSonstRestBeiSchlussRechnung = 2 Then
                                    BuchungsStapelZusatz.UStSchluessel = 9
                                Else
                                    BuchungsStapelZusatz.UStSchluessel = 3
                                End If
                            ElseIf dblMwSt = 0 Then
                                BuchungsStapelZusatz.UStSchluessel = 1
                            End If
                        End If
                    End If

                    ' This starting dictionary is replaced by the one each
                    ' TabellenZeileErzeugenKunden call returns, so every added row is its own
                    ' object.
                    Dim newRowTab As New System.Collections.Generic.Dictionary(Of String, Object)

                    If BuchungsStapelKunden.Buchungsart = "Zahlung" Or BuchungsStapelKunden.Buchungsart = "GewährZahlung" Then
                        ' Without the swap, a payment books the bank as Konto against the customer
                        ' account, or against the Teilrechnung revenue account when RechnungsKZ is
                        ' 2 and _BeiZahlungTRKundenkontoStattErloese is off. The swap exchanges
                        ' the two sides.
                        If _ZahlungKontoGegenkontoTauschen Then
                            If intSonstRestBeiSchlussRechnung = 2 And Not _BeiZahlungTRKundenkontoStattErloese Then
                                BuchungsStapelZusatz.Konto = VKontoKunde
                                BuchungsStapelZusatz.Gegenkonto = BLZ_Kto
                            Else
                                BuchungsStapelZusatz.Konto = KD_Konto
                                BuchungsStapelZusatz.Gegenkonto = BLZ_Kto
                            End If
                        Else
                            If intSonstRestBeiSchlussRechnung = 2 And Not _BeiZahlungTRKundenkontoStattErloese Then
                                BuchungsStapelZusatz.Konto = BLZ_Kto
                                BuchungsStapelZusatz.Gegenkonto = VKontoKunde
                            Else
                                BuchungsStapelZusatz.Konto = BLZ_Kto
                                BuchungsStapelZusatz.Gegenkonto = KD_Konto
                            End If
                        End If

                        ' Emits the payment row first and then, only for non-zero amounts, a
                        ' Skonto row and a Minderung row. The order matters because steps 2 and 3
                        ' overwrite the account that step 1 wrote.
                        For i As Integer = 1 To 3
                            Select Case i
                                Case 1 ' Umsatz
                                    newRowTab = TabellenZeileErzeugenKunden(BuchungsStapelKunden, EnumBetrag.Umsatz)
                                    Tabelle.Add(newRowTab)
                                Case 2 ' Skonto
                                    ' Replaces only the side that held the bank account. For
                                    ' example, without the swap, Konto bank against Gegenkonto
                                    ' customer becomes Konto Skonto account against the same
                                    ' customer account.
                                    If BuchungsStapelZusatz.SkontoBetragKunden <> 0 Then
                                        If _ZahlungKontoGegenkontoTauschen Then
                                            BuchungsStapelZusatz.Gegenkonto = SKontoKonto
                                        Else
                                            BuchungsStapelZusatz.Konto = SKontoKonto
                                        End If

                                        newRowTab = TabellenZeileErzeugenKunden(BuchungsStapelKunden, EnumBetrag.Skonto)
                                        Tabelle.Add(newRowTab)
                                    End If
                                Case 3 ' Minderung
                                    ' Overwrites the same side again, which may now hold the
                                    ' Skonto account. The earlier rows are already in Tabelle, so
                                    ' they keep their accounts.
                                    If BuchungsStapelZusatz.MinderungBetragKunden <> 0 Then
                                        If _ZahlungKontoGegenkontoTauschen Then
                                            BuchungsStapelZusatz.Gegenkonto = MinderungKonto
                                        Else
                                            BuchungsStapelZusatz.Konto = MinderungKonto
                                        End If

                                        newRowTab = TabellenZeileErzeugenKunden(BuchungsStapelKunden, EnumBetrag.Minderung)
                                        Tabelle.Add(newRowTab)
                                    End If
                            End Select
                        Next
                    ElseIf BuchungsStapelKunden.Buchungsart = "Rechnung" Or BuchungsStapelKunden.Buchungsart = "Gutschrift" Or BuchungsStapelKunden.Buchungsart = "Gewährleistung" Then
                        ' Invoice-type bookings produce exactly one row: the revenue account
                        ' against the customer account, or the reverse when swapped. Bookings
                        ' whose Buchungsart matches neither branch add no row.
                        If _RechGutKontoGegenkontoTauschen Then
                            BuchungsStapelZusatz.Konto = KD_Konto
                            BuchungsStapelZusatz.Gegenkonto = VKontoKunde
                        Else
                            BuchungsStapelZusatz.Konto = VKontoKunde
                            BuchungsStapelZusatz.Gegenkonto = KD_Konto
                        End If

                        newRowTab = TabellenZeileErzeugenKunden(BuchungsStapelKunden, EnumBetrag.Umsatz)
                        Tabelle.Add(newRowTab)
                    End If
                Next

            Catch ex As Exception
                CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            End Try
        End Sub

        ''' <summary>
        ''' Turns supplier bookings into rows. It loads the same lookup lists as the customer path,
        ''' splits the booking's stored DATEV account into account and booking key, and emits one
        ''' row for an invoice or credit note, or a payment row plus an optional Skonto row.
        ''' </summary>
        Private Sub AusDBLesenLieferanten()
            Try

                ' As on the customer side, an Exit Sub inside the loop keeps the rows already
                ' added.
                Tabelle.Clear()

                Dim BLRepository As New BuchungenLieferantenRepository(DA)

                Dim strErrMsg As String = ""

                ' The customer number range is reused here as the supplier number range.
                Dim listKnd As List(Of BuchungenLieferanten) = BLRepository.GetListByRange(_KundenNrVon,
                                                                                      _KundenNrBis,
                                                                                      _Datum_von,
                                                                                      _Datum_bis,
                                                                                       _ZahlungExportieren,
                                                                                      _GutschriftExportieren,
                                                                                       strErrMsg)

                If Not String.IsNullOrEmpty(strErrMsg) Then
                    Dim strMsg As String = "Fehler beim Lesen der Buchungsdaten Kunden aus der Datenbank"
                    CdMsgBox.ShowMsg(strMsg, "Fehlermeldung", strMsg & vbNewLine & vbNewLine & strErrMsg, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                    Exit Sub
                End If

                Dim Bankverbindungen As OPBankverbindungenRepository = New OPBankverbindungenRepository(DA)
                Dim listBank As List(Of OPBankverbindungen) = Bankverbindungen.GetList(strErrMsg)
                If Not String.IsNullOrEmpty(strErrMsg) Then
                    Dim strMsg As String = "Fehler beim Lesen der Bankverbindungsdaten aus der Datenbank"
                    CdMsgBox.ShowMsg(strMsg, "Fehlermeldung", strMsg & vbNewLine & vbNewLine & strErrMsg, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                    Exit Sub
                End If

                ' Loaded for the Lieferant address group, but only read when
                ' GegenkontoStattLieferantenNr is set.
                Dim fibuRepository As FIBURepository = New FIBURepository(DA, EnumAdressgruppe.Lieferant)
                Dim listFibu As List(Of FIBU) = fibuRepository.GetList(strErrMsg)
                If Not String.IsNullOrEmpty(strErrMsg) Then
                    Dim strMsg As String = "Fehler beim Lesen der FIBU-Daten aus der Datenbank"
                    CdMsgBox.ShowMsg(strMsg, "Fehlermeldung", strMsg & vbNewLine & vbNewLine & strErrMsg, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                    Exit Sub
                End If

                Dim mwst As FirmenMWStRepository = New FirmenMWStRepository(DA)
                Dim listMWSt As List(Of FirmenMWSt) = mwst.GetList(strErrMsg)
                If Not String.IsNullOrEmpty(strErrMsg) Then
                    Dim strMsg As String = "Fehler beim Lesen der FirmenMwSt-Daten aus der Datenbank"
                    CdMsgBox.ShowMsg(strMsg, "Fehlermeldung", strMsg & vbNewLine & vbNewLine & strErrMsg, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                    Exit Sub
                End If


                '''''''''''''''''''''''''''''''''
                ''    DATEN AUSLESEN           ''
                '''''''''''''''''''''''''''''''''

                For Each BuchungsStapelLieferant As BuchungenLieferanten In listKnd

                    ' Gives BuchungsStapelZusatz the current booking before any amount, text or
                    ' Belegfeld is read from it for this supplier's rows.
                    BuchungsStapelZusatz.BuchungsStapelLieferanten = BuchungsStapelLieferant

                    Dim BLZ_Kto As String = ""
                    ' Bank account as on the customer side: the DATEVKonto of the bank found by
                    ' short name, or StandardBankKonto when that is missing, empty or "0".
                    Dim BankverbindungsData As OPBankverbindungen = listBank.FirstOrDefault(Function(f) f.Kürzel = BuchungsStapelLieferant.Bank)
                    If Not IsNothing(BankverbindungsData) Then
                        ' Prüfen, ob DATEV-Konto eingetragen, nur dann übernehmen
                        If Not String.IsNullOrEmpty(BankverbindungsData.DATEVKonto) And BankverbindungsData.DATEVKonto <> "0" Then
                            BLZ_Kto = BankverbindungsData.DATEVKonto
                        Else
                            BLZ_Kto = StandardBankKonto
                        End If
                    Else
                        BLZ_Kto = StandardBankKonto
                    End If

                    ' Unlike the customer query, this one reads only the Vormaske table and fills
                    ' no WartungsPrjNr.
                    If Left(BuchungsStapelLieferant.ProjektNr, 1) = "P" Then
                        Dim SQL As String = "Select PrjNr, PrjSuchbegriff, PrjBezeichnung, BNr, ProjektArt, Sachbearbeiter " &
                                            "From " & DA.GetTableName("Projek", "Vormaske") &
                                            " Where PrjNr = @PrjNr"

                        Dim myParameters As New Dictionary(Of String, Object)
                        With myParameters
                            .Add("PrjNr", BuchungsStapelLieferant.ProjektNr.Substring(1))
                        End With

                        Dim dsNr3 As DataSet = DA.DBSelectDS("Projek", SQL, myParameters)
                        If dsNr3.Tables(0).Rows.Count > 0 Then
                            Dim drNr3 As DataRow = dsNr3.Tables(0).Rows(0)
                            BuchungsStapelZusatz.RepPrjSuchbegriff = DataAccess.CStr(drNr3.Item("PrjSuchbegriff"))
                            BuchungsStapelZusatz.RepPrjBezeichnung = DataAccess.CStr(drNr3.Item("PrjBezeichnung"))
                            BuchungsStapelZusatz.BNr = DataAccess.CStr(drNr3.Item("BNr"))
                            BuchungsStapelZusatz.Projektart = DataAccess.CStr(drNr3.Item("Projektart"))
                            BuchungsStapelZusatz.Sachbearbeiter = DataAccess.CStr(drNr3.Item("Sachbearbeiter"))
                        End If
                    ElseIf Left(BuchungsStapelLieferant.ProjektNr, 1) = "R" Then
                        Dim SQL As String = "Select RepNr, RepBezeichnung, RepSuchbegriff, BNr, Sachbearbeiter " &
                                            "From " & DA.GetTableName("Repara", "Vormaske") &
                                            " Where RepNr = @RepNr"

                        Dim myParameters As New Dictionary(Of String, Object)
                        With myParameters
                            .Add("RepNr", BuchungsStapelLieferant.ProjektNr.Substring(1))
                        End With

                        Dim dsNr3 As DataSet = DA.DBSelectDS("Repara", SQL, myParameters)
                        If dsNr3.Tables(0).Rows.Count > 0 Then
                            Dim drNr3 As DataRow = dsNr3.Tables(0).Rows(0)
                            BuchungsStapelZusatz.RepPrjSuchbegriff = DataAccess.CStr(drNr3.Item("RepSuchbegriff"))
                            BuchungsStapelZusatz.RepPrjBezeichnung = DataAccess.CStr(drNr3.Item("RepBezeichnung"))
                            BuchungsStapelZusatz.BNr = DataAccess.CStr(drNr3.Item("BNr"))
                            BuchungsStapelZusatz.Sachbearbeiter = DataAccess.CStr(drNr3.Item("Sachbearbeiter"))
                        End If

                    End If

                    Dim BuchSchluessel As String = ""
                    Dim RestBuchSchluessel As String = ""
                    Dim VKontoRestLiefMiro As String = ""
                    Dim RestSchKaufVKonto As String = ""
                    Dim KD_Konto As String = ""

                    ' Datevkonto2 holds the account in its last four characters and an optional
                    ' booking key in front of them. Select Case True runs the first case that is
                    ' True, so the empty test must come first; the Length tests would throw on
                    ' Nothing.
                    Select Case True
                        Case String.IsNullOrEmpty(BuchungsStapelLieferant.Datevkonto2)
                            ' Auslesen Gegenkonto
                            VKontoRestLiefMiro = BuchungsStapelLieferant.Datevkonto2
                            RestBuchSchluessel = ""
                        Case BuchungsStapelLieferant.Datevkonto2.Length = 4
                            ' Auslesen Gegenkonto
                            VKontoRestLiefMiro = Right(BuchungsStapelLieferant.Datevkonto2, 4)
                            RestBuchSchluessel = ""
                        ' For example, "401500" splits into account "1500" and booking key "40".
                        Case BuchungsStapelLieferant.Datevkonto2.Length > 4
                            ' Auslesen Autom. Buchungsschlüssel
                            VKontoRestLiefMiro = Right(BuchungsStapelLieferant.Datevkonto2, 4)
                            RestBuchSchluessel = Left(BuchungsStapelLieferant.Datevkonto2, Len(BuchungsStapelLieferant.Datevkonto2) - 4)
                        ' Only lengths 1 to 3 reach this case; the value is kept whole as the
                        ' account, with no key.
                        Case Else
                            VKontoRestLiefMiro = BuchungsStapelLieferant.Datevkonto2
                            RestBuchSchluessel = ""
                    End Select

                    KD_Konto = ""
                    ' Only with this flag does a FIBU entry count. Its KundenNr field is compared
                    ' with LieferantNr. A non-zero Gegenkonto is used as it is, and otherwise the
                    ' number is cut like a customer number, without the +1000000 step.
                    If GegenkontoStattLieferantenNr Then
                        Dim FibuData As FIBU = listFibu.FirstOrDefault(Function(f) f.KundenNr = BuchungsStapelLieferant.LieferantNr)
                        If Not IsNothing(FibuData) Then
                            If FibuData.Gegenkonto <> 0 Then
                                KD_Konto = FibuData.Gegenkonto.ToString
                            Else
                                If KundenNrNachSachkonto Then
                                    KD_Konto = Right(FibuData.KundenNr.ToString, Sachkontenlaenge + 1)
                                Else
                                    KD_Konto = FibuData.KundenNr.ToString
                                End If
                            End If
                        Else
                            If KundenNrNachSachkonto Then
                                KD_Konto = Right(BuchungsStapelLieferant.LieferantNr.ToString, Sachkontenlaenge + 1)
                            Else
                                KD_Konto = BuchungsStapelLieferant.LieferantNr.ToString
                            End If
                        End If
                    Else
                        ' Without the flag, the supplier number itself is the account, cut to
                        ' Sachkontenlaenge + 1 characters when KundenNrNachSachkonto is set.
                        If KundenNrNachSachkonto Then
                            KD_Konto = Right(BuchungsStapelLieferant.LieferantNr.ToString, Sachkontenlaenge + 1)
                        Else
                            KD_Konto = BuchungsStapelLieferant.LieferantNr.ToString
                        End If
                    End If

                    ' Payments give up to two rows and invoices or credit notes one; supplier
                    ' bookings of any other Buchungsart add nothing.
                    If BuchungsStapelLieferant.Buchungsart = "Zahlung" Then
                        Dim newRowTab As New System.Collections.Generic.Dictionary(Of String, Object)
                        For i = 1 To 2
                            Select Case i
                                Case 1 ' Umsatz
                                    If ZahlungKontoGegenkontoTauschen Then
                                        BuchungsStapelZusatz.Konto = KD_Konto
                                        BuchungsStapelZusatz.Gegenkonto = BLZ_Kto
                                    Else
                                        BuchungsStapelZusatz.Konto = BLZ_Kto
                                        BuchungsStapelZusatz.Gegenkonto = KD_Konto
                                    End If
                                    ' Cleared so that the payment row does not carry a booking key
                                    ' left in BuchungsStapelZusatz by the previous row.
                                    BuchungsStapelZusatz.Buchungsschlüssel = ""


                                    newRowTab = TabellenZeileErzeugenLieferanten(BuchungsStapelLieferant, EnumBetrag.Umsatz)
                                    Tabelle.Add(newRowTab)

                                Case 2 ' Skonto

                                    ' The referenced invoice is only looked up when there is a
                                    ' Skonto amount, because only its DatevSkontoKonto2 is needed.
                                    If BuchungsStapelZusatz.SkontoBetragLieferanten <> 0 Then
                                        Dim Bln As BuchungenLieferanten = Nothing

                                        ' Looks up the referenced booking number first. Only if
                                        ' that finds nothing does it search by supplier and
                                        ' invoice number, taking the first Rechnung or Gutschrift
                                        ' with the same RechnungsNr.
                                        Bln = BLRepository.GetByBuchungsNr(BuchungsStapelLieferant.BuchungsNrBezug, strErrMsg)

                                        If Not String.IsNullOrEmpty(strErrMsg) Then
                                            Dim strMsg As String = "Fehler beim Lesen der Buchungsdaten zur Zahlung aus der Datenbank"
                                            CdMsgBox.ShowMsg(strMsg, "Fehlermeldung", strMsg & vbNewLine & vbNewLine & strErrMsg, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                                            Exit Sub
                                        End If

                                        If IsNothing(Bln) Then
                                            Dim listTempBln As List(Of BuchungenLieferanten) = BLRepository.GetListByRechNr(BuchungsStapelLieferant.LieferantNr, BuchungsStapelLieferant.RechnungsNr, strErrMsg)

                                            If Not String.IsNullOrEmpty(strErrMsg) Then
                                                Dim strMsg As String = "Fehler beim Lesen der Buchungsdaten zur Zahlung aus der Datenbank"
                                                CdMsgBox.ShowMsg(strMsg, "Fehlermeldung", strMsg & vbNewLine & vbNewLine & strErrMsg, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                                                Exit Sub
                                            End If

                                            Bln = listTempBln.FirstOrDefault(Function(f) (f.Buchungsart = "Rechnung" Or f.Buchungsart = "Gutschrift") And f.RechnungsNr = BuchungsStapelLieferant.RechnungsNr)
                                        End If

                                        ' DatevSkontoKonto2 is split the same way as Datevkonto2:
                                        ' the last four characters are the account, any leading
                                        ' part is the booking key. Without a referenced invoice
                                        ' the account is taken as empty.
                                        Select Case True
                                            Case IsNothing(Bln) OrElse String.IsNullOrEmpty(Bln.DatevSkontoKonto2)
                                                ' Auslesen Gegenkonto
                                                RestSchKaufVKonto = If(IsNothing(Bln), "", Bln.DatevSkontoKonto2)
                                                BuchSchluessel = ""
                                            Case Bln.DatevSkontoKonto2.Length = 4
                                                ' Auslesen Gegenkonto
                                                RestSchKaufVKonto = Right(Bln.DatevSkontoKonto2, 4)
                                                BuchSchluessel = ""
                                            Case Bln.DatevSkontoKonto2.Length > 4
                                                ' Auslesen Autom. Buchungsschlüssel
                                                RestSchKaufVKonto = Right(Bln.DatevSkontoKonto2, 4)
                                                BuchSchluessel = Left(Bln.DatevSkontoKonto2, Len(Bln.DatevSkontoKonto2) - 4)
                                            Case Else
                                                RestSchKaufVKonto = Bln.DatevSkontoKonto2
                                                BuchSchluessel = ""
                                        End Select

                                        ' Both sides are set here, unlike the customer Skonto row:
                                        ' the supplier account against the invoice's Skonto
                                        ' account, or the reverse when swapped.
                                        If ZahlungKontoGegenkontoTauschen Then
                                            BuchungsStapelZusatz.Konto = KD_Konto
                                            BuchungsStapelZusatz.Gegenkonto = RestSchKaufVKonto
                                        Else
                                            BuchungsStapelZusatz.Konto = RestSchKaufVKonto
                                            BuchungsStapelZusatz.Gegenkonto = KD_Konto
                                        End If

                                        ' The key split from DatevSkontoKonto2 goes only to this
                                        ' row; the next payment row clears it again.
                                        BuchungsStapelZusatz.Buchungsschlüssel = BuchSchluessel

                                        newRowTab = TabellenZeileErzeugenLieferanten(BuchungsStapelLieferant, EnumBetrag.Skonto)
                                        Tabelle.Add(newRowTab)
                                    End If

                            End Select
                        Next
                    ElseIf BuchungsStapelLieferant.Buchungsart = "Rechnung" Or BuchungsStapelLieferant.Buchungsart = "Gutschrift" Then
                        Dim newRowTab As System.Collections.Generic.Dictionary(Of String, Object)

                        ' The swap exchanges only the accounts. The booking key from Datevkonto2
                        ' is written the same way in both branches.
                        If RechGutschriftKontoGegenkontoTauschen Then
                            BuchungsStapelZusatz.Konto = KD_Konto
                            BuchungsStapelZusatz.Gegenkonto = VKontoRestLiefMiro
                            BuchungsStapelZusatz.Buchungsschlüssel = RestBuchSchluessel
                        Else
                            BuchungsStapelZusatz.Konto = VKontoRestLiefMiro
                            BuchungsStapelZusatz.Gegenkonto = KD_Konto
                            BuchungsStapelZusatz.Buchungsschlüssel = RestBuchSchluessel
                        End If

                        newRowTab = TabellenZeileErzeugenLieferanten(BuchungsStapelLieferant, EnumBetrag.Umsatz)
                        Tabelle.Add(newRowTab)

                    End If
                Next

            Catch ex As Exception
                CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            End Try


        End Sub

        ''' <summary>
        ''' Lists the columns in Nr order, without gaps from 1 upward. The row builders use these
        ''' Feldname strings verbatim as dictionary keys, including the missing space in
        ''' "Zusatzinformation- Inhalt", so renaming a field here needs the same change in the row
        ''' builders.
        ''' </summary>
        Protected Overrides Function GetFeldBeschreibungen() As List(Of Interfaces.IFeldbeschreibung)

            Dim Items As New List(Of Interfaces.IFeldbeschreibung)

            Try

                ' Built as concrete descriptors, then converted to the interface list the base
                ' class expects.
                Dim lstFbb As New List(Of DATEVFeldbeschreibung)

                With lstFbb
                    ' Only the amount, the debit/credit indicator, both accounts and the document
                    ' date are marked as required; every other column is optional.
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 1, .Feldname = "Umsatz (ohne Soll/Haben-Kz)", .Typ = "Betrag", .Laenge = 10,
                            .NKS = 2, .MaxLaenge = 16, .MussFeld = True})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 2, .Feldname = "Soll/Haben-Kennzeichen", .Typ = "Text", .Laenge = 1,
                            .NKS = 0, .MaxLaenge = 1, .MussFeld = True})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 3, .Feldname = "WKZ Umsatz", .Typ = "Text", .Laenge = 3,
                            .NKS = 0, .MaxLaenge = 3, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 4, .Feldname = "Kurs", .Typ = "Zahl", .Laenge = 4,
                            .NKS = 6, .MaxLaenge = 12, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 5, .Feldname = "Basis-Umsatz", .Typ = "Betrag", .Laenge = 10,
                            .NKS = 2, .MaxLaenge = 16, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 6, .Feldname = "WKZ Basis-Umsatz", .Typ = "Text", .Laenge = 3,
                            .NKS = 0, .MaxLaenge = 3, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 7, .Feldname = "Kontonummer", .Typ = "Konto", .Laenge = 9,
                            .NKS = 0, .MaxLaenge = 9, .MussFeld = True})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 8, .Feldname = "Gegenkonto (ohne BU-Schlüssel)", .Typ = "Konto", .Laenge = 9,
                            .NKS = 0, .MaxLaenge = 9, .MussFeld = True})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 9, .Feldname = "BU-Schlüssel", .Typ = "Text", .Laenge = 2,
                            .NKS = 0, .MaxLaenge = 2, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 10, .Feldname = "Belegdatum", .Typ = "Datum", .Laenge = 8,
                            .NKS = 0, .MaxLaenge = 10, .MussFeld = True})
                    ' Belegfeld 1 is declared with length 36 for the 2018 version and 12
                    ' otherwise; MaxLaenge stays 12 in both.
                    If DATEVVersion = EnumDATEVVersion.DATEV_2018 Then
                        .Add(New DATEVFeldbeschreibung() With {.Nr = 11, .Feldname = "Belegfeld 1", .Typ = "Text", .Laenge = 36,
                            .NKS = 0, .MaxLaenge = 12, .MussFeld = False})
                    Else
                        .Add(New DATEVFeldbeschreibung() With {.Nr = 11, .Feldname = "Belegfeld 1", .Typ = "Text", .Laenge = 12,
                            .NKS = 0, .MaxLaenge = 12, .MussFeld = False})
                    End If
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 12, .Feldname = "Belegfeld 2", .Typ = "Text", .Laenge = 12,
                            .NKS = 0, .MaxLaenge = 12, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 13, .Feldname = "Skonto", .Typ = "Betrag", .Laenge = 8,
                            .NKS = 2, .MaxLaenge = 13, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 14, .Feldname = "Buchungstext", .Typ = "Text", .Laenge = 60,
                            .NKS = 0, .MaxLaenge = 60, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 15, .Feldname = "Postensperre", .Typ = "Zahl", .Laenge = 1,
                            .NKS = 0, .MaxLaenge = 1, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 16, .Feldname = "Diverse Adressnummer", .Typ = "Text", .Laenge = 9,
                            .NKS = 0, .MaxLaenge = 9, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 17, .Feldname = "Geschäftspartnerbank", .Typ = "Zahl", .Laenge = 3,
                            .NKS = 0, .MaxLaenge = 3, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 18, .Feldname = "Sachverhalt", .Typ = "Zahl", .Laenge = 2,
                            .NKS = 0, .MaxLaenge = 2, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 19, .Feldname = "Zinssperre", .Typ = "Zahl", .Laenge = 1,
                            .NKS = 0, .MaxLaenge = 1, .MussFeld = False})
                    ' Filled only by Rechnung and Gutschrift rows when MitBelegen is set.
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 20, .Feldname = "Beleglink", .Typ = "Text", .Laenge = 210,
                        .NKS = 0, .MaxLaenge = 210, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 21, .Feldname = "Beleginfo - Art 1", .Typ = "Text", .Laenge = 20,
                        .NKS = 0, .MaxLaenge = 20, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 22, .Feldname = "Beleginfo - Inhalt 1", .Typ = "Text", .Laenge = 210,
                        .NKS = 0, .MaxLaenge = 210, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 23, .Feldname = "Beleginfo - Art 2", .Typ = "Text", .Laenge = 20,
                        .NKS = 0, .MaxLaenge = 20, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 24, .Feldname = "Beleginfo - Inhalt 2", .Typ = "Text", .Laenge = 210,
                        .NKS = 0, .MaxLaenge = 210, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 25, .Feldname = "Beleginfo - Art 3", .Typ = "Text", .Laenge = 20,
                        .NKS = 0, .MaxLaenge = 20, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 26, .Feldname = "Beleginfo - Inhalt 3", .Typ = "Text", .Laenge = 210,
                        .NKS = 0, .MaxLaenge = 210, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 27, .Feldname = "Beleginfo - Art 4", .Typ = "Text", .Laenge = 20,
                        .NKS = 0, .MaxLaenge = 20, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 28, .Feldname = "Beleginfo - Inhalt 4", .Typ = "Text", .Laenge = 210,
                        .NKS = 0, .MaxLaenge = 210, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 29, .Feldname = "Beleginfo - Art 5", .Typ = "Text", .Laenge = 20,
                        .NKS = 0, .MaxLaenge = 20, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 30, .Feldname = "Beleginfo - Inhalt 5", .Typ = "Text", .Laenge = 210,
                        .NKS = 0, .MaxLaenge = 210, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 31, .Feldname = "Beleginfo - Art 6", .Typ = "Text", .Laenge = 20,
                        .NKS = 0, .MaxLaenge = 20, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 32, .Feldname = "Beleginfo - Inhalt 6", .Typ = "Text", .Laenge = 210,
                        .NKS = 0, .MaxLaenge = 210, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 33, .Feldname = "Beleginfo - Art 7", .Typ = "Text", .Laenge = 20,
                        .NKS = 0, .MaxLaenge = 20, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 34, .Feldname = "Beleginfo - Inhalt 7", .Typ = "Text", .Laenge = 210,
                        .NKS = 0, .MaxLaenge = 210, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 35, .Feldname = "Beleginfo - Art 8", .Typ = "Text", .Laenge = 20,
                        .NKS = 0, .MaxLaenge = 20, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 36, .Feldname = "Beleginfo - Inhalt 8", .Typ = "Text", .Laenge = 210,
                        .NKS = 0, .MaxLaenge = 210, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 37, .Feldname = "Kost 1 - Kostenstelle", .Typ = "Text", .Laenge = 8,
                           .NKS = 0, .MaxLaenge = 8, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 38, .Feldname = "Kost 2 - Kostenstelle", .Typ = "Text", .Laenge = 8,
                           .NKS = 0, .MaxLaenge = 8, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 39, .Feldname = "Kost-Menge", .Typ = "Zahl", .Laenge = 9,
                           .NKS = 2, .MaxLaenge = 14, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 40, .Feldname = "EU-Land u. UStID", .Typ = "Text", .Laenge = 15,
                           .NKS = 0, .MaxLaenge = 15, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 41, .Feldname = "EU-Steuersatz", .Typ = "Zahl", .Laenge = 2,
                           .NKS = 2, .MaxLaenge = 5, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 42, .Feldname = "Abw. Versteuerungsart", .Typ = "Text", .Laenge = 1,
                           .NKS = 0, .MaxLaenge = 1, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 43, .Feldname = "Sachverhalt L+L", .Typ = "Zahl", .Laenge = 3,
                           .NKS = 0, .MaxLaenge = 3, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 44, .Feldname = "Funktionsergänzung L+L", .Typ = "Zahl", .Laenge = 3,
                           .NKS = 0, .MaxLaenge = 3, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 45, .Feldname = "BU 49 Hauptfunktionstyp", .Typ = "Zahl", .Laenge = 1,
                           .NKS = 0, .MaxLaenge = 1, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 46, .Feldname = "BU 49 Hauptfunktionsnummer", .Typ = "Zahl", .Laenge = 2,
                           .NKS = 0, .MaxLaenge = 2, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 47, .Feldname = "BU 49 Funktionsergänzung", .Typ = "Zahl", .Laenge = 3,
                           .NKS = 0, .MaxLaenge = 3, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 48, .Feldname = "Zusatzinformation - Art 1", .Typ = "Text", .Laenge = 20,
                           .NKS = 0, .MaxLaenge = 20, .MussFeld = False})
                    ' Of the Zusatzinformation pairs, only pair 1 is filled, by customer rows with
                    ' a Bemerkung.
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 49, .Feldname = "Zusatzinformation- Inhalt 1", .Typ = "Text", .Laenge = 210,
                           .NKS = 0, .MaxLaenge = 210, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 50, .Feldname = "Zusatzinformation - Art 2", .Typ = "Text", .Laenge = 20,
                           .NKS = 0, .MaxLaenge = 20, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 51, .Feldname = "Zusatzinformation- Inhalt 2", .Typ = "Text", .Laenge = 210,
                           .NKS = 0, .MaxLaenge = 210, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 52, .Feldname = "Zusatzinformation - Art 3", .Typ = "Text", .Laenge = 20,
                           .NKS = 0, .MaxLaenge = 20, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 53, .Feldname = "Zusatzinformation- Inhalt 3", .Typ = "Text", .Laenge = 210,
                           .NKS = 0, .MaxLaenge = 210, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 54, .Feldname = "Zusatzinformation - Art 4", .Typ = "Text", .Laenge = 20,
                           .NKS = 0, .MaxLaenge = 20, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 55, .Feldname = "Zusatzinformation- Inhalt 4", .Typ = "Text", .Laenge = 210,
                           .NKS = 0, .MaxLaenge = 210, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 56, .Feldname = "Zusatzinformation - Art 5", .Typ = "Text", .Laenge = 20,
                           .NKS = 0, .MaxLaenge = 20, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 57, .Feldname = "Zusatzinformation- Inhalt 5", .Typ = "Text", .Laenge = 210,
                           .NKS = 0, .MaxLaenge = 210, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 58, .Feldname = "Zusatzinformation - Art 6", .Typ = "Text", .Laenge = 20,
                           .NKS = 0, .MaxLaenge = 20, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 59, .Feldname = "Zusatzinformation- Inhalt 6", .Typ = "Text", .Laenge = 210,
                           .NKS = 0, .MaxLaenge = 210, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 60, .Feldname = "Zusatzinformation - Art 7", .Typ = "Text", .Laenge = 20,
                           .NKS = 0, .MaxLaenge = 20, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 61, .Feldname = "Zusatzinformation- Inhalt 7", .Typ = "Text", .Laenge = 210,
                           .NKS = 0, .MaxLaenge = 210, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 62, .Feldname = "Zusatzinformation - Art 8", .Typ = "Text", .Laenge = 20,
                           .NKS = 0, .MaxLaenge = 20, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 63, .Feldname = "Zusatzinformation- Inhalt 8", .Typ = "Text", .Laenge = 210,
                           .NKS = 0, .MaxLaenge = 210, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 64, .Feldname = "Zusatzinformation - Art 9", .Typ = "Text", .Laenge = 20,
                           .NKS = 0, .MaxLaenge = 20, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 65, .Feldname = "Zusatzinformation- Inhalt 9", .Typ = "Text", .Laenge = 210,
                           .NKS = 0, .MaxLaenge = 210, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 66, .Feldname = "Zusatzinformation - Art 10", .Typ = "Text", .Laenge = 20,
                           .NKS = 0, .MaxLaenge = 20, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 67, .Feldname = "Zusatzinformation- Inhalt 10", .Typ = "Text", .Laenge = 210,
                           .NKS = 0, .MaxLaenge = 210, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 68, .Feldname = "Zusatzinformation - Art 11", .Typ = "Text", .Laenge = 20,
                           .NKS = 0, .MaxLaenge = 20, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 69, .Feldname = "Zusatzinformation- Inhalt 11", .Typ = "Text", .Laenge = 210,
                           .NKS = 0, .MaxLaenge = 210, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 70, .Feldname = "Zusatzinformation - Art 12", .Typ = "Text", .Laenge = 20,
                           .NKS = 0, .MaxLaenge = 20, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 71, .Feldname = "Zusatzinformation- Inhalt 12", .Typ = "Text", .Laenge = 210,
                           .NKS = 0, .MaxLaenge = 210, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 72, .Feldname = "Zusatzinformation - Art 13", .Typ = "Text", .Laenge = 20,
                           .NKS = 0, .MaxLaenge = 20, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 73, .Feldname = "Zusatzinformation- Inhalt 13", .Typ = "Text", .Laenge = 210,
                           .NKS = 0, .MaxLaenge = 210, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 74, .Feldname = "Zusatzinformation - Art 14", .Typ = "Text", .Laenge = 20,
                           .NKS = 0, .MaxLaenge = 20, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 75, .Feldname = "Zusatzinformation- Inhalt 14", .Typ = "Text", .Laenge = 210,
                           .NKS = 0, .MaxLaenge = 210, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 76, .Feldname = "Zusatzinformation - Art 15", .Typ = "Text", .Laenge = 20,
                           .NKS = 0, .MaxLaenge = 20, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 77, .Feldname = "Zusatzinformation- Inhalt 15", .Typ = "Text", .Laenge = 210,
                           .NKS = 0, .MaxLaenge = 210, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 78, .Feldname = "Zusatzinformation - Art 16", .Typ = "Text", .Laenge = 20,
                           .NKS = 0, .MaxLaenge = 20, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 79, .Feldname = "Zusatzinformation- Inhalt 16", .Typ = "Text", .Laenge = 210,
                           .NKS = 0, .MaxLaenge = 210, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 80, .Feldname = "Zusatzinformation - Art 17", .Typ = "Text", .Laenge = 20,
                           .NKS = 0, .MaxLaenge = 20, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 81, .Feldname = "Zusatzinformation- Inhalt 17", .Typ = "Text", .Laenge = 210,
                           .NKS = 0, .MaxLaenge = 210, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 82, .Feldname = "Zusatzinformation - Art 18", .Typ = "Text", .Laenge = 20,
                           .NKS = 0, .MaxLaenge = 20, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 83, .Feldname = "Zusatzinformation- Inhalt 18", .Typ = "Text", .Laenge = 210,
                           .NKS = 0, .MaxLaenge = 210, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 84, .Feldname = "Zusatzinformation - Art 19", .Typ = "Text", .Laenge = 20,
                           .NKS = 0, .MaxLaenge = 20, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 85, .Feldname = "Zusatzinformation- Inhalt 19", .Typ = "Text", .Laenge = 210,
                           .NKS = 0, .MaxLaenge = 210, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 86, .Feldname = "Zusatzinformation - Art 20", .Typ = "Text", .Laenge = 20,
                           .NKS = 0, .MaxLaenge = 20, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 87, .Feldname = "Zusatzinformation- Inhalt 20", .Typ = "Text", .Laenge = 210,
                           .NKS = 0, .MaxLaenge = 210, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 88, .Feldname = "Stück", .Typ = "Zahl", .Laenge = 8,
                        .NKS = 0, .MaxLaenge = 8, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 89, .Feldname = "Gewicht", .Typ = "Zahl", .Laenge = 8,
                        .NKS = 2, .MaxLaenge = 13, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 90, .Feldname = "Zahlweise", .Typ = "Zahl", .Laenge = 2,
                        .NKS = 0, .MaxLaenge = 2, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 91, .Feldname = "Forderungsart", .Typ = "Text", .Laenge = 10,
                        .NKS = 0, .MaxLaenge = 10, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 92, .Feldname = "Veranlagungsjahr", .Typ = "Zahl", .Laenge = 4,
                        .NKS = 0, .MaxLaenge = 4, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 93, .Feldname = "Zugeordnete Fälligkeit", .Typ = "Datum", .Laenge = 8,
                        .NKS = 0, .MaxLaenge = 10, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 94, .Feldname = "Skontotyp", .Typ = "Zahl", .Laenge = 1,
                        .NKS = 0, .MaxLaenge = 1, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 95, .Feldname = "Auftragsnummer", .Typ = "Text", .Laenge = 30,
                        .NKS = 0, .MaxLaenge = 30, .MussFeld = False})
                    ' Buchungstyp and the USt key column after it are filled only by customer
                    ' rows, and only when BuchungstypUebergabe is set.
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 96, .Feldname = "Buchungstyp", .Typ = "Text", .Laenge = 2,
                        .NKS = 0, .MaxLaenge = 2, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 97, .Feldname = "USt-Schlüssel (Anzahlungen)", .Typ = "Zahl", .Laenge = 2,
                        .NKS = 0, .MaxLaenge = 2, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 98, .Feldname = "EU-Land (Anzahlungen)", .Typ = "Text", .Laenge = 2,
                        .NKS = 0, .MaxLaenge = 2, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 99, .Feldname = "Sachverhalt L+L (Anzahlungen)", .Typ = "Zahl", .Laenge = 3,
                        .NKS = 0, .MaxLaenge = 3, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 100, .Feldname = "EU-Steuersatz (Anzahlungen)", .Typ = "Zahl", .Laenge = 2,
                        .NKS = 2, .MaxLaenge = 5, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 101, .Feldname = "Erlöskonto (Anzahlungen)", .Typ = "Konto", .Laenge = 9,
                        .NKS = 0, .MaxLaenge = 9, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 102, .Feldname = "Herkunft-Kz", .Typ = "Text", .Laenge = 2,
                        .NKS = 0, .MaxLaenge = 2, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 103, .Feldname = "Buchungs GUID", .Typ = "Text", .Laenge = 36,
                        .NKS = 0, .MaxLaenge = 36, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 104, .Feldname = "Kost-Datum", .Typ = "Datum", .Laenge = 8,
                        .NKS = 0, .MaxLaenge = 10, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 105, .Feldname = "SEPA-Mandatsreferenz", .Typ = "Text", .Laenge = 35,
                        .NKS = 0, .MaxLaenge = 35, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 106, .Feldname = "Skontosperre", .Typ = "Zahl", .Laenge = 1,
                        .NKS = 0, .MaxLaenge = 1, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 107, .Feldname = "Gesellschaftername", .Typ = "Text", .Laenge = 76,
                        .NKS = 0, .MaxLaenge = 76, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 108, .Feldname = "Beteiligtennummer", .Typ = "Zahl", .Laenge = 4,
                        .NKS = 0, .MaxLaenge = 4, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 109, .Feldname = "Identifikationsnummer", .Typ = "Text", .Laenge = 11,
                        .NKS = 0, .MaxLaenge = 11, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 110, .Feldname = "Zeichnernummer", .Typ = "Text", .Laenge = 20,
                        .NKS = 0, .MaxLaenge = 20, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 111, .Feldname = "Postensperre bis", .Typ = "Datum", .Laenge = 8,
                        .NKS = 0, .MaxLaenge = 10, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 112, .Feldname = "Bezeichnung SoBil-Sachverhalt", .Typ = "Text", .Laenge = 30,
                            .NKS = 0, .MaxLaenge = 30, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 113, .Feldname = "Kennzeichen SoBil-Buchung", .Typ = "Zahl", .Laenge = 2,
                            .NKS = 0, .MaxLaenge = 2, .MussFeld = False})
                    ' Every row writes 1 or 0 here from the Festschreibung setting.
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 114, .Feldname = "Festschreibung", .Typ = "Zahl", .Laenge = 1,
                            .NKS = 0, .MaxLaenge = 1, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 115, .Feldname = "Leistungsdatum", .Typ = "Datum", .Laenge = 8,
                            .NKS = 0, .MaxLaenge = 10, .MussFeld = False})
                    .Add(New DATEVFeldbeschreibung() With {.Nr = 116, .Feldname = "Datum Zuord. Steuerperiode", .Typ = "Datum", .Laenge = 2,
                            .NKS = 0, .MaxLaenge = 2, .MussFeld = False})
                    ' The 2018 version adds Nr 117 to 120, giving 120 descriptors instead of 116.
                    If DATEVVersion = EnumDATEVVersion.DATEV_2018 Then
                        .Add(New DATEVFeldbeschreibung() With {.Nr = 117, .Feldname = "Fälligkeit", .Typ = "Datum", .Laenge = 8,
                            .NKS = 0, .MaxLaenge = 10, .MussFeld = False})
                        .Add(New DATEVFeldbeschreibung() With {.Nr = 118, .Feldname = "Generalumkehr (GU)", .Typ = "Text", .Laenge = 1,
                            .NKS = 0, .MaxLaenge = 1, .MussFeld = False})
                        .Add(New DATEVFeldbeschreibung() With {.Nr = 119, .Feldname = "Steuersatz", .Typ = "Zahl", .Laenge = 2,
                                .NKS = 2, .MaxLaenge = 5, .MussFeld = False})
                        .Add(New DATEVFeldbeschreibung() With {.Nr = 120, .Feldname = "Land", .Typ = "Text", .Laenge = 2,
                            .NKS = 0, .MaxLaenge = 2, .MussFeld = False})
                    End If
                End With

                ' If an exception occurs before this line, Items keeps the empty list created at
                ' the start and the caller gets no columns.
                Items = lstFbb.OfType(Of Interfaces.IFeldbeschreibung).ToList()

            Catch ex As Exception
                CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            End Try

            Return Items

        End Function

        ''' <summary>
        ''' Fills the batch header from the constructor settings; it runs no database queries.
        ''' </summary>
        Protected Overrides Function HeaderErzeugen() As DATEVHeader
            Dim myDH As New DATEVHeader
            With myDH
                .DATEVFormat_KZ = "EXTF"
                ' The header version and the format version are both looked up from DATEVHeader by
                ' DATEVVersion, so they follow the version passed to the constructor.
                .Versionsnummer = DATEVHeader.GetHeaderVersionsummer(DATEVVersion)
                .Datenkategorie = "21"
                .Formatname = "Buchungsstapel"
                .Formatversion = DATEVHeader.GetFormatVersion(DATEVVersion, DATEVDatenkategorie)
                .Berater = BeraterNr
                .Mandant = MandantenNr
                .WJ_Beginn = WJ_Beginn
                .Sachkontennummernlaenge = CStr(Sachkontenlaenge)
                ' The text dates are parsed with CDate under the current culture and rewritten as
                ' year, month and day without separators. This method has no Try, so an unparsable
                ' date raises out of it.
                .Datum_von = Format(CDate(Datum_von), "yyyyMMdd")
                .Datum_bis = Format(CDate(Datum_bis), "yyyyMMdd")
                .Bezeichnung = BezeichnungBuchungsstapel
                .Festschreibung = "1"
                .WKZ = WKZ

                ' Decides the header value from the Festschreibung setting, so the "1" assigned
                ' above never survives.
                If Festschreibung Then
                    .Festschreibung = "1"
                Else
                    .Festschreibung = "0"
                End If
            End With

            Return myDH

        End Function

        ''' <summary>
        ''' Builds one customer row from the values currently in BuchungsStapelZusatz. The caller
        ''' must set Konto, Gegenkonto, Buchungstyp and UStSchluessel for this booking before
        ''' calling, because they are read here and not passed in.
        ''' </summary>
        Private Function TabellenZeileErzeugenKunden(pBuchungen As BuchungenKunden, penuBetrag As EnumBetrag) As System.Collections.Generic.Dictionary(Of String, Object)
            Dim newRow = New System.Collections.Generic.Dictionary(Of String, Object)

            Dim dblBetrag As Double = 0

            ' The enum picks which of the three customer amounts in BuchungsStapelZusatz goes into
            ' the row.
            Select Case penuBetrag
                Case EnumBetrag.Umsatz
                    dblBetrag = BuchungsStapelZusatz.UmsatzKunden
                Case EnumBetrag.Skonto
                    dblBetrag = BuchungsStapelZusatz.SkontoBetragKunden
                Case EnumBetrag.Minderung
                    dblBetrag = BuchungsStapelZusatz.MinderungBetragKunden
            End Select

            ' The amount column holds the magnitude only; the sign moves into the debit/credit
            ' indicator below. For example, -200 is written as 200 with "S".
            newRow("Umsatz (ohne Soll/Haben-Kz)") = Math.Abs(dblBetrag)

            ' Invoice-type rows take their sign from the chosen amount. Payment and credit-note
            ' rows take it from the booking's own Betrag, so their Skonto and Minderung rows share
            ' the payment row's indicator. Any other Buchungsart gets no indicator.
            Select Case pBuchungen.Buchungsart
                Case "Rechnung", "Minderung", "Gewährleistung"
                    If dblBetrag < 0 Then
                        newRow("Soll/Haben-Kennzeichen") = "S"
                    Else
                        newRow("Soll/Haben-Kennzeichen") = "H"
                    End If
                Case "Zahlung", "GewährZahlung", "Gutschrift"
                    If pBuchungen.Betrag < 0 Then
                        newRow("Soll/Haben-Kennzeichen") = "S"
                    Else
                        newRow("Soll/Haben-Kennzeichen") = "H"
                    End If
            End Select
            newRow("Kontonummer") = BuchungsStapelZusatz.Konto
            newRow("Gegenkonto (ohne BU-Schlüssel)") = BuchungsStapelZusatz.Gegenkonto
            ' The document date is written as day.month.year with dots.
            newRow("Belegdatum") = Format(pBuchungen.Datum, "dd.MM.yyyy")
            newRow("Belegfeld 1") = BuchungsStapelZusatz.Belegfeld1Kunden
            newRow("Belegfeld 2") = BuchungsStapelZusatz.Belegfeld2Kunden
            newRow("Buchungstext") = BuchungsStapelZusatz.BuchungstextKunden(_Buchungstext)
            newRow("Kost 1 - Kostenstelle") = BuchungsStapelZusatz.Kostenstelle1Kunden(_Kostenstelle1)
            newRow("Kost 2 - Kostenstelle") = BuchungsStapelZusatz.Kostenstelle2Kunden(_Kostenstelle2)

            ' Without BuchungstypUebergabe, these three keys are missing from the row instead of
            ' being empty.
            If BuchungstypUebergabe Then
                newRow("Auftragsnummer") = pBuchungen.ProjektNr
                newRow("Buchungstyp") = BuchungsStapelZusatz.Buchungstyp
                newRow("USt-Schlüssel (Anzahlungen)") = BuchungsStapelZusatz.UStSchluessel
            End If
            '''''''''''''''''''''''''''''''''''''''''''''
            ''       BELEG EXPORTIEREN                ''
            '''''''''''''''''''''''''''''''''''''''''''''

            If MitBelegen Then
                ' Only the main row of a Rechnung or Gutschrift gets a link; Gewährleistung and
                ' payment rows get none. A credit note's number is prefixed with G, so invoice 123
                ' becomes G123.
                If penuBetrag = EnumBetrag.Umsatz And (pBuchungen.Buchungsart = "Rechnung" Or pBuchungen.Buchungsart = "Gutschrift") Then
                    If pBuchungen.Buchungsart = "Gutschrift" Then
                        newRow("Beleglink") = BuchungsStapelZusatz.GetDateiNameBelegKunde(pBuchungen.ProjektNr, "G" & pBuchungen.RechnungsNr)
                    Else
                        newRow("Beleglink") = BuchungsStapelZusatz.GetDateiNameBelegKunde(pBuchungen.ProjektNr, pBuchungen.RechnungsNr)
                    End If
                End If
            End If

            If Festschreibung Then
                newRow("Festschreibung") = 1
            Else
                newRow("Festschreibung") = 0
            End If

            ' And evaluates both sides, and String.IsNullOrEmpty accepts Nothing, so a missing
            ' GrundAusgebucht simply leaves the pair out.
            If AusgabeBemerkung And Not String.IsNullOrEmpty(pBuchungen.GrundAusgebucht) Then
                newRow("Zusatzinformation - Art 1") = "Bemerkung"
                newRow("Zusatzinformation- Inhalt 1") = pBuchungen.GrundAusgebucht
            End If

            Return newRow
        End Function

        ''' <summary>
        ''' Builds one supplier row from the values currently in BuchungsStapelZusatz, including the
        ''' booking key. Compared with the customer row, it has no cost centres, no Buchungstyp
        ''' columns and no Bemerkung.
        ''' </summary>
        Private Function TabellenZeileErzeugenLieferanten(pBuchungen As BuchungenLieferanten, penuBetrag As EnumBetrag) As System.Collections.Generic.Dictionary(Of String, Object)
            Dim newRow = New System.Collections.Generic.Dictionary(Of String, Object)

            ' The amount is written as it is, without Math.Abs. A Minderung request matches no
            ' case and leaves the amount key out.
            Select Case penuBetrag
                Case EnumBetrag.Umsatz
                    newRow("Umsatz (ohne Soll/Haben-Kz)") = BuchungsStapelZusatz.UmsatzLieferanten
                Case EnumBetrag.Skonto
                    newRow("Umsatz (ohne Soll/Haben-Kz)") = BuchungsStapelZusatz.SkontoBetragLieferanten
            End Select

            ' Rechnung and Minderung rows are always debit (S). Payment and credit-note rows take
            ' their sign from the booking's Betrag, which the Skonto row shares with its payment
            ' row.
            Select Case pBuchungen.Buchungsart
                Case "Rechnung", "Minderung"
                    newRow("Soll/Haben-Kennzeichen") = "S"
                Case "Zahlung", "Gutschrift"
                    If pBuchungen.Betrag < 0 Then
                        newRow("Soll/Haben-Kennzeichen") = "S"
                    Else
                        newRow("Soll/Haben-Kennzeichen") = "H"
                    End If
            End Select
            newRow("Kontonummer") = BuchungsStapelZusatz.Konto
            newRow("Gegenkonto (ohne BU-Schlüssel)") = BuchungsStapelZusatz.Gegenkonto
            ' Unlike customer rows, supplier rows carry the booking key that the read method split
            ' from Datevkonto2 or DatevSkontoKonto2.
            newRow("BU-Schlüssel") = BuchungsStapelZusatz.Buchungsschlüssel
            newRow("Belegdatum") = Format(pBuchungen.Datum, "dd.MM.yyyy")
            newRow("Belegfeld 1") = BuchungsStapelZusatz.Belegfeld1Lieferanten
            newRow("Belegfeld 2") = BuchungsStapelZusatz.Belegfeld2Lieferanten
            newRow("Buchungstext") = BuchungsStapelZusatz.BuchungstextLieferanten(_Buchungstext)

            '''''''''''''''''''''''''''''''''''''''''''''
            ''       BELEG EXPORTIEREN                ''
            '''''''''''''''''''''''''''''''''''''''''''''

            If MitBelegen Then
                ' The link is keyed by supplier number rather than project number. No amount check
                ' is needed, because only Umsatz rows are created for supplier invoices and credit
                ' notes; a credit note's number gets the G prefix.
                If pBuchungen.Buchungsart = "Rechnung" Or pBuchungen.Buchungsart = "Gutschrift" Then
                    If pBuchungen.Buchungsart = "Gutschrift" Then
                        newRow("Beleglink") = BuchungsStapelZusatz.GetDateiNameBelegLieferant(pBuchungen.LieferantNr, "G" & pBuchungen.RechnungsNr)
                    Else
                        newRow("Beleglink") = BuchungsStapelZusatz.GetDateiNameBelegLieferant(pBuchungen.LieferantNr, pBuchungen.RechnungsNr)
                    End If
                End If
            End If

            If Festschreibung Then
                newRow("Festschreibung") = 1
            Else
                newRow("Festschreibung") = 0
            End If

            Return newRow
        End Function

    End Class
End Namespace
