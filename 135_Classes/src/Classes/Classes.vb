' Builds export tables and one invoice XML document. DATEVTabelleZahlungsbedingungen reads
' payment-condition records through a repository and turns each one into a dictionary row keyed by
' field name. It also supplies the field layout and the header that its base class
' DATEVTabelleBase works with. DATEVFeldbeschreibung holds one field's position, name, type and
' lengths for that layout. DATEVXMLTabelleRechnung builds an invoice element tree in AusDBLesen,
' keeps it in a field and writes it in InDateiSchreiben, so those two calls must run in that
' order. FirmenMWSt only groups integer account numbers and a Double rate, all defaulting to 0.
Namespace Classes
''' <summary>
''' Describes one field of a table layout; MussFeld is not part of IFeldbeschreibung, so code that
''' sees only the interface cannot read it.
''' </summary>
Public Class DATEVFeldbeschreibung
    Implements Interfaces.IFeldbeschreibung

    Public Property Nr As Integer Implements Interfaces.IFeldbeschreibung.Nr
    Public Property Feldname As String Implements Interfaces.IFeldbeschreibung.Feldname
    Public Property Typ As String Implements Interfaces.IFeldbeschreibung.Typ
    ''' <summary>
    ''' In the layouts below, Laenge counts integer digits and NKS counts decimal places; MaxLaenge
    ''' is the full width, e.g. 2 + 2 + 1 = 5 for the Betrag fields, which leaves room for one
    ''' separator character.
    ''' </summary>
    Public Property Laenge As Integer Implements Interfaces.IFeldbeschreibung.Laenge
    Public Property NKS As Integer Implements Interfaces.IFeldbeschreibung.NKS
    Public Property MaxLaenge As Integer Implements Interfaces.IFeldbeschreibung.MaxLaenge
    Public Property MussFeld As Boolean

End Class
''' <summary>
''' Rows go into the inherited Tabelle list, and the layout and header come from the overrides
''' below; the base class decides when these overrides are called.
''' </summary>
Public Class DATEVTabelleZahlungsbedingungen
    Inherits DATEVTabelleBase

    Public ReadOnly Property BeraterNr As String
    ''' <summary>
    ''' Shared with the repository that AusDBLesen creates, so it must be usable for the lifetime of
    ''' this object.
    ''' </summary>
    Public ReadOnly Property DA As Common.VB.Classes.DataAccess
    Private ReadOnly Property KundenNrNachSachkonto As Boolean
    Public ReadOnly Property MandantenNr As String
    Private ReadOnly Property Sachkontenlaenge As Integer
    Public ReadOnly Property WJ_Beginn As String

    ''' <summary>
    ''' ReadOnly auto-properties can only be assigned here, through their underscore backing fields;
    ''' DatumsFormat and TausenderPunkt are inherited settings that this table fixes for its own
    ''' output.
    ''' </summary>
    Public Sub New(pDA As Common.VB.Classes.DataAccess, penuDATEVVersion As EnumDATEVVersion, pstrBeraterNr As String, pstrMandantenNr As String,
                   pstrWJ_Beginn As String, pintSachkontenLaenge As Integer)

        ' The base receives the category value, and HeaderErzeugen later passes it back through
        ' DATEVDatenkategorie to look up the format version.
        MyBase.New(penuDATEVVersion, EnumDATEVDatenkategorie.Zahlungsbedingungen)

        _DA = pDA
        DatumsFormat = "ddMMyyyy"
        TausenderPunkt = "."
        _BeraterNr = pstrBeraterNr
        _MandantenNr = pstrMandantenNr
        _WJ_Beginn = pstrWJ_Beginn
        _Sachkontenlaenge = pintSachkontenLaenge
    End Sub

    ''' <summary>
    ''' Fills Tabelle from the database, one dictionary per payment condition whose DATEVNummer is
    ''' not 0.
    ''' </summary>
    Protected Overrides Sub AusDBLesen()
        ' Clearing first means a repeated call replaces the rows instead of appending duplicates.
        Tabelle.Clear()

        Dim ZRepo As New Common.VB.Data.Repositories.ZahlungsbedingungRepository(DA)
        Dim Fehlermeldung As String = String.Empty
        Dim ZBedingungen As List(Of Common.VB.Data.Entities.Zahlungsbedingung) = ZRepo.GetList(Fehlermeldung)
        ' GetList reports failure through Fehlermeldung rather than by throwing; any non-empty
        ' text after the call becomes an exception here, so no partial table is built from a
        ' failed read.
        If Not String.IsNullOrEmpty(Fehlermeldung) Then Throw New Exception(Common.VB.Classes.ErrorHelper.TruncateErrMsg(Fehlermeldung))

        For Each ZBED As Common.VB.Data.Entities.Zahlungsbedingung In ZBedingungen
            ' A condition with DATEVNummer 0 yields no row, because that row would be an empty
            ' dictionary.
            If ZBED.DATEVNummer <> 0 Then
                Dim dctZeile As Dictionary(Of String, Object) = TabellenZeileErzeugen(ZBED)

                Tabelle.Add(dctZeile)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Defines the 31 columns in output order; only Nummer is marked as a required field.
    ''' </summary>
    Protected Overrides Function GetFeldBeschreibungen() As List(Of Interfaces.IFeldbeschreibung)
        Dim liste As New List(Of DATEVFeldbeschreibung)

        With liste
            .Add(New DATEVFeldbeschreibung With {.Nr = 1, .Feldname = "Nummer", .Typ = "Zahl", .Laenge = 3, .NKS = 0, .MaxLaenge = 3, .MussFeld = True})
            .Add(New DATEVFeldbeschreibung With {.Nr = 2, .Feldname = "Bezeichnung", .Typ = "Text", .Laenge = 40, .NKS = 0, .MaxLaenge = 40, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 3, .Feldname = "Fälligkeitstyp", .Typ = "Zahl", .Laenge = 1, .NKS = 0, .MaxLaenge = 1, .MussFeld = False})
            ' Betrag fields allow two integer digits and two decimals, e.g. 12.50 fits but 123.50
            ' exceeds Laenge 2.
            .Add(New DATEVFeldbeschreibung With {.Nr = 4, .Feldname = "Skonto 1%", .Typ = "Betrag", .Laenge = 2, .NKS = 2, .MaxLaenge = 5, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 5, .Feldname = "Skonto 1 Tage", .Typ = "Zahl", .Laenge = 3, .NKS = 0, .MaxLaenge = 3, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 6, .Feldname = "Skonto 2 %", .Typ = "Betrag", .Laenge = 2, .NKS = 2, .MaxLaenge = 5, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 7, .Feldname = "Skonto 2 Tage", .Typ = "Zahl", .Laenge = 3, .NKS = 0, .MaxLaenge = 3, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 8, .Feldname = "Fällig Tage", .Typ = "Zahl", .Laenge = 3, .NKS = 0, .MaxLaenge = 3, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 9, .Feldname = "Rechnung bis / Zeitraum 1", .Typ = "Zahl", .Laenge = 2, .NKS = 0, .MaxLaenge = 2, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 10, .Feldname = "Skonto1 Datum / Zeitraum 1", .Typ = "Zahl", .Laenge = 2, .NKS = 0, .MaxLaenge = 2, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 11, .Feldname = "Skonto 1 Monat / Zeitraum 1", .Typ = "Zahl", .Laenge = 1, .NKS = 0, .MaxLaenge = 1, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 12, .Feldname = "Skonto 2 Datum / Zeitraum 1", .Typ = "Zahl", .Laenge = 2, .NKS = 0, .MaxLaenge = 2, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 13, .Feldname = "Skonto 2 Monat / Zeitraum 1", .Typ = "Zahl", .Laenge = 1, .NKS = 0, .MaxLaenge = 1, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 14, .Feldname = "Fällig Datum / Zeitraum 1", .Typ = "Zahl", .Laenge = 2, .NKS = 0, .MaxLaenge = 2, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 15, .Feldname = "Fällig Monat / Zeitraum 1", .Typ = "Zahl", .Laenge = 1, .NKS = 0, .MaxLaenge = 1, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 16, .Feldname = "Rechnung bis / Zeitraum 2", .Typ = "Zahl", .Laenge = 2, .NKS = 0, .MaxLaenge = 2, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 17, .Feldname = "Skonto1 Datum / Zeitraum 2", .Typ = "Zahl", .Laenge = 2, .NKS = 0, .MaxLaenge = 2, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 18, .Feldname = "Skonto 1 Monat / Zeitraum 2", .Typ = "Zahl", .Laenge = 1, .NKS = 0, .MaxLaenge = 1, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 19, .Feldname = "Skonto 2 Datum / Zeitraum 2", .Typ = "Zahl", .Laenge = 2, .NKS = 0, .MaxLaenge = 2, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 20, .Feldname = "Skonto 2 Monat / Zeitraum 2", .Typ = "Zahl", .Laenge = 1, .NKS = 0, .MaxLaenge = 1, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 21, .Feldname = "Fällig Datum / Zeitraum 2", .Typ = "Zahl", .Laenge = 2, .NKS = 0, .MaxLaenge = 2, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 22, .Feldname = "Fällig Monat / Zeitraum 2", .Typ = "Zahl", .Laenge = 1, .NKS = 0, .MaxLaenge = 1, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 23, .Feldname = "Rechnung bis / Zeitraum 3", .Typ = "Zahl", .Laenge = 2, .NKS = 0, .MaxLaenge = 2, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 24, .Feldname = "Skonto1 Datum / Zeitraum 3", .Typ = "Zahl", .Laenge = 2, .NKS = 0, .MaxLaenge = 2, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 25, .Feldname = "Skonto1 Monat / Zeitraum 3", .Typ = "Zahl", .Laenge = 1, .NKS = 0, .MaxLaenge = 1, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 26, .Feldname = "Skonto 2 Datum / Zeitraum 3", .Typ = "Zahl", .Laenge = 2, .NKS = 0, .MaxLaenge = 2, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 27, .Feldname = "Skonto 2 Monat / Zeitraum 3", .Typ = "Zahl", .Laenge = 1, .NKS = 0, .MaxLaenge = 1, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 28, .Feldname = "Fällig Datum / Zeitraum 3", .Typ = "Zahl", .Laenge = 2, .NKS = 0, .MaxLaenge = 2, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 29, .Feldname = "Fällig Monat / Zeitraum 3", .Typ = "Zahl", .Laenge = 1, .NKS = 0, .MaxLaenge = 1, .MussFeld = False})
            ' The widest text field here, at 36 characters; Bezeichnung is the only other text
            ' field.
            .Add(New DATEVFeldbeschreibung With {.Nr = 30, .Feldname = "AWGuid", .Typ = "Text", .Laenge = 36, .NKS = 0, .MaxLaenge = 36, .MussFeld = False})
            .Add(New DATEVFeldbeschreibung With {.Nr = 31, .Feldname = "Verwendung", .Typ = "Zahl", .Laenge = 1, .NKS = 0, .MaxLaenge = 1, .MussFeld = False})
        End With

        ' List(Of DATEVFeldbeschreibung) cannot be returned as List(Of IFeldbeschreibung) because
        ' List(Of T) is not covariant, so OfType copies the items into a new list of the interface
        ' type.
        Return liste.OfType(Of Interfaces.IFeldbeschreibung).ToList()
    End Function

    ''' <summary>
    ''' The header mixes literal values with the constructor arguments; Versionsnummer and
    ''' Formatversion are looked up from the version and category chosen at construction.
    ''' </summary>
    Protected Overrides Function HeaderErzeugen() As DATEVHeader
        Dim result As New DATEVHeader
        result.DATEVFormat_KZ = "EXTF"
        result.Versionsnummer = DATEVHeader.GetHeaderVersionsummer(DATEVVersion)
        ' The category code is a literal, independent of the DATEVDatenkategorie value passed to
        ' the base constructor.
        result.Datenkategorie = "46"
        result.Formatname = "Zahlungsbedingungen"
        result.Formatversion = DATEVHeader.GetFormatVersion(DATEVVersion, DATEVDatenkategorie)
        result.Berater = BeraterNr
        result.Mandant = MandantenNr
        result.WJ_Beginn = WJ_Beginn
        ' The header stores the length as text, e.g. a Sachkontenlaenge of 4 becomes "4".
        result.Sachkontennummernlaenge = CStr(Sachkontenlaenge)
        Return result
    End Function

    Protected Overrides Sub InDBSchreiben()
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' Fills only 6 of the 31 layout columns; keys that are not set are simply absent from the
    ''' dictionary, and for DATEVNummer 0 the dictionary stays empty.
    ''' </summary>
    Private Function TabellenZeileErzeugen(pZBed As Common.VB.Data.Entities.Zahlungsbedingung) As Dictionary(Of String, Object)
        Dim result As New Dictionary(Of String, Object)

        If pZBed.DATEVNummer <> 0 Then
            result("Nummer") = pZBed.DATEVNummer
            ' pZBed.Text must not be Nothing, since its Length is read directly; a 55-character
            ' text keeps only its first 40 characters, matching the 40-character Bezeichnung
            ' field.
            If pZBed.Text.Length > 40 Then
                result("Bezeichnung") = pZBed.Text.Substring(0, 40)
            Else
                result("Bezeichnung") = pZBed.Text
            End If
            ' Every row gets Fälligkeitstyp 1, whatever the source record holds.
            result("Fälligkeitstyp") = 1
            result("Skonto 1%") = pZBed.Skonto
            ' Zeitraum1 is written as the first discount period in days, and Zeitraum2 on the next
            ' line as the due period in days.
            result("Skonto 1 Tage") = pZBed.Zeitraum1
            result("Fällig Tage") = pZBed.Zeitraum2
        End If

        Return result
    End Function

End Class
Public Class DATEVXMLTabelleRechnung
    Implements Interfaces.ITabelle
    ''' <summary>
    ''' Declared as XNode; it is assigned only in AusDBLesen and read only in InDateiSchreiben.
    ''' </summary>
    Private _Invoice As XNode

    Public Sub AusDateiLesen(pstrDateiPfad As String) Implements Interfaces.ITabelle.AusDateiLesen
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' Does not touch the database: every value in the tree is a literal in this method, so each
    ''' call produces the same element and replaces any earlier one.
    ''' </summary>
    Public Sub AusDBLesen() Implements Interfaces.ITabelle.AusDBLesen
        ' The en-US culture makes F2 formatting use a period as decimal separator, e.g. 1061.2
        ' becomes "1061.20" regardless of the machine's culture.
        Dim US As Globalization.CultureInfo = Globalization.CultureInfo.CreateSpecificCulture("en-US")
        Dim ns As XNamespace = XNamespace.Get("http://xml.datev.de/bedi/tps/invoice/v050")
        Dim xsi As XNamespace = XNamespace.Get("http://www.w3.org/2001/XMLSchema-instance")
        Dim schema As XNamespace = XNamespace.Get("http://xml.datev.de/bedi/tps/invoice/v050 Belegverwaltung_online_invoice_v050.xsd")

        ' Declaring the xmlns:xsi attribute on the root lets the schemaLocation attribute
        ' serialize with the xsi prefix; the schema value pairs the namespace with an xsd file
        ' name, separated by a space.
        Dim Invoice As New XElement(ns + "invoice",
            New XAttribute(XNamespace.Xmlns + "xsi", xsi),
            New XAttribute(xsi + "schemaLocation", schema)
        )

        ' SetAttributeValue adds or replaces the attribute, and removes it if the value is
        ' Nothing, so an attribute disappears if the helper ever returns Nothing.
        Invoice.SetAttributeValue("generator_info", Common.VB.Classes.XMLHelper.ToXMLString("Holzhandelgesellschaft", "dd.MM.yyyy HH:mm:ss"))
        Invoice.SetAttributeValue("generating_system", Common.VB.Classes.XMLHelper.ToXMLString("ERP_Holz", "dd.MM.yyyy HH:mm:ss"))
        Invoice.SetAttributeValue("description", Common.VB.Classes.XMLHelper.ToXMLString("DATEV Import invoices", "dd.MM.yyyy HH:mm:ss"))
        Invoice.SetAttributeValue("version", Common.VB.Classes.XMLHelper.ToXMLString("5.0", "dd.MM.yyyy HH:mm:ss"))
        Invoice.SetAttributeValue("xml_data", Common.VB.Classes.XMLHelper.ToXMLString("Kopie nur zur Verbuchung berechtigt nicht zum Vorsteuerabzug", "dd.MM.yyyy HH:mm:ss"))

        Dim InvoiceInfo As New XElement("invoice_info")
        ' Dates are formatted directly as yyyy-MM-dd here rather than through the helper, whose
        ' format argument is dd.MM.yyyy HH:mm:ss.
        InvoiceInfo.SetAttributeValue("invoice_date", New Date(2018, 1, 4).ToString("yyyy-MM-dd"))
        InvoiceInfo.SetAttributeValue("invoice_type", Common.VB.Classes.XMLHelper.ToXMLString("Rechnung", "dd.MM.yyyy HH:mm:ss"))
        InvoiceInfo.SetAttributeValue("delivery_date", New Date(2018, 1, 4).ToString("yyyy-MM-dd"))
        InvoiceInfo.SetAttributeValue("invoice_id", Common.VB.Classes.XMLHelper.ToXMLString("4000022", "dd.MM.yyyy HH:mm:ss"))

        Invoice.Add(InvoiceInfo)

        Dim AccountingInfo As New XElement("accounting_info")
        AccountingInfo.SetAttributeValue("booking_text", Common.VB.Classes.XMLHelper.ToXMLString("Erlöse", "dd.MM.yyyy HH:mm:ss"))

        Invoice.Add(AccountingInfo)

        Dim InvoiceParty As New XElement("invoice_party")

        Dim Address As New XElement("address")
        Address.SetAttributeValue("street", Common.VB.Classes.XMLHelper.ToXMLString("Euroexempelgasse 12", "dd.MM.yyyy HH:mm:ss"))
        Address.SetAttributeValue("name", Common.VB.Classes.XMLHelper.ToXMLString("Christiane Beispielrückers", "dd.MM.yyyy HH:mm:ss"))
        Address.SetAttributeValue("zip", Common.VB.Classes.XMLHelper.ToXMLString("46236", "dd.MM.yyyy HH:mm:ss"))
        Address.SetAttributeValue("city", Common.VB.Classes.XMLHelper.ToXMLString("Bottrop", "dd.MM.yyyy HH:mm:ss"))
        Address.SetAttributeValue("party_id", Common.VB.Classes.XMLHelper.ToXMLString("60304", "dd.MM.yyyy HH:mm:ss"))
        InvoiceParty.Add(Address)

        Dim BookingInfoBP As New XElement("booking_info_bp")
        ' This call passes an Integer where the other calls pass strings, so a different overload
        ' of the helper may apply.
        BookingInfoBP.SetAttributeValue("bp_account_no", Common.VB.Classes.XMLHelper.ToXMLString(60304, "dd.MM.yyyy HH:mm:ss"))
        InvoiceParty.Add(BookingInfoBP)

        Invoice.Add(InvoiceParty)

        Dim SupplierParty As New XElement("supplier_party")

        Dim Address1 As New XElement("address")
        Address1.SetAttributeValue("street", Common.VB.Classes.XMLHelper.ToXMLString("Musterhobelweg 5", "dd.MM.yyyy HH:mm:ss"))
        Address1.SetAttributeValue("zip", Common.VB.Classes.XMLHelper.ToXMLString("90451", "dd.MM.yyyy HH:mm:ss"))
        Address1.SetAttributeValue("city", Common.VB.Classes.XMLHelper.ToXMLString("Nürnberg", "dd.MM.yyyy HH:mm:ss"))
        Address1.SetAttributeValue("name", Common.VB.Classes.XMLHelper.ToXMLString("Musterholz GmbH", "dd.MM.yyyy HH:mm:ss"))
        Address1.SetAttributeValue("country", Common.VB.Classes.XMLHelper.ToXMLString("DE", "dd.MM.yyyy HH:mm:ss"))
        Address1.SetAttributeValue("phone", Common.VB.Classes.XMLHelper.ToXMLString("09112769999", "dd.MM.yyyy HH:mm:ss"))

        SupplierParty.Add(Address1)

        Dim Account As New XElement("account")
        Account.SetAttributeValue("bank_account", Common.VB.Classes.XMLHelper.ToXMLString("87654321", "dd.MM.yyyy HH:mm:ss"))
        Account.SetAttributeValue("bank_country", Common.VB.Classes.XMLHelper.ToXMLString("DE", "dd.MM.yyyy HH:mm:ss"))
        Account.SetAttributeValue("bank_code", Common.VB.Classes.XMLHelper.ToXMLString("50070444", "dd.MM.yyyy HH:mm:ss"))
        Account.SetAttributeValue("bank_name", Common.VB.Classes.XMLHelper.ToXMLString("Deutsche Bank", "dd.MM.yyyy HH:mm:ss"))
        Account.SetAttributeValue("iban", Common.VB.Classes.XMLHelper.ToXMLString("DE1450070444087654321", "dd.MM.yyyy HH:mm:ss"))
        Account.SetAttributeValue("swiftcode", Common.VB.Classes.XMLHelper.ToXMLString("DEUTDEFFP3M", "dd.MM.yyyy HH:mm:ss"))

        SupplierParty.Add(Account)

        Invoice.Add(SupplierParty)

        Dim PaymentConditions As New XElement("payment_conditions")
        PaymentConditions.SetAttributeValue("currency", Common.VB.Classes.XMLHelper.ToXMLString("EUR", "dd.MM.yyyy HH:mm:ss"))
        PaymentConditions.SetAttributeValue("due_date", New Date(2018, 1, 18).ToString("yyyy-MM-dd"))
        PaymentConditions.SetAttributeValue("payment_conditions_text", Common.VB.Classes.XMLHelper.ToXMLString("Zahlbar innerhalb von 14 Tagen ohne Abzug", "dd.MM.yyyy HH:mm:ss"))

        Invoice.Add(PaymentConditions)

        Dim InvoiceItemList As New XElement("invoice_item_list")
        InvoiceItemList.SetAttributeValue("description_short", Common.VB.Classes.XMLHelper.ToXMLString("Furnier Palisander 200 cm Länge", "dd.MM.yyyy HH:mm:ss"))
        ' Quantity 7.0 is written as "7.00" with the same fixed two-decimal en-US format as the
        ' amounts.
        InvoiceItemList.SetAttributeValue("quantity", (7.0).ToString("F2", US))

        Dim PriceLineAmount As New XElement("price_line_amount")
        PriceLineAmount.SetAttributeValue("tax", (19.0).ToString("F2", US))
        ' The amounts agree with each other: 1061.20 × 19 % = 201.628, rounded to 201.63, and
        ' 1061.20 + 201.63 = 1262.83.
        PriceLineAmount.SetAttributeValue("tax_amount", (201.63).ToString("F2", US))
        PriceLineAmount.SetAttributeValue("gross_price_line_amount", (1262.83).ToString("F2", US))
        PriceLineAmount.SetAttributeValue("net_price_line_amount", (1061.2).ToString("F2", US))
        PriceLineAmount.SetAttributeValue("currency", Common.VB.Classes.XMLHelper.ToXMLString("EUR", "dd.MM.yyyy HH:mm:ss"))
        InvoiceItemList.Add(PriceLineAmount)

        ' Named accounting_info like the invoice-level element, but this one sits inside
        ' invoice_item_list and carries the revenue account for the line.
        Dim AccountingInfoItemList As New XElement("accounting_info")
        AccountingInfoItemList.SetAttributeValue("account_no", Common.VB.Classes.XMLHelper.ToXMLString("8401", "dd.MM.yyyy HH:mm:ss"))
        AccountingInfoItemList.SetAttributeValue("booking_text", Common.VB.Classes.XMLHelper.ToXMLString("Erlöse Warengruppe A", "dd.MM.yyyy HH:mm:ss"))
        InvoiceItemList.Add(AccountingInfoItemList)

        Invoice.Add(InvoiceItemList)

        _Invoice = Invoice
    End Sub

    ''' <summary>
    ''' Requires AusDBLesen to have run first, since that is the only place _Invoice gets a value.
    ''' </summary>
    Public Sub InDateiSchreiben(pstrDateiPfad As String) Implements Interfaces.ITabelle.InDateiSchreiben
        ' The element is wrapped in an XDocument so that Save writes a full document; Save
        ' overwrites an existing file at pstrDateiPfad.
        Dim xdoc As New XDocument

        xdoc.Add(_Invoice)

        xdoc.Save(pstrDateiPfad)
    End Sub

    Public Sub InDBSchreiben() Implements Interfaces.ITabelle.InDBSchreiben
        Throw New NotImplementedException()
    End Sub

End Class
''' <summary>
''' Holds numbers only and contains no logic; every property starts at 0 until a caller assigns it.
''' </summary>
Public Class FirmenMWSt
    Public Property EKonto As Integer = 0
    Public Property FKonto As Integer = 0
    Public Property MinKonto As Integer = 0
    Public Property MWSt As Double = 0
    Public Property Nummer As Integer = 0
    Public Property SKonto As Integer = 0
    Public Property SRKonto As Integer = 0
    Public Property TRKonto As Integer = 0
    Public Property VKonto As Integer = 0
End Class

End Namespace
