' Turns the address records of one number range into rows for a Debitoren/Kreditoren export table,
' and supplies the matching column list and header. AusDBLesen reads the addresses and then all
' FIBU records of the same group. It pairs each address with the first FIBU record that shares its
' KundenNr and passes each pair to TabellenZeileErzeugen, which returns a dictionary keyed by
' column name. GetFeldBeschreibungen defines those columns, so the key texts in
' TabellenZeileErzeugen and the Feldname texts there must stay identical. HeaderErzeugen reads
' only constructor settings, so it does not depend on AusDBLesen having run first.
Namespace Classes
    ''' <summary>
    ''' Exports one address group per instance: suppliers when Kreditoren is True, otherwise
    ''' customers. Every setting is fixed in the constructor and exposed as read-only.
    ''' </summary>
    Public Class DATEVTabelleDebitorenKreditoren
        Inherits DATEVTabelleBase

#Region "Properties"

        ''' <summary>
        ''' Set once in the constructor and read only by HeaderErzeugen, where it becomes the
        ''' Berater entry. It is kept as text, so leading zeros survive, and nothing here checks its
        ''' content.
        ''' </summary>
        Private _BeraterNr As String
        Public ReadOnly Property BeraterNr As String
            Get
                Return _BeraterNr
            End Get
        End Property

        Private _DA As Common.VB.Classes.DataAccess
        ''' <summary>
        ''' Public, so code that holds this instance can reach the same DataAccess object that both
        ''' repositories in AusDBLesen receive. The class stores it but never opens, closes or
        ''' disposes it.
        ''' </summary>
        Public ReadOnly Property DA As Common.VB.Classes.DataAccess
            Get
                Return _DA
            End Get
        End Property

        ''' <summary>
        ''' Chooses the address group for both repositories in AusDBLesen, the wording of the read
        ''' error message, and which account-number branch TabellenZeileErzeugen takes. The VAT and
        ''' payment-term fields, by contrast, follow each address's own Adressgruppe.
        ''' </summary>
        Private _Kreditoren As Boolean
        Public ReadOnly Property Kreditoren As Boolean
            Get
                Return _Kreditoren
            End Get
        End Property

        ''' <summary>
        ''' Together with KundenNrVon, this is passed unchanged to both repository range queries.
        ''' Both bounds are strings, and this class does not decide whether they compare as text or
        ''' as numbers, or whether they are inclusive.
        ''' </summary>
        Private _KundenNrBis As String
        Public ReadOnly Property KundenNrBis As String
            Get
                Return _KundenNrBis
            End Get
        End Property

        ''' <summary>
        ''' When set, derived account numbers are cut to their last Sachkontenlaenge + 1 characters.
        ''' </summary>
        Private _KundenNrNachSachkonto As Boolean
        Private ReadOnly Property KundenNrNachSachkonto As Boolean
            Get
                Return _KundenNrNachSachkonto
            End Get
        End Property

        ''' <summary>
        ''' When set, numeric KundenNr values get 1000000 added before any trimming.
        ''' </summary>
        Private _KundenNrSachkontoAuffuellen As Boolean
        ''' <summary>
        ''' Example: KundenNr "4711" becomes "1004711". Because the value goes through CLng and back
        ''' through CStr, leading zeros are lost, so "0042" becomes "1000042" rather than "1000042"
        ''' with its zeros kept in place.
        ''' </summary>
        Private ReadOnly Property KundenNrSachkontoAuffuellen As Boolean
            Get
                Return _KundenNrSachkontoAuffuellen
            End Get
        End Property

        ''' <summary>
        ''' Used only for suppliers. Customers use a non-zero Gegenkonto regardless of this option.
        ''' </summary>
        Private _GegenkontoStattLiefeNr As Boolean
        ''' <summary>
        ''' Read only in the supplier branch, together with pFIBU.Gegenkonto. When an address has no
        ''' FIBU record, this option has no effect, because blnGegenkonto then stays False.
        ''' </summary>
        Public ReadOnly Property GegenkontoStattLieferantenNr As Boolean
            Get
                Return _GegenkontoStattLiefeNr
            End Get
        End Property

        Private _KundenNrVon As String
        Public ReadOnly Property KundenNrVon As String
            Get
                Return _KundenNrVon
            End Get
        End Property

        ''' <summary>
        ''' Kept as text. It is used only when IsDate accepts it and NurGeänderteAdressenAusgeben is
        ''' set.
        ''' </summary>
        Private _LetztesExportDatum As String
        ''' <summary>
        ''' Nothing in this class writes this value after construction, so repeated calls to
        ''' AusDBLesen on the same instance always start the change window at the same point.
        ''' </summary>
        Public ReadOnly Property LetztesExportDatum As String
            Get
                Return _LetztesExportDatum
            End Get
        End Property

        ''' <summary>
        ''' Copied into the Mandant entry of the header. Like BeraterNr it stays text, so a value
        ''' such as "00123" is written with its leading zeros.
        ''' </summary>
        Private _MandantenNr As String
        Public ReadOnly Property MandantenNr As String
            Get
                Return _MandantenNr
            End Get
        End Property

        ''' <summary>
        ''' Switches AusDBLesen from the plain range query to the range-and-period query. On its own
        ''' it changes nothing unless LetztesExportDatum also passes IsDate.
        ''' </summary>
        Private _NurGeänderteAdressenAusgeben As Boolean
        Public ReadOnly Property NurGeänderteAdressenAusgeben As Boolean
            Get
                Return _NurGeänderteAdressenAusgeben
            End Get
        End Property

        ''' <summary>
        ''' Used both in the header and for trimming derived account numbers.
        ''' </summary>
        Private _SachkontenLaenge As Integer
        ''' <summary>
        ''' Example of the trim width: Sachkontenlaenge 4 keeps five characters, so "1012345"
        ''' becomes "12345". A value of -1 keeps nothing, and anything below -1 gives Right a
        ''' negative length, which makes it throw.
        ''' </summary>
        Private ReadOnly Property Sachkontenlaenge As Integer
            Get
                Return _SachkontenLaenge
            End Get
        End Property

        ''' <summary>
        ''' Passed as text straight into the header's WJ_Beginn entry. It is not parsed here and not
        ''' checked against DatumsFormat.
        ''' </summary>
        Private _WJ_Beginn As String
        Public ReadOnly Property WJ_Beginn As String
            Get
                Return _WJ_Beginn
            End Get
        End Property

#End Region

#Region "Constructor"

        ''' <summary>
        ''' Copies every argument into its backing field and validates none of them. A Nothing
        ''' DataAccess or Nothing string is stored as is and only has an effect once AusDBLesen,
        ''' TabellenZeileErzeugen or HeaderErzeugen reads it. The base constructor runs first,
        ''' before any field here is set.
        ''' </summary>
        Public Sub New(pDA As Common.VB.Classes.DataAccess, penuDATEVVersion As EnumDATEVVersion, pbolKreditoren As Boolean,
                       pstrBeraterNr As String, pstrMandantenNr As String,
                       pstrWJ_Beginn As String, pintSachkontenLaenge As Integer,
                       pblnKundenNrNachSachkonto As Boolean, pstrKundenNrVon As String, pstrKundenNrBis As String,
                       pblnKundenNrSachkontoAuffuellen As Boolean, pblnNurGeänderteAdressenAusgeben As Boolean,
                       pstrLetztesExportDatum As String, pblnGegenkontoStattLieferantenNr As Boolean)
            ' The data category passed here is used again by HeaderErzeugen to derive the
            ' Formatversion.
            MyBase.New(penuDATEVVersion, EnumDATEVDatenkategorie.DebitorenKreditoren)
            _DA = pDA
            _Kreditoren = pbolKreditoren
            _BeraterNr = pstrBeraterNr
            _MandantenNr = pstrMandantenNr
            _WJ_Beginn = pstrWJ_Beginn
            ' Stored once and read in two places: HeaderErzeugen writes it as text with CStr, and
            ' both account-number branches use it plus one as the Right width.
            _SachkontenLaenge = pintSachkontenLaenge
            _KundenNrNachSachkonto = pblnKundenNrNachSachkonto
            _KundenNrSachkontoAuffuellen = pblnKundenNrSachkontoAuffuellen
            _KundenNrVon = pstrKundenNrVon
            _KundenNrBis = pstrKundenNrBis
            ' Dates are written as eight digits in ddMMyyyy form, which matches Laenge 8 of the
            ' Datum fields.
            DatumsFormat = "ddMMyyyy"
            ' These two settings belong to the inherited table. This class sets them but never
            ' reads them itself, so how they are applied to the Datum, Betrag and Zahl columns is
            ' decided outside this file.
            TausenderPunkt = "."
            ' No constructor statement reads a field, so the order of these assignments has no
            ' effect. Everything is read only later, by the overridden methods.
            _LetztesExportDatum = pstrLetztesExportDatum
            _NurGeänderteAdressenAusgeben = pblnNurGeänderteAdressenAusgeben
            _GegenkontoStattLiefeNr = pblnGegenkontoStattLieferantenNr
        End Sub

#End Region

#Region "PublicMethods (from TabelleBase)"

        ''' <summary>
        ''' Fills Tabelle with one row for each customer or supplier in the KundenNr range. Which
        ''' group is read depends on Kreditoren.
        ''' </summary>
        Protected Overrides Sub AusDBLesen()
            ' Because the whole read sits in one Try, a failure in a repository call or in
            ' TabellenZeileErzeugen ends in a dialog and never reaches the caller as an exception.
            ' A caller can judge the outcome only from what Tabelle holds afterwards.
            Try
                ' The table is cleared first so that a repeated call does not append rows to those
                ' of an earlier run.
                Tabelle.Clear()

                ' The group chosen here has to be the same one given to FIBURepository below.
                ' Otherwise the KundenNr lookup in the loop would compare numbers from two
                ' different groups.
                Dim AdrRep As New Common.VB.Data.Repositories.AdresseRepository(DA, If(Kreditoren, Common.VB.Data.Entities.EnumAdressgruppe.Lieferant, Common.VB.Data.Entities.EnumAdressgruppe.Kunde))

                ' Fehler starts empty and is handed to each repository call, which reports
                ' problems by filling it. The same variable is checked after the address read and
                ' again after the FIBU read, and at the second read it is still empty because the
                ' first check passed.
                Dim Fehler As String = ""
                ' This empty list is replaced by whichever repository call runs below, not filled
                ' in place. If no call assigns it, the loop simply has nothing to iterate.
                Dim AdrList As New List(Of Common.VB.Data.Entities.Adresse)

                ' Changed-only mode needs a usable last export date. If LetztesExportDatum is
                ' empty, Nothing or not parseable as a date, the full number range is read
                ' instead. The first run therefore exports everything.
                If _NurGeänderteAdressenAusgeben Then
                    ' Example: with changed-only mode on and LetztesExportDatum set to text that
                    ' is not a date, IsDate returns False. The else branch then runs exactly the
                    ' query used when the mode is off.
                    If IsDate(_LetztesExportDatum) Then
                        ' The change window runs from the last export date up to the current time.
                        ' IsDate and CDate both parse with the current culture, so a value
                        ' accepted above converts the same way here.
                        AdrList = AdrRep.GetListByKundenNrRangeAndGeaendertZeitraum(KundenNrVon, KundenNrBis, CDate(_LetztesExportDatum), Now, Fehler)
                    Else
                        ' This falls back to the full range for an unusable date, and no message
                        ' tells the user that changed-only mode was skipped.
                        AdrList = AdrRep.GetListByKundenNrRange(KundenNrVon, KundenNrBis, Fehler)
                    End If
                Else
                    ' This is the same call as the fallback above. The two paths produce identical
                    ' results whenever the date is unusable.
                    AdrList = AdrRep.GetListByKundenNrRange(KundenNrVon, KundenNrBis, Fehler)
                End If

                ' Errors come back as text in Fehler rather than as exceptions. On an error a
                ' message is shown and the method returns with Tabelle still empty.
                If Not String.IsNullOrEmpty(Fehler) Then
                    ' The group word is joined directly to "daten", which gives "Lieferantendaten"
                    ' or "Kundendaten" in the message.
                    Dim msg As String = "Fehler beim Lesen der " & If(Kreditoren, "Lieferanten", "Kunden") & "daten aus der Datenbank"
                    ' msg is passed once on its own and once, as the third argument, followed by a
                    ' blank line and the Fehler text from the repository.
                    Common.VB.Dialogs.CdMsgBox.ShowMsg(msg, "Fehlermeldung", msg & vbCrLf & vbCrLf & Fehler, "Details", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error, System.Windows.MessageBoxResult.None)
                    Exit Sub
                End If

                ' The FIBU data is read for the same address group as the addresses, and all of it
                ' is loaded at once rather than only for the chosen number range.
                Dim FIBURep As New Common.VB.Data.Repositories.FIBURepository(DA, If(Kreditoren, Common.VB.Data.Entities.EnumAdressgruppe.Lieferant, Common.VB.Data.Entities.EnumAdressgruppe.Kunde))
                ' Alle FIBU-Daten holen
                Dim lstFIBU As List(Of Common.VB.Data.Entities.FIBU) = FIBURep.GetList(Fehler)
                ' This check treats a FIBU read error like an address read error. The addresses
                ' already read are discarded and Tabelle stays empty, so this path never writes
                ' address rows without their bank data.
                If Not String.IsNullOrEmpty(Fehler) Then
                    ' Fehler beim Lesen der FIBU-Daten aus der Datenbank
                    Dim msg As String = "Fehler beim Lesen der FIBU-Daten aus der Datenbank"
                    Common.VB.Dialogs.CdMsgBox.ShowMsg(msg, "Fehlermeldung", msg & vbCrLf & vbCrLf & Fehler, "Details", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error, System.Windows.MessageBoxResult.None)
                    Exit Sub
                End If

                ' Rows are added in the order the repository returned the addresses, and nothing
                ' here sorts them. FirstOrDefault scans from the start of the list each time, so
                ' 2,000 addresses against 2,000 FIBU records can mean up to four million
                ' comparisons.
                For Each adr In AdrList
                    ' The lookup searches the whole FIBU list once for each address. If several
                    ' FIBU records share a KundenNr, the first one wins. If none matches, FIBU is
                    ' Nothing, and TabellenZeileErzeugen handles that case.
                    Dim FIBU As Common.VB.Data.Entities.FIBU = lstFIBU.FirstOrDefault(Function(f) f.KundenNr = adr.KundenNr)

                    ' The row is built completely before it is added. An exception inside
                    ' TabellenZeileErzeugen therefore leaves no half-filled row in Tabelle, only
                    ' the complete rows built before it.
                    Dim Zeile As Dictionary(Of String, Object) = TabellenZeileErzeugen(adr, FIBU)
                    ' Tabelle is cleared at the start and only appended to here. After a run with
                    ' no errors, its count therefore equals the number of addresses the repository
                    ' returned.
                    Tabelle.Add(Zeile)
                Next
            Catch ex As Exception
                ' Any exception is shown to the user and not rethrown. Rows already added before
                ' the exception remain in Tabelle.
                Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
            End Try
        End Sub

        ''' <summary>
        ''' Builds the column layout of the export: one description per column in Nr order, with
        ''' type, length, decimals and required flag. The list is rebuilt on every call, and the
        ''' version check near the end decides between 243 and 254 entries.
        ''' </summary>
        Protected Overrides Function GetFeldBeschreibungen() As List(Of Interfaces.IFeldbeschreibung)
            ' The list starts empty, so a failure inside the Try returns an empty list instead of
            ' Nothing.
            Dim lst As List(Of Interfaces.IFeldbeschreibung) = New List(Of Interfaces.IFeldbeschreibung)
            ' Nr runs without gaps from 1, and the Leerfeld entries keep their positions filled.
            ' Kontonummer is the only MussFeld. For the decimal fields, the integer digits, one
            ' separator and the NKS decimals add up to MaxLaenge. For example, two digits, a
            ' separator and two decimals make 5.
            Try
                ' Befüllung der TabellenBeschreibung
                ' Abgeglichen mit dem DATEV-Online-Hilfe-Beitrag zu Debitoren/Kreditoren, siehe:
                ' https://www.datev.de/hilfe-center/180025

                Dim Liste As New List(Of DATEVFeldbeschreibung) From
                     {
                         {New DATEVFeldbeschreibung With {.Nr = 1, .Feldname = "Kontonummer", .Typ = "Konto", .Laenge = 9, .NKS = 0, .MaxLaenge = 9, .MussFeld = True}},
                         {New DATEVFeldbeschreibung With {.Nr = 2, .Feldname = "Name (Adressattyp Unternehmen)", .Typ = "Text", .Laenge = 50, .NKS = 0, .MaxLaenge = 50, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 3, .Feldname = "Unternehmensgegenstand", .Typ = "Text", .Laenge = 50, .NKS = 0, .MaxLaenge = 50, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 4, .Feldname = "Name (Adressattyp natürl. Person)", .Typ = "Text", .Laenge = 30, .NKS = 0, .MaxLaenge = 30, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 5, .Feldname = "Vorname (Adressattyp natürl. Person)", .Typ = "Text", .Laenge = 30, .NKS = 0, .MaxLaenge = 30, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 6, .Feldname = "Name (Adressattyp keine Angabe)", .Typ = "Text", .Laenge = 50, .NKS = 0, .MaxLaenge = 50, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 7, .Feldname = "Adressattyp", .Typ = "Text", .Laenge = 1, .NKS = 0, .MaxLaenge = 1, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 8, .Feldname = "Kurzbezeichnung", .Typ = "Text", .Laenge = 15, .NKS = 0, .MaxLaenge = 15, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 9, .Feldname = "EU-Land", .Typ = "Text", .Laenge = 2, .NKS = 0, .MaxLaenge = 2, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 10, .Feldname = "EU-UStID", .Typ = "Text", .Laenge = 13, .NKS = 0, .MaxLaenge = 13, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 11, .Feldname = "Anrede", .Typ = "Text", .Laenge = 30, .NKS = 0, .MaxLaenge = 30, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 12, .Feldname = "Titel/Akad. Grad", .Typ = "Text", .Laenge = 25, .NKS = 0, .MaxLaenge = 25, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 13, .Feldname = "Adelstitel", .Typ = "Text", .Laenge = 15, .NKS = 0, .MaxLaenge = 15, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 14, .Feldname = "Namensvorsatz", .Typ = "Text", .Laenge = 14, .NKS = 0, .MaxLaenge = 14, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 15, .Feldname = "Adressart", .Typ = "Text", .Laenge = 3, .NKS = 0, .MaxLaenge = 3, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 16, .Feldname = "Straße", .Typ = "Text", .Laenge = 36, .NKS = 0, .MaxLaenge = 36, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 17, .Feldname = "Postfach", .Typ = "Text", .Laenge = 10, .NKS = 0, .MaxLaenge = 10, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 18, .Feldname = "Postleitzahl", .Typ = "Text", .Laenge = 10, .NKS = 0, .MaxLaenge = 10, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 19, .Feldname = "Ort", .Typ = "Text", .Laenge = 30, .NKS = 0, .MaxLaenge = 30, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 20, .Feldname = "Land", .Typ = "Text", .Laenge = 2, .NKS = 0, .MaxLaenge = 2, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 21, .Feldname = "Versandzusatz", .Typ = "Text", .Laenge = 50, .NKS = 0, .MaxLaenge = 50, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 22, .Feldname = "Adresszusatz", .Typ = "Text", .Laenge = 36, .NKS = 0, .MaxLaenge = 36, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 23, .Feldname = "Abweichende Anrede", .Typ = "Text", .Laenge = 30, .NKS = 0, .MaxLaenge = 30, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 24, .Feldname = "Abw. Zustellbezeichnung 1", .Typ = "Text", .Laenge = 50, .NKS = 0, .MaxLaenge = 50, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 25, .Feldname = "Abw. Zustellbezeichnung 2", .Typ = "Text", .Laenge = 36, .NKS = 0, .MaxLaenge = 36, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 26, .Feldname = "Kennz. Korrespondenzadresse", .Typ = "Zahl", .Laenge = 1, .NKS = 0, .MaxLaenge = 1, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 27, .Feldname = "Adresse Gültig von", .Typ = "Datum", .Laenge = 8, .NKS = 0, .MaxLaenge = 10, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 28, .Feldname = "Adresse Gültig bis", .Typ = "Datum", .Laenge = 8, .NKS = 0, .MaxLaenge = 10, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 29, .Feldname = "Telefon", .Typ = "Text", .Laenge = 60, .NKS = 0, .MaxLaenge = 60, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 30, .Feldname = "Bemerkung (Telefon)", .Typ = "Text", .Laenge = 40, .NKS = 0, .MaxLaenge = 40, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 31, .Feldname = "Telefon Geschäftsleitung", .Typ = "Text", .Laenge = 60, .NKS = 0, .MaxLaenge = 60, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 32, .Feldname = "Bemerkung (Telefon GL)", .Typ = "Text", .Laenge = 40, .NKS = 0, .MaxLaenge = 40, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 33, .Feldname = "E-Mail", .Typ = "Text", .Laenge = 60, .NKS = 0, .MaxLaenge = 60, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 34, .Feldname = "Bemerkung (E-Mail)", .Typ = "Text", .Laenge = 40, .NKS = 0, .MaxLaenge = 40, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 35, .Feldname = "Internet", .Typ = "Text", .Laenge = 60, .NKS = 0, .MaxLaenge = 60, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 36, .Feldname = "Bemerkung (Internet)", .Typ = "Text", .Laenge = 40, .NKS = 0, .MaxLaenge = 40, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 37, .Feldname = "Fax", .Typ = "Text", .Laenge = 60, .NKS = 0, .MaxLaenge = 60, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 38, .Feldname = "Bemerkung (Fax)", .Typ = "Text", .Laenge = 40, .NKS = 0, .MaxLaenge = 40, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 39, .Feldname = "Sonstige", .Typ = "Text", .Laenge = 60, .NKS = 0, .MaxLaenge = 60, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 40, .Feldname = "Bemerkung (Sonstige)", .Typ = "Text", .Laenge = 40, .NKS = 0, .MaxLaenge = 40, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 41, .Feldname = "Bankleitzahl 1", .Typ = "Text", .Laenge = 8, .NKS = 0, .MaxLaenge = 8, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 42, .Feldname = "Bankbezeichnung 1", .Typ = "Text", .Laenge = 30, .NKS = 0, .MaxLaenge = 30, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 43, .Feldname = "Bank-Kontonummer 1", .Typ = "Text", .Laenge = 10, .NKS = 0, .MaxLaenge = 10, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 44, .Feldname = "Länderkennzeichen 1", .Typ = "Text", .Laenge = 2, .NKS = 0, .MaxLaenge = 2, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 45, .Feldname = "IBAN-Nr. 1", .Typ = "Text", .Laenge = 34, .NKS = 0, .MaxLaenge = 34, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 46, .Feldname = "Leerfeld", .Typ = "Text", .Laenge = 1, .NKS = 0, .MaxLaenge = 1, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 47, .Feldname = "SWIFT-Code 1", .Typ = "Text", .Laenge = 11, .NKS = 0, .MaxLaenge = 11, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 48, .Feldname = "Abw. Kontoinhaber 1", .Typ = "Text", .Laenge = 70, .NKS = 0, .MaxLaenge = 70, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 49, .Feldname = "Kennz. Hauptbankverb. 1", .Typ = "Text", .Laenge = 1, .NKS = 0, .MaxLaenge = 1, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 50, .Feldname = "Bankverb 1 Gültig von", .Typ = "Datum", .Laenge = 8, .NKS = 0, .MaxLaenge = 10, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 51, .Feldname = "Bankverb 1 Gültig bis", .Typ = "Datum", .Laenge = 8, .NKS = 0, .MaxLaenge = 10, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 52, .Feldname = "Bankleitzahl 2", .Typ = "Text", .Laenge = 8, .NKS = 0, .MaxLaenge = 8, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 53, .Feldname = "Bankbezeichnung 2", .Typ = "Text", .Laenge = 30, .NKS = 0, .MaxLaenge = 30, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 54, .Feldname = "Bank-Kontonummer 2", .Typ = "Text", .Laenge = 10, .NKS = 0, .MaxLaenge = 10, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 55, .Feldname = "Länderkennzeichen 2", .Typ = "Text", .Laenge = 2, .NKS = 0, .MaxLaenge = 2, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 56, .Feldname = "IBAN-Nr. 2", .Typ = "Text", .Laenge = 34, .NKS = 0, .MaxLaenge = 34, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 57, .Feldname = "Leerfeld", .Typ = "Text", .Laenge = 1, .NKS = 0, .MaxLaenge = 1, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 58, .Feldname = "SWIFT-Code 2", .Typ = "Text", .Laenge = 11, .NKS = 0, .MaxLaenge = 11, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 59, .Feldname = "Abw. Kontoinhaber 2", .Typ = "Text", .Laenge = 70, .NKS = 0, .MaxLaenge = 70, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 60, .Feldname = "Kennz. Hauptbankverb. 2", .Typ = "Text", .Laenge = 1, .NKS = 0, .MaxLaenge = 1, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 61, .Feldname = "Bankverb 2 Gültig von", .Typ = "Datum", .Laenge = 8, .NKS = 0, .MaxLaenge = 10, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 62, .Feldname = "Bankverb 2 Gültig bis", .Typ = "Datum", .Laenge = 8, .NKS = 0, .MaxLaenge = 10, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 63, .Feldname = "Bankleitzahl 3", .Typ = "Text", .Laenge = 8, .NKS = 0, .MaxLaenge = 8, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 64, .Feldname = "Bankbezeichnung 3", .Typ = "Text", .Laenge = 30, .NKS = 0, .MaxLaenge = 30, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 65, .Feldname = "Bank-Kontonummer 3", .Typ = "Text", .Laenge = 10, .NKS = 0, .MaxLaenge = 10, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 66, .Feldname = "Länderkennzeichen 3", .Typ = "Text", .Laenge = 2, .NKS = 0, .MaxLaenge = 2, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 67, .Feldname = "IBAN-Nr. 3", .Typ = "Text", .Laenge = 34, .NKS = 0, .MaxLaenge = 34, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 68, .Feldname = "Leerfeld", .Typ = "Text", .Laenge = 1, .NKS = 0, .MaxLaenge = 1, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 69, .Feldname = "SWIFT-Code 3", .Typ = "Text", .Laenge = 11, .NKS = 0, .MaxLaenge = 11, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 70, .Feldname = "Abw. Kontoinhaber 3", .Typ = "Text", .Laenge = 70, .NKS = 0, .MaxLaenge = 70, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 71, .Feldname = "Kennz. Hauptbankverb. 3", .Typ = "Text", .Laenge = 1, .NKS = 0, .MaxLaenge = 1, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 72, .Feldname = "Bankverb 3 Gültig von", .Typ = "Datum", .Laenge = 8, .NKS = 0, .MaxLaenge = 10, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 73, .Feldname = "Bankverb 3 Gültig bis", .Typ = "Datum", .Laenge = 8, .NKS = 0, .MaxLaenge = 10, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 74, .Feldname = "Bankleitzahl 4", .Typ = "Text", .Laenge = 8, .NKS = 0, .MaxLaenge = 8, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 75, .Feldname = "Bankbezeichnung 4", .Typ = "Text", .Laenge = 30, .NKS = 0, .MaxLaenge = 30, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 76, .Feldname = "Bank-Kontonummer 4", .Typ = "Text", .Laenge = 10, .NKS = 0, .MaxLaenge = 10, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 77, .Feldname = "Länderkennzeichen 4", .Typ = "Text", .Laenge = 2, .NKS = 0, .MaxLaenge = 2, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 78, .Feldname = "IBAN-Nr. 4", .Typ = "Text", .Laenge = 34, .NKS = 0, .MaxLaenge = 34, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 79, .Feldname = "Leerfeld", .Typ = "Text", .Laenge = 1, .NKS = 0, .MaxLaenge = 1, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 80, .Feldname = "SWIFT-Code 4", .Typ = "Text", .Laenge = 11, .NKS = 0, .MaxLaenge = 11, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 81, .Feldname = "Abw. Kontoinhaber 4", .Typ = "Text", .Laenge = 70, .NKS = 0, .MaxLaenge = 70, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 82, .Feldname = "Kennz. Hauptbankverb. 4", .Typ = "Text", .Laenge = 1, .NKS = 0, .MaxLaenge = 1, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 83, .Feldname = "Bankverb 4 Gültig von", .Typ = "Datum", .Laenge = 8, .NKS = 0, .MaxLaenge = 10, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 84, .Feldname = "Bankverb 4 Gültig bis", .Typ = "Datum", .Laenge = 8, .NKS = 0, .MaxLaenge = 10, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 85, .Feldname = "Bankleitzahl 5", .Typ = "Text", .Laenge = 8, .NKS = 0, .MaxLaenge = 8, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 86, .Feldname = "Bankbezeichnung 5", .Typ = "Text", .Laenge = 30, .NKS = 0, .MaxLaenge = 30, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 87, .Feldname = "Bank-Kontonummer 5", .Typ = "Text", .Laenge = 10, .NKS = 0, .MaxLaenge = 10, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 88, .Feldname = "Länderkennzeichen 5", .Typ = "Text", .Laenge = 2, .NKS = 0, .MaxLaenge = 2, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 89, .Feldname = "IBAN-Nr. 5", .Typ = "Text", .Laenge = 34, .NKS = 0, .MaxLaenge = 34, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 90, .Feldname = "Leerfeld", .Typ = "Text", .Laenge = 1, .NKS = 0, .MaxLaenge = 1, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 91, .Feldname = "SWIFT-Code 5", .Typ = "Text", .Laenge = 11, .NKS = 0, .MaxLaenge = 11, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 92, .Feldname = "Abw. Kontoinhaber 5", .Typ = "Text", .Laenge = 70, .NKS = 0, .MaxLaenge = 70, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 93, .Feldname = "Kennz. Hauptbankverb. 5", .Typ = "Text", .Laenge = 1, .NKS = 0, .MaxLaenge = 1, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 94, .Feldname = "Bankverb 5 Gültig von", .Typ = "Datum", .Laenge = 8, .NKS = 0, .MaxLaenge = 10, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 95, .Feldname = "Bankverb 5 Gültig bis", .Typ = "Datum", .Laenge = 8, .NKS = 0, .MaxLaenge = 10, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 96, .Feldname = "Leerfeld", .Typ = "Text", .Laenge = 1, .NKS = 0, .MaxLaenge = 1, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 97, .Feldname = "Briefanrede", .Typ = "Text", .Laenge = 100, .NKS = 0, .MaxLaenge = 100, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 98, .Feldname = "Grußformel", .Typ = "Text", .Laenge = 50, .NKS = 0, .MaxLaenge = 50, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 99, .Feldname = "Kunden-/Lief.-Nr.", .Typ = "Text", .Laenge = 15, .NKS = 0, .MaxLaenge = 15, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 100, .Feldname = "Steuernummer", .Typ = "Text", .Laenge = 20, .NKS = 0, .MaxLaenge = 20, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 101, .Feldname = "Sprache", .Typ = "Zahl", .Laenge = 2, .NKS = 0, .MaxLaenge = 2, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 102, .Feldname = "Ansprechpartner", .Typ = "Text", .Laenge = 40, .NKS = 0, .MaxLaenge = 40, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 103, .Feldname = "Vertreter", .Typ = "Text", .Laenge = 40, .NKS = 0, .MaxLaenge = 40, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 104, .Feldname = "Sachbearbeiter", .Typ = "Text", .Laenge = 40, .NKS = 0, .MaxLaenge = 40, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 105, .Feldname = "Diverse-Konto", .Typ = "Zahl", .Laenge = 1, .NKS = 0, .MaxLaenge = 1, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 106, .Feldname = "Ausgabeziel", .Typ = "Zahl", .Laenge = 1, .NKS = 0, .MaxLaenge = 1, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 107, .Feldname = "Währungssteuerung", .Typ = "Text", .Laenge = 1, .NKS = 0, .MaxLaenge = 1, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 108, .Feldname = "Kreditlimit (Debitor)", .Typ = "Betrag", .Laenge = 10, .NKS = 0, .MaxLaenge = 13, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 109, .Feldname = "Zahlungsbedingung", .Typ = "Zahl", .Laenge = 3, .NKS = 0, .MaxLaenge = 3, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 110, .Feldname = "Fälligkeit in Tagen (Debitor)", .Typ = "Zahl", .Laenge = 3, .NKS = 0, .MaxLaenge = 3, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 111, .Feldname = "Skonto in Prozent (Debitor)", .Typ = "Zahl", .Laenge = 2, .NKS = 2, .MaxLaenge = 5, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 112, .Feldname = "Kreditoren-Ziel 1 Tg.", .Typ = "Zahl", .Laenge = 2, .NKS = 0, .MaxLaenge = 2, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 113, .Feldname = "Kreditoren-Skonto 1 %", .Typ = "Zahl", .Laenge = 2, .NKS = 2, .MaxLaenge = 5, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 114, .Feldname = "Kreditoren-Ziel 2 Tg.", .Typ = "Zahl", .Laenge = 2, .NKS = 0, .MaxLaenge = 2, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 115, .Feldname = "Kreditoren-Skonto 2 %", .Typ = "Zahl", .Laenge = 2, .NKS = 2, .MaxLaenge = 5, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 116, .Feldname = "Kreditoren-Ziel 3 Brutto Tg.", .Typ = "Zahl", .Laenge = 3, .NKS = 0, .MaxLaenge = 3, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 117, .Feldname = "Kreditoren-Ziel 4 Tg.", .Typ = "Zahl", .Laenge = 2, .NKS = 0, .MaxLaenge = 2, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 118, .Feldname = "Kreditoren-Skonto 4 %", .Typ = "Zahl", .Laenge = 2, .NKS = 2, .MaxLaenge = 5, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 119, .Feldname = "Kreditoren-Ziel 5 Tg.", .Typ = "Zahl", .Laenge = 2, .NKS = 0, .MaxLaenge = 2, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 120, .Feldname = "Kreditoren-Skonto 5 %", .Typ = "Zahl", .Laenge = 2, .NKS = 2, .MaxLaenge = 5, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 121, .Feldname = "Mahnung", .Typ = "Zahl", .Laenge = 1, .NKS = 0, .MaxLaenge = 1, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 122, .Feldname = "Kontoauszug", .Typ = "Zahl", .Laenge = 1, .NKS = 0, .MaxLaenge = 1, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 123, .Feldname = "Mahntext 1", .Typ = "Zahl", .Laenge = 1, .NKS = 0, .MaxLaenge = 1, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 124, .Feldname = "Mahntext 2", .Typ = "Zahl", .Laenge = 1, .NKS = 0, .MaxLaenge = 1, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 125, .Feldname = "Mahntext 3", .Typ = "Zahl", .Laenge = 1, .NKS = 0, .MaxLaenge = 1, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 126, .Feldname = "Kontoauszugstext", .Typ = "Zahl", .Laenge = 1, .NKS = 0, .MaxLaenge = 1, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 127, .Feldname = "Mahnlimit Betrag", .Typ = "Betrag", .Laenge = 5, .NKS = 2, .MaxLaenge = 9, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 128, .Feldname = "Mahnlimit %", .Typ = "Zahl", .Laenge = 2, .NKS = 2, .MaxLaenge = 5, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 129, .Feldname = "Zinsberechnung", .Typ = "Zahl", .Laenge = 1, .NKS = 0, .MaxLaenge = 1, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 130, .Feldname = "Mahnzinssatz 1", .Typ = "Zahl", .Laenge = 2, .NKS = 2, .MaxLaenge = 5, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 131, .Feldname = "Mahnzinssatz 2", .Typ = "Zahl", .Laenge = 2, .NKS = 2, .MaxLaenge = 5, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 132, .Feldname = "Mahnzinssatz 3", .Typ = "Zahl", .Laenge = 2, .NKS = 2, .MaxLaenge = 5, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 133, .Feldname = "Lastschrift", .Typ = "Text", .Laenge = 1, .NKS = 0, .MaxLaenge = 1, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 134, .Feldname = "Verfahren", .Typ = "Text", .Laenge = 1, .NKS = 0, .MaxLaenge = 1, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 135, .Feldname = "Mandantenbank", .Typ = "Zahl", .Laenge = 4, .NKS = 0, .MaxLaenge = 4, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 136, .Feldname = "Zahlungsträger", .Typ = "Text", .Laenge = 1, .NKS = 0, .MaxLaenge = 1, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 137, .Feldname = "Indiv. Feld 1", .Typ = "Text", .Laenge = 40, .NKS = 0, .MaxLaenge = 40, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 138, .Feldname = "Indiv. Feld 2", .Typ = "Text", .Laenge = 40, .NKS = 0, .MaxLaenge = 40, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 139, .Feldname = "Indiv. Feld 3", .Typ = "Text", .Laenge = 40, .NKS = 0, .MaxLaenge = 40, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 140, .Feldname = "Indiv. Feld 4", .Typ = "Text", .Laenge = 40, .NKS = 0, .MaxLaenge = 40, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 141, .Feldname = "Indiv. Feld 5", .Typ = "Text", .Laenge = 40, .NKS = 0, .MaxLaenge = 40, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 142, .Feldname = "Indiv. Feld 6", .Typ = "Text", .Laenge = 40, .NKS = 0, .MaxLaenge = 40, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 143, .Feldname = "Indiv. Feld 7", .Typ = "Text", .Laenge = 40, .NKS = 0, .MaxLaenge = 40, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 144, .Feldname = "Indiv. Feld 8", .Typ = "Text", .Laenge = 40, .NKS = 0, .MaxLaenge = 40, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 145, .Feldname = "Indiv. Feld 9", .Typ = "Text", .Laenge = 40, .NKS = 0, .MaxLaenge = 40, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 146, .Feldname = "Indiv. Feld 10", .Typ = "Text", .Laenge = 40, .NKS = 0, .MaxLaenge = 40, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 147, .Feldname = "Indiv. Feld 11", .Typ = "Text", .Laenge = 40, .NKS = 0, .MaxLaenge = 40, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 148, .Feldname = "Indiv. Feld 12", .Typ = "Text", .Laenge = 40, .NKS = 0, .MaxLaenge = 40, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 149, .Feldname = "Indiv. Feld 13", .Typ = "Text", .Laenge = 40, .NKS = 0, .MaxLaenge = 40, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 150, .Feldname = "Indiv. Feld 14", .Typ = "Text", .Laenge = 40, .NKS = 0, .MaxLaenge = 40, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 151, .Feldname = "Indiv. Feld 15", .Typ = "Text", .Laenge = 40, .NKS = 0, .MaxLaenge = 40, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 152, .Feldname = "Abweichende Anrede (Rechnungsadresse)", .Typ = "Text", .Laenge = 30, .NKS = 0, .MaxLaenge = 30, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 153, .Feldname = "Adressart (Rechnungsadresse)", .Typ = "Text", .Laenge = 3, .NKS = 0, .MaxLaenge = 3, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 154, .Feldname = "Straße (Rechnungsadresse)", .Typ = "Text", .Laenge = 36, .NKS = 0, .MaxLaenge = 36, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 155, .Feldname = "Postfach (Rechnungsadresse)", .Typ = "Text", .Laenge = 10, .NKS = 0, .MaxLaenge = 10, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 156, .Feldname = "Postleitzahl (Rechnungsadresse)", .Typ = "Text", .Laenge = 10, .NKS = 0, .MaxLaenge = 10, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 157, .Feldname = "Ort (Rechnungsadresse)", .Typ = "Text", .Laenge = 30, .NKS = 0, .MaxLaenge = 30, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 158, .Feldname = "Land (Rechnungsadresse)", .Typ = "Text", .Laenge = 2, .NKS = 0, .MaxLaenge = 2, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 159, .Feldname = "Versandzusatz (Rechnungsadresse)", .Typ = "Text", .Laenge = 50, .NKS = 0, .MaxLaenge = 50, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 160, .Feldname = "Adresszusatz (Rechnungsadresse)", .Typ = "Text", .Laenge = 36, .NKS = 0, .MaxLaenge = 36, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 161, .Feldname = "Abw. Zustellbezeichnung 1 (Rechnungsadresse)", .Typ = "Text", .Laenge = 50, .NKS = 0, .MaxLaenge = 50, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 162, .Feldname = "Abw. Zustellbezeichnung 2 (Rechnungsadresse)", .Typ = "Text", .Laenge = 36, .NKS = 0, .MaxLaenge = 36, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 163, .Feldname = "Adresse Gültig von (Rechnungsadresse)", .Typ = "Datum", .Laenge = 8, .NKS = 0, .MaxLaenge = 10, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 164, .Feldname = "Adresse Gültig bis (Rechnungsadresse)", .Typ = "Datum", .Laenge = 8, .NKS = 0, .MaxLaenge = 10, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 165, .Feldname = "Bankleitzahl 6", .Typ = "Text", .Laenge = 8, .NKS = 0, .MaxLaenge = 8, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 166, .Feldname = "Bankbezeichnung 6", .Typ = "Text", .Laenge = 30, .NKS = 0, .MaxLaenge = 30, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 167, .Feldname = "Bank-Kontonummer 6", .Typ = "Text", .Laenge = 10, .NKS = 0, .MaxLaenge = 10, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 168, .Feldname = "Länderkennzeichen 6", .Typ = "Text", .Laenge = 2, .NKS = 0, .MaxLaenge = 2, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 169, .Feldname = "IBAN-Nr. 6", .Typ = "Text", .Laenge = 34, .NKS = 0, .MaxLaenge = 34, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 170, .Feldname = "Leerfeld", .Typ = "Text", .Laenge = 1, .NKS = 0, .MaxLaenge = 1, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 171, .Feldname = "SWIFT-Code 6", .Typ = "Text", .Laenge = 11, .NKS = 0, .MaxLaenge = 11, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 172, .Feldname = "Abw. Kontoinhaber 6", .Typ = "Text", .Laenge = 70, .NKS = 0, .MaxLaenge = 70, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 173, .Feldname = "Kennz. Hauptbankverb. 6", .Typ = "Text", .Laenge = 1, .NKS = 0, .MaxLaenge = 1, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 174, .Feldname = "Bankverb 6 Gültig von", .Typ = "Datum", .Laenge = 8, .NKS = 0, .MaxLaenge = 10, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 175, .Feldname = "Bankverb 6 Gültig bis", .Typ = "Datum", .Laenge = 8, .NKS = 0, .MaxLaenge = 10, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 176, .Feldname = "Bankleitzahl 7", .Typ = "Text", .Laenge = 8, .NKS = 0, .MaxLaenge = 8, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 177, .Feldname = "Bankbezeichnung 7", .Typ = "Text", .Laenge = 30, .NKS = 0, .MaxLaenge = 30, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 178, .Feldname = "Bank-Kontonummer 7", .Typ = "Text", .Laenge = 10, .NKS = 0, .MaxLaenge = 10, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 179, .Feldname = "Länderkennzeichen 7", .Typ = "Text", .Laenge = 2, .NKS = 0, .MaxLaenge = 2, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 180, .Feldname = "IBAN-Nr. 7", .Typ = "Text", .Laenge = 34, .NKS = 0, .MaxLaenge = 34, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 181, .Feldname = "Leerfeld", .Typ = "Text", .Laenge = 1, .NKS = 0, .MaxLaenge = 1, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 182, .Feldname = "SWIFT-Code 7", .Typ = "Text", .Laenge = 11, .NKS = 0, .MaxLaenge = 11, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 183, .Feldname = "Abw. Kontoinhaber 7", .Typ = "Text", .Laenge = 70, .NKS = 0, .MaxLaenge = 70, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 184, .Feldname = "Kennz. Hauptbankverb. 7", .Typ = "Text", .Laenge = 1, .NKS = 0, .MaxLaenge = 1, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 185, .Feldname = "Bankverb 7 Gültig von", .Typ = "Datum", .Laenge = 8, .NKS = 0, .MaxLaenge = 10, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 186, .Feldname = "Bankverb 7 Gültig bis", .Typ = "Datum", .Laenge = 8, .NKS = 0, .MaxLaenge = 10, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 187, .Feldname = "Bankleitzahl 8", .Typ = "Text", .Laenge = 8, .NKS = 0, .MaxLaenge = 8, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 188, .Feldname = "Bankbezeichnung 8", .Typ = "Text", .Laenge = 30, .NKS = 0, .MaxLaenge = 30, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 189, .Feldname = "Bank-Kontonummer 8", .Typ = "Text", .Laenge = 10, .NKS = 0, .MaxLaenge = 10, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 190, .Feldname = "Länderkennzeichen 8", .Typ = "Text", .Laenge = 2, .NKS = 0, .MaxLaenge = 2, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 191, .Feldname = "IBAN-Nr. 8", .Typ = "Text", .Laenge = 34, .NKS = 0, .MaxLaenge = 34, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 192, .Feldname = "Leerfeld", .Typ = "Text", .Laenge = 1, .NKS = 0, .MaxLaenge = 1, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 193, .Feldname = "SWIFT-Code 8", .Typ = "Text", .Laenge = 11, .NKS = 0, .MaxLaenge = 11, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 194, .Feldname = "Abw. Kontoinhaber 8", .Typ = "Text", .Laenge = 70, .NKS = 0, .MaxLaenge = 70, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 195, .Feldname = "Kennz. Hauptbankverb. 8", .Typ = "Text", .Laenge = 1, .NKS = 0, .MaxLaenge = 1, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 196, .Feldname = "Bankverb 8 Gültig von", .Typ = "Datum", .Laenge = 8, .NKS = 0, .MaxLaenge = 10, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 197, .Feldname = "Bankverb 8 Gültig bis", .Typ = "Datum", .Laenge = 8, .NKS = 0, .MaxLaenge = 10, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 198, .Feldname = "Bankleitzahl 9", .Typ = "Text", .Laenge = 8, .NKS = 0, .MaxLaenge = 8, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 199, .Feldname = "Bankbezeichnung 9", .Typ = "Text", .Laenge = 30, .NKS = 0, .MaxLaenge = 30, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 200, .Feldname = "Bank-Kontonummer 9", .Typ = "Text", .Laenge = 10, .NKS = 0, .MaxLaenge = 10, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 201, .Feldname = "Länderkennzeichen 9", .Typ = "Text", .Laenge = 2, .NKS = 0, .MaxLaenge = 2, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 202, .Feldname = "IBAN-Nr. 9", .Typ = "Text", .Laenge = 34, .NKS = 0, .MaxLaenge = 34, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 203, .Feldname = "Leerfeld", .Typ = "Text", .Laenge = 1, .NKS = 0, .MaxLaenge = 1, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 204, .Feldname = "SWIFT-Code 9", .Typ = "Text", .Laenge = 11, .NKS = 0, .MaxLaenge = 11, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 205, .Feldname = "Abw. Kontoinhaber 9", .Typ = "Text", .Laenge = 70, .NKS = 0, .MaxLaenge = 70, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 206, .Feldname = "Kennz. Hauptbankverb. 9", .Typ = "Text", .Laenge = 1, .NKS = 0, .MaxLaenge = 1, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 207, .Feldname = "Bankverb 9 Gültig von", .Typ = "Datum", .Laenge = 8, .NKS = 0, .MaxLaenge = 10, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 208, .Feldname = "Bankverb 9 Gültig bis", .Typ = "Datum", .Laenge = 8, .NKS = 0, .MaxLaenge = 10, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 209, .Feldname = "Bankleitzahl 10", .Typ = "Text", .Laenge = 8, .NKS = 0, .MaxLaenge = 8, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 210, .Feldname = "Bankbezeichnung 10", .Typ = "Text", .Laenge = 30, .NKS = 0, .MaxLaenge = 30, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 211, .Feldname = "Bank-Kontonummer 10", .Typ = "Text", .Laenge = 10, .NKS = 0, .MaxLaenge = 10, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 212, .Feldname = "Länderkennzeichen 10", .Typ = "Text", .Laenge = 2, .NKS = 0, .MaxLaenge = 2, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 213, .Feldname = "IBAN-Nr. 10", .Typ = "Text", .Laenge = 34, .NKS = 0, .MaxLaenge = 34, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 214, .Feldname = "Leerfeld", .Typ = "Text", .Laenge = 1, .NKS = 0, .MaxLaenge = 1, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 215, .Feldname = "SWIFT-Code 10", .Typ = "Text", .Laenge = 11, .NKS = 0, .MaxLaenge = 11, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 216, .Feldname = "Abw. Kontoinhaber 10", .Typ = "Text", .Laenge = 70, .NKS = 0, .MaxLaenge = 70, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 217, .Feldname = "Kennz. Hauptbankverb. 10", .Typ = "Text", .Laenge = 1, .NKS = 0, .MaxLaenge = 1, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 218, .Feldname = "Bankverb 10 Gültig von", .Typ = "Datum", .Laenge = 8, .NKS = 0, .MaxLaenge = 10, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 219, .Feldname = "Bankverb 10 Gültig bis", .Typ = "Datum", .Laenge = 8, .NKS = 0, .MaxLaenge = 10, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 220, .Feldname = "Nummer Fremdsystem", .Typ = "Text", .Laenge = 15, .NKS = 0, .MaxLaenge = 15, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 221, .Feldname = "Insolvent", .Typ = "Zahl", .Laenge = 1, .NKS = 0, .MaxLaenge = 1, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 222, .Feldname = "SEPA-Mandatsreferenz 1", .Typ = "Text", .Laenge = 35, .NKS = 0, .MaxLaenge = 35, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 223, .Feldname = "SEPA-Mandatsreferenz 2", .Typ = "Text", .Laenge = 35, .NKS = 0, .MaxLaenge = 35, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 224, .Feldname = "SEPA-Mandatsreferenz 3", .Typ = "Text", .Laenge = 35, .NKS = 0, .MaxLaenge = 35, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 225, .Feldname = "SEPA-Mandatsreferenz 4", .Typ = "Text", .Laenge = 35, .NKS = 0, .MaxLaenge = 35, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 226, .Feldname = "SEPA-Mandatsreferenz 5", .Typ = "Text", .Laenge = 35, .NKS = 0, .MaxLaenge = 35, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 227, .Feldname = "SEPA-Mandatsreferenz 6", .Typ = "Text", .Laenge = 35, .NKS = 0, .MaxLaenge = 35, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 228, .Feldname = "SEPA-Mandatsreferenz 7", .Typ = "Text", .Laenge = 35, .NKS = 0, .MaxLaenge = 35, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 229, .Feldname = "SEPA-Mandatsreferenz 8", .Typ = "Text", .Laenge = 35, .NKS = 0, .MaxLaenge = 35, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 230, .Feldname = "SEPA-Mandatsreferenz 9", .Typ = "Text", .Laenge = 35, .NKS = 0, .MaxLaenge = 35, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 231, .Feldname = "SEPA-Mandatsreferenz 10", .Typ = "Text", .Laenge = 35, .NKS = 0, .MaxLaenge = 35, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 232, .Feldname = "Verknüpftes OPOS-Konto", .Typ = "Konto", .Laenge = 9, .NKS = 0, .MaxLaenge = 9, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 233, .Feldname = "Mahnsperre bis", .Typ = "Datum", .Laenge = 8, .NKS = 0, .MaxLaenge = 10, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 234, .Feldname = "Lastschriftsperre bis", .Typ = "Datum", .Laenge = 8, .NKS = 0, .MaxLaenge = 10, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 235, .Feldname = "Zahlungssperre bis", .Typ = "Datum", .Laenge = 8, .NKS = 0, .MaxLaenge = 10, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 236, .Feldname = "Gebührenberechnung", .Typ = "Zahl", .Laenge = 1, .NKS = 0, .MaxLaenge = 1, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 237, .Feldname = "Mahngebühr 1", .Typ = "Zahl", .Laenge = 2, .NKS = 2, .MaxLaenge = 5, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 238, .Feldname = "Mahngebühr 2", .Typ = "Zahl", .Laenge = 2, .NKS = 2, .MaxLaenge = 5, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 239, .Feldname = "Mahngebühr 3", .Typ = "Zahl", .Laenge = 2, .NKS = 2, .MaxLaenge = 5, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 240, .Feldname = "Pauschalenberechnung", .Typ = "Zahl", .Laenge = 1, .NKS = 0, .MaxLaenge = 1, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 241, .Feldname = "Verzugspauschale 1", .Typ = "Zahl", .Laenge = 3, .NKS = 2, .MaxLaenge = 5, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 242, .Feldname = "Verzugspauschale 2", .Typ = "Zahl", .Laenge = 3, .NKS = 2, .MaxLaenge = 5, .MussFeld = False}},
                         {New DATEVFeldbeschreibung With {.Nr = 243, .Feldname = "Verzugspauschale 3", .Typ = "Zahl", .Laenge = 3, .NKS = 2, .MaxLaenge = 5, .MussFeld = False}}
                     }
                ' Fields 244 to 254 exist only for DATEV_2018. Every other version ends at field
                ' 243.
                If DATEVVersion = EnumDATEVVersion.DATEV_2018 Then
                    ' The appended entries are added in Nr order, so they continue the sequence
                    ' right after 243 with no gap. A new version-specific field has to keep that
                    ' order to preserve the gapless numbering.
                    Liste.Add(
                        New DATEVFeldbeschreibung With {.Nr = 244, .Feldname = "Alternativer Suchname", .Typ = "Text", .Laenge = 50, .NKS = 0, .MaxLaenge = 50, .MussFeld = False})
                    Liste.Add(
                        New DATEVFeldbeschreibung With {.Nr = 245, .Feldname = "Status", .Typ = "Zahl", .Laenge = 1, .NKS = 0, .MaxLaenge = 1, .MussFeld = False})
                    Liste.Add(
                        New DATEVFeldbeschreibung With {.Nr = 246, .Feldname = "Anschrift manuell geändert (Korrespondenzadresse)", .Typ = "Zahl", .Laenge = 1, .NKS = 0, .MaxLaenge = 1, .MussFeld = False})
                    ' Fields 247 and 249 are the widest text columns at 306 characters each. Each
                    ' is paired with a one-digit Zahl flag directly before it, field 246 and field
                    ' 248.
                    Liste.Add(
                        New DATEVFeldbeschreibung With {.Nr = 247, .Feldname = "Anschrift individuell (Korrespondenzadresse)", .Typ = "Text", .Laenge = 306, .NKS = 0, .MaxLaenge = 306, .MussFeld = False})
                    Liste.Add(
                        New DATEVFeldbeschreibung With {.Nr = 248, .Feldname = "Anschrift manuell geändert (Rechnungsadresse)", .Typ = "Zahl", .Laenge = 1, .NKS = 0, .MaxLaenge = 1, .MussFeld = False})
                    Liste.Add(
                        New DATEVFeldbeschreibung With {.Nr = 249, .Feldname = "Anschrift individuell (Rechnungsadresse)", .Typ = "Text", .Laenge = 306, .NKS = 0, .MaxLaenge = 306, .MussFeld = False})
                    Liste.Add(
                        New DATEVFeldbeschreibung With {.Nr = 250, .Feldname = "Fristberechnung bei Debitor", .Typ = "Zahl", .Laenge = 1, .NKS = 0, .MaxLaenge = 1, .MussFeld = False})
                    ' Mahnfrist 1 to 3 and Letzte Frist are all Zahl columns of width 3 without
                    ' decimals, so each holds whole numbers up to 999.
                    Liste.Add(
                        New DATEVFeldbeschreibung With {.Nr = 251, .Feldname = "Mahnfrist 1", .Typ = "Zahl", .Laenge = 3, .NKS = 0, .MaxLaenge = 3, .MussFeld = False})
                    Liste.Add(
                        New DATEVFeldbeschreibung With {.Nr = 252, .Feldname = "Mahnfrist 2", .Typ = "Zahl", .Laenge = 3, .NKS = 0, .MaxLaenge = 3, .MussFeld = False})
                    Liste.Add(
                        New DATEVFeldbeschreibung With {.Nr = 253, .Feldname = "Mahnfrist 3", .Typ = "Zahl", .Laenge = 3, .NKS = 0, .MaxLaenge = 3, .MussFeld = False})
                    Liste.Add(
                        New DATEVFeldbeschreibung With {.Nr = 254, .Feldname = "Letzte Frist", .Typ = "Zahl", .Laenge = 3, .NKS = 0, .MaxLaenge = 3, .MussFeld = False})
                End If

                ' OfType turns the typed list into the interface list the caller expects. Entries
                ' keep their order.
                lst = Liste.OfType(Of Interfaces.IFeldbeschreibung).ToList
            Catch ex As Exception
                Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
            End Try
            Return lst
        End Function

        ''' <summary>
        ''' Being Protected Overrides, this method is reached through the inherited table rather
        ''' than by outside callers. It reads only settings fixed in the constructor, so repeated
        ''' calls produce equal headers. Datenkategorie is written as a text literal, and CStr turns
        ''' Sachkontenlaenge 4 into "4".
        ''' </summary>
        Protected Overrides Function HeaderErzeugen() As DATEVHeader
            ' Datenkategorie and Formatname are fixed for this table. Versionsnummer and
            ' Formatversion are derived from DATEVVersion, so only those two follow the chosen
            ' version.
            Return New DATEVHeader With {
                .DATEVFormat_KZ = "EXTF",
                .Versionsnummer = DATEVHeader.GetHeaderVersionsummer(DATEVVersion),
                .Datenkategorie = "16",
                .Formatname = "Debitoren/Kreditoren",
                .Formatversion = DATEVHeader.GetFormatVersion(DATEVVersion, DATEVDatenkategorie),
                .Berater = BeraterNr,
                .Mandant = MandantenNr,
                .WJ_Beginn = WJ_Beginn,
                .Sachkontennummernlaenge = CStr(Sachkontenlaenge)
                }
        End Function

#End Region

#Region "PrivateMethods"

        ''' <summary>
        ''' Builds one row from an address and its FIBU record, which may be Nothing. Only the
        ''' fields that have a value are added.
        ''' </summary>
        Private Function TabellenZeileErzeugen(pAdr As Common.VB.Data.Entities.Adresse, pFIBU As Common.VB.Data.Entities.FIBU) As Dictionary(Of String, Object)
            ' Each address gets a fresh dictionary, so no value can carry over from one row to the
            ' next. Keys appear only when a branch below assigns them, and assigning an existing
            ' key again would simply overwrite it.
            Dim Zeile As New Dictionary(Of String, Object)
            ' Vorab die "Hilfs"-Dinge
            Dim strName1 As String = ""
            ' Every path below assigns strKtoNr, either from the Gegenkonto or from KundenNr. Its
            ' empty start value therefore never reaches Kontonummer on its own.
            Dim strKtoNr As String = ""

            ' The supplier and customer branches differ only in whether the
            ' GegenkontoStattLieferantenNr option gates the use of the Gegenkonto. Any change to
            ' the padding or trimming has to be made in both branches.
            If Kreditoren Then
                ' Decides for each row whether the Gegenkonto replaces the derived number. It
                ' stays False when the address has no FIBU record, which makes the KundenNr path
                ' the default.
                Dim blnGegenkonto As Boolean = False
                If Not IsNothing(pFIBU) Then
                    ' For suppliers, the Gegenkonto replaces the number only when
                    ' GegenkontoStattLieferantenNr is set and the Gegenkonto is not zero. The And
                    ' evaluates both sides, but pFIBU is already known not to be Nothing here.
                    If GegenkontoStattLieferantenNr And pFIBU.Gegenkonto <> 0 Then
                        blnGegenkonto = True
                    End If
                End If

                ' Example: with the option set and Gegenkonto 70010, Kontonummer is the text of
                ' 70010, even when both padding and trimming are switched on. With Gegenkonto 0
                ' the KundenNr path runs instead.
                If blnGegenkonto Then
                    ' A Gegenkonto is written exactly as stored. Neither the padding nor the
                    ' trimming applies to it.
                    strKtoNr = pFIBU.Gegenkonto.ToString
                Else
                    ' KundenNr is used as text here and is converted to a number only inside the
                    ' padding step.
                    strKtoNr = pAdr.KundenNr
                    ' Example of the full supplier path with both options on and Sachkontenlaenge
                    ' 5: KundenNr "70123" becomes "1070123" and is then cut to its last six
                    ' characters, "070123".
                    If KundenNrSachkontoAuffuellen Then
                        ' Sachkonto aufüllen
                        If IsNumeric(strKtoNr) Then
                            ' The padding only happens when the text parses as a number. A
                            ' non-numeric KundenNr passes through unchanged. A value beyond the
                            ' Long range makes CLng throw. That exception ends the loop in
                            ' AusDBLesen, so only the rows built before it stay in Tabelle.
                            strKtoNr = CStr(CLng(strKtoNr) + 1000000)
                        End If
                    End If
                    ' With trimming on and padding off, a longer number loses its leading
                    ' characters: "12345678" with Sachkontenlaenge 4 becomes "45678". Non-numeric
                    ' numbers are cut the same way, since Right works on text.
                    If KundenNrNachSachkonto Then
                        ' Right keeps only the last Sachkontenlaenge + 1 characters. A shorter
                        ' value passes through unchanged. This step runs after the padding step,
                        ' so the two together give a fixed width. For example, KundenNr "345"
                        ' becomes "1000345" after padding, and with Sachkontenlaenge 4 the last
                        ' five characters "00345" remain.
                        strKtoNr = Right(strKtoNr, Sachkontenlaenge + 1)
                    End If
                End If

            Else

                Dim blnGegenkonto As Boolean = False
                If Not IsNothing(pFIBU) Then
                    ' For customers, any non-zero Gegenkonto replaces the number, whatever
                    ' GegenkontoStattLieferantenNr says. That option only affects the supplier
                    ' branch.
                    If pFIBU.Gegenkonto <> 0 Then
                        blnGegenkonto = True
                    End If
                End If

                ' Example: a customer whose FIBU record has Gegenkonto 10001 gets Kontonummer
                ' "10001" even when GegenkontoStattLieferantenNr is False and both KundenNr
                ' options are on.
                If blnGegenkonto Then
                    ' As in the supplier branch, the Gegenkonto bypasses both padding and
                    ' trimming.
                    strKtoNr = pFIBU.Gegenkonto.ToString
                Else
                    ' Example with padding off and trimming on, Sachkontenlaenge 4: KundenNr
                    ' "10045" already has five characters and passes unchanged, while "210045"
                    ' becomes "10045".
                    strKtoNr = pAdr.KundenNr
                    If KundenNrSachkontoAuffuellen Then
                        ' Sachkonto aufüllen
                        If IsNumeric(strKtoNr) Then
                            ' This padding matches the supplier branch: 1000000 is added only to
                            ' numeric numbers, so "12345" becomes "1012345".
                            strKtoNr = CStr(CLng(strKtoNr) + 1000000)
                        End If
                    End If
                    If KundenNrNachSachkonto Then
                        ' This trim matches the supplier branch: it keeps the last
                        ' Sachkontenlaenge + 1 characters after any padding.
                        strKtoNr = Right(strKtoNr, Sachkontenlaenge + 1)
                    End If
                End If
            End If
            ' The keys of Zeile are the Feldname texts from GetFeldBeschreibungen, spelled
            ' character for character. A field that is never assigned stays absent from the
            ' dictionary.
            Zeile("Kontonummer") = strKtoNr

            ' The Anrede must match one of these texts exactly, including case. Anything else,
            ' including an empty or Nothing Anrede, falls through to the "keine Angabe" branch,
            ' because VB compares Nothing as an empty string.
            If pAdr.AdressAnrede = "Frau" Or pAdr.AdressAnrede = "Herr" Or pAdr.AdressAnrede = "Herrn" Or pAdr.AdressAnrede = "Eheleute" Or pAdr.AdressAnrede = "Familie" Then
                ' Natürliche Person
                strName1 = pAdr.Name1
                ' Name1 is read as "Surname, Given". The text before the first comma becomes the
                ' name, and the text after it becomes the first name without leading spaces. For
                ' example, "Surname, Given" gives "Surname" and "Given". Any further commas stay
                ' in the first name.
                If strName1.Contains(",") Then
                    ' Substring up to the comma keeps any spaces before the comma, and nothing
                    ' trims the end, so "Surname , Given" gives the name "Surname " with a
                    ' trailing space.
                    Zeile("Name (Adressattyp natürl. Person)") = strName1.Substring(0, strName1.IndexOf(","))
                    ' IndexOf finds the first comma again, and LTrim removes only leading spaces,
                    ' so "Surname,Given" without a space also splits correctly. Trailing spaces of
                    ' Name1 stay in the first name.
                    Zeile("Vorname (Adressattyp natürl. Person)") = LTrim(strName1.Substring(strName1.IndexOf(",") + 1))
                Else
                    ' Without a comma, the whole Name1 becomes the name and the first name is
                    ' written as an explicit empty string. Both natural-person keys are therefore
                    ' present in every row with Adressattyp 1.
                    Zeile("Name (Adressattyp natürl. Person)") = strName1
                    Zeile("Vorname (Adressattyp natürl. Person)") = ""
                End If
                ' Exactly one of the three name fields is filled for each row, and Adressattyp
                ' must agree with it: 1 for a natural person, 2 for a company, 0 for unspecified.
                Zeile("Adressattyp") = 1
            ElseIf pAdr.AdressAnrede = "Firma" Then
                ' Unternehmen
                Zeile("Name (Adressattyp Unternehmen)") = pAdr.Name1
                ' Company rows set only the company name key and Adressattyp. Both natural-person
                ' keys stay absent, and Name1 is written whole without any comma splitting.
                Zeile("Adressattyp") = 2
            Else
                ' Keine Angabe
                Zeile("Name (Adressattyp keine Angabe)") = pAdr.Name1
                ' Example: Anrede "frau" in lower case, or "Herr Dr.", lands here. It gets
                ' Adressattyp 0, and its full Name1 goes unsplit into the unspecified name field.
                Zeile("Adressattyp") = 0
            End If

            ' The Anrede is written as stored for every Adressattyp, including "Firma" and any
            ' unrecognised text. It is not mapped to another value.
            Zeile("Anrede") = pAdr.AdressAnrede
            ' A post-office box wins over the street. When Postfach has non-blank text, the row
            ' gets Postfach with PLZ2 and no street. Otherwise it gets Straße with PLZ1. A
            ' Postfach that is Nothing or only spaces counts as empty, because Trim and Len treat
            ' Nothing as "".
            If Len(Trim(pAdr.Postfach)) > 0 Then
                ' Example: Postfach "12 34" with PLZ2 "10001" gives Postfach "12 34" and
                ' Postleitzahl "10001", and the row has no Straße key. The Postfach is written
                ' untrimmed, so any surrounding spaces remain.
                Zeile("Postfach") = pAdr.Postfach
                Zeile("Postleitzahl") = pAdr.PLZ2
            Else
                Zeile("Straße") = pAdr.Straße
                ' Each path sets Postleitzahl exactly once, so PLZ1 and PLZ2 never both reach a
                ' row. This street branch is also taken when Postfach is Nothing.
                Zeile("Postleitzahl") = pAdr.PLZ1
            End If

            Zeile("Ort") = pAdr.Ort
            ' The same NKZ conversion, with the same False argument, fills Länderkennzeichen 1
            ' further down. The two values therefore always match for rows that have a FIBU
            ' record.
            Zeile("Land") = Common.VB.Classes.Laenderkennung.NKZToISOCode(pAdr.NKZ, False)
            ' Only Telefon1 is exported. The Telefon Geschäftsleitung column and all the remark
            ' columns stay absent from every row.
            Zeile("Telefon") = pAdr.Telefon1
            Zeile("E-Mail") = pAdr.eMail
            Zeile("Internet") = pAdr.Homepage
            Zeile("Fax") = pAdr.Telefax

            ' Only customer rows get the VAT fields. The check uses the record's own Adressgruppe,
            ' not the Kreditoren flag.
            If pAdr.Adressgruppe = Common.VB.Data.Entities.EnumAdressgruppe.Kunde Then
                ' An empty or Nothing UStID writes neither VAT key. Because of the Adressgruppe
                ' check, a supplier address never writes them, even when it has an ID.
                If Not String.IsNullOrEmpty(pAdr.UStID) Then
                    ' The UStID is split after two characters. For example, "DE123456789" gives
                    ' EU-Land "DE" and EU-UStID "123456789". An ID of one character makes
                    ' Substring(2) throw, and the outer Catch in AusDBLesen then ends the read.
                    Zeile("EU-Land") = LTrim(Left(pAdr.UStID.ToString, 2))
                    ' Example: "DE 123456789" with a space gives EU-Land "DE" and, after LTrim,
                    ' EU-UStID "123456789". An ID of exactly two characters gives an empty
                    ' EU-UStID.
                    Zeile("EU-UStID") = LTrim(pAdr.UStID.Substring(2))
                End If
            End If

            ' Bank and payment fields are written only when a matching FIBU record exists. Without
            ' one, the row carries address data only.
            If Not IsNothing(pFIBU) Then
                ' Only bank slot 1 is filled, and Bankleitzahl 1 and Bank-Kontonummer 1 are not
                ' set. The row carries the bank name, the country code, the IBAN and the SWIFT
                ' code only.
                Zeile("Bankbezeichnung 1") = pFIBU.Bank_Name
                ' This country code comes from the address's NKZ, not from the bank or the IBAN.
                Zeile("Länderkennzeichen 1") = Common.VB.Classes.Laenderkennung.NKZToISOCode(pAdr.NKZ, False)
                ' IBAN and BIC are copied unchanged. Their length is not compared here with the 34
                ' and 11 characters allowed by the column list.
                Zeile("IBAN-Nr. 1") = pFIBU.IBAN
                Zeile("SWIFT-Code 1") = pFIBU.BIC
                ' Which payment-term fields are filled depends on the record's Adressgruppe.
                ' Customers get limit, due days and discount. Suppliers get the first Kreditoren
                ' target and discount.
                If pAdr.Adressgruppe = Common.VB.Data.Entities.EnumAdressgruppe.Kunde Then
                    ' Limit, ZBedFrist and ZBedSkonto go into the row as the values the FIBU
                    ' entity holds. This method does no rounding and no formatting to the column's
                    ' NKS or MaxLaenge.
                    Zeile("Kreditlimit (Debitor)") = pFIBU.Limit
                    Zeile("Fälligkeit in Tagen (Debitor)") = pFIBU.ZBedFrist
                    Zeile("Skonto in Prozent (Debitor)") = pFIBU.ZBedSkonto
                    ' Zahlungsbedingung is set only for a positive number. Zero or a negative
                    ' value leaves the key out of the row.
                    If pFIBU.ZBedDATEVNr > 0 Then Zeile("Zahlungsbedingung") = pFIBU.ZBedDATEVNr
                End If
                ' This is a second, independent If, not an ElseIf. An address whose group is
                ' neither Kunde nor Lieferant gets the bank fields but no payment-term fields.
                If pAdr.Adressgruppe = Common.VB.Data.Entities.EnumAdressgruppe.Lieferant Then
                    ' Suppliers reuse the same ZBedFrist and ZBedSkonto values that customers
                    ' write into their own fields.
                    Zeile("Kreditoren-Ziel 1 Tg.") = pFIBU.ZBedFrist
                    ' Example: ZBedFrist 14 and ZBedSkonto 2 give a supplier Kreditoren-Ziel 1 Tg.
                    ' 14 and Kreditoren-Skonto 1 % 2. A customer would get the same numbers in its
                    ' Debitor fields.
                    Zeile("Kreditoren-Skonto 1 %") = pFIBU.ZBedSkonto
                End If
            End If

            ' The dictionary holds only the keys that were assigned. An address with no FIBU
            ' record and no VAT fields ends up with twelve or thirteen entries out of the 243 or
            ' 254 columns.
            Return Zeile
        End Function

#End Region

    End Class
End Namespace
