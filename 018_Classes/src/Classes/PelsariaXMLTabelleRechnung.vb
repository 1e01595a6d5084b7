' Builds one invoice as an XML element tree and writes it to a file. AusDBLesen assembles the tree
' entirely from literal values in the code without any database access. It stores the root in
' _Invoice, and InDateiSchreiben later wraps that root in a new XDocument and saves it.
' InDateiSchreiben therefore has an invoice to write only after AusDBLesen has run.
Imports Common.VB.Classes
Imports System.Xml
Imports System.Xml.Linq
Imports System.Globalization

Namespace Classes
Public Class PelsariaXMLTabelleRechnung
    Implements Interfaces.ITabelle
    ''' <summary>
    ''' Holds the root invoice element built by AusDBLesen; InDateiSchreiben only reads it.
    ''' </summary>
    Private _Invoice As XNode

    Public Function AusDateiLesen(pstrDateiPfad As String) As List(Of Dictionary(Of String, Object)) Implements Interfaces.ITabelle.AusDateiLesen
        Throw New NotImplementedException()
    End Function

    Public Sub InDBSchreiben(plstImportBuchungen As List(Of Dictionary(Of String, Object))) Implements Interfaces.ITabelle.InDBSchreiben
        Throw New NotImplementedException()
    End Sub

    Public Function AusDBLesen() As AlvaRiaResult Implements Interfaces.ITabelle.AusDBLesen
        ' Formatting numbers with en-US makes the decimal sign a point whatever the thread culture
        ' is, so 1061.2 with "F2" always becomes "1061.20".
        Dim usCult As System.Globalization.CultureInfo = System.Globalization.CultureInfo.CreateSpecificCulture("en-US")
        ' Every element below is created in this namespace, so the serialized children carry no
        ' prefix.
        Dim ns As XNamespace = XNamespace.Get("http://xml.datev.de/bedi/tps/invoice/v050")
        Dim ns1 As XNamespace = XNamespace.Get("http://www.w3.org/2001/XMLSchema-instance")
        ' The schemaLocation value pairs the namespace with the schema file name, separated by a
        ' space, as the XML Schema instance attribute expects.
        Dim lsns As XNamespace = XNamespace.Get("http://xml.datev.de/bedi/tps/invoice/v050 Belegverwaltung_online_invoice_v050.xsd")

        ' The xmlns:xsi attribute declares the xsi prefix that the schemaLocation attribute on the
        ' same element relies on.
        Dim xmlPath = New XElement(ns + "invoice",
            New XAttribute(XNamespace.Xmlns + "xsi", ns1),
            New XAttribute(ns1 + "schemaLocation", lsns))
        xmlPath.SetAttributeValue("generator_info", XMLHelper.ToXMLString("Holzhandelgesellschaft", "dd.MM.yyyy HH:mm:ss"))
        xmlPath.SetAttributeValue("generating_system", XMLHelper.ToXMLString("ERP_Holz", "dd.MM.yyyy HH:mm:ss"))
        xmlPath.SetAttributeValue("description", XMLHelper.ToXMLString("DATEV Import invoices", "dd.MM.yyyy HH:mm:ss"))
        xmlPath.SetAttributeValue("version", XMLHelper.ToXMLString("5.0", "dd.MM.yyyy HH:mm:ss"))
        xmlPath.SetAttributeValue("xml_data", XMLHelper.ToXMLString("Kopie nur zur Verbuchung berechtigt nicht zum Vorsteuerabzug", "dd.MM.yyyy HH:mm:ss"))


        Dim clinvoice As XElement = New XElement(ns + "invoice_info")
        With clinvoice
            ' Dates are formatted directly with the yyyy-MM-dd pattern rather than through
            ' XMLHelper.ToXMLString.
            .SetAttributeValue("invoice_date", New DateTime(2018, 1, 4).ToString("yyyy-MM-dd"))
            .SetAttributeValue("invoice_type", XMLHelper.ToXMLString("Rechnung", "dd.MM.yyyy HH:mm:ss"))
            .SetAttributeValue("delivery_date", New DateTime(2018, 1, 4).ToString("yyyy-MM-dd"))
            .SetAttributeValue("invoice_id", XMLHelper.ToXMLString("4000022", "dd.MM.yyyy HH:mm:ss"))
        End With

        ' Children appear in the saved file in the order of these Add calls.
        xmlPath.Add(clinvoice)

        Dim cacc_info As XElement = New XElement(ns + "accounting_info")
        cacc_info.SetAttributeValue("booking_text", XMLHelper.ToXMLString("Erlöse", "dd.MM.yyyy HH:mm:ss"))
        xmlPath.Add(cacc_info)

        Dim cinvpa As XElement = New XElement(ns + "invoice_party")
        With cinvpa
            Dim caddr As XElement = New XElement(ns + "address")
            With caddr
                .SetAttributeValue("street", XMLHelper.ToXMLString("Euroexempelgasse 12", "dd.MM.yyyy HH:mm:ss"))
                .SetAttributeValue("name", XMLHelper.ToXMLString("Christiane Beispielrückers", "dd.MM.yyyy HH:mm:ss"))
                .SetAttributeValue("zip", XMLHelper.ToXMLString("46236", "dd.MM.yyyy HH:mm:ss"))
                .SetAttributeValue("city", XMLHelper.ToXMLString("Bottrop", "dd.MM.yyyy HH:mm:ss"))
                .SetAttributeValue("party_id", XMLHelper.ToXMLString("60304", "dd.MM.yyyy HH:mm:ss"))
            End With
            .Add(caddr)
            Dim cbooking As XElement = New XElement(ns + "booking_info_bp")
            ' Unlike the other attributes, this one passes an integer rather than a string to
            ' XMLHelper.ToXMLString.
            cbooking.SetAttributeValue("bp_account_no", XMLHelper.ToXMLString(60304, "dd.MM.yyyy HH:mm:ss"))
            .Add(cbooking)
        End With
        xmlPath.Add(cinvpa)

        Dim cspa As XElement = New XElement(ns + "supplier_party")
        With cspa

            Dim caddr As XElement = New XElement(ns + "address")
            With caddr
                .SetAttributeValue("street", XMLHelper.ToXMLString("Musterhobelweg 5", "dd.MM.yyyy HH:mm:ss"))
                .SetAttributeValue("zip", XMLHelper.ToXMLString("90451", "dd.MM.yyyy HH:mm:ss"))
                .SetAttributeValue("city", XMLHelper.ToXMLString("Nürnberg", "dd.MM.yyyy HH:mm:ss"))
                .SetAttributeValue("name", XMLHelper.ToXMLString("Musterholz GmbH", "dd.MM.yyyy HH:mm:ss"))
                .SetAttributeValue("country", XMLHelper.ToXMLString("DE", "dd.MM.yyyy HH:mm:ss"))
                .SetAttributeValue("phone", XMLHelper.ToXMLString("09112769999", "dd.MM.yyyy HH:mm:ss"))
            End With
            .Add(caddr)
            Dim caccount As XElement = New XElement(ns + "account")
            With caccount
                .SetAttributeValue("bank_account", XMLHelper.ToXMLString("87654321", "dd.MM.yyyy HH:mm:ss"))
                .SetAttributeValue("bank_country", XMLHelper.ToXMLString("DE", "dd.MM.yyyy HH:mm:ss"))
                .SetAttributeValue("bank_code", XMLHelper.ToXMLString("50070444", "dd.MM.yyyy HH:mm:ss"))
                .SetAttributeValue("bank_name", XMLHelper.ToXMLString("Deutsche Bank", "dd.MM.yyyy HH:mm:ss"))
                .SetAttributeValue("iban", XMLHelper.ToXMLString("DE1450070444087654321", "dd.MM.yyyy HH:mm:ss"))
                .SetAttributeValue("swiftcode", XMLHelper.ToXMLString("DEUTDEFFP3M", "dd.MM.yyyy HH:mm:ss"))
            End With
            .Add(caccount)
        End With

        xmlPath.Add(cspa)

        Dim cpayc As XElement = New XElement(ns + "payment_conditions")
        With cpayc
            .SetAttributeValue("currency", XMLHelper.ToXMLString("EUR", "dd.MM.yyyy HH:mm:ss"))
            .SetAttributeValue("due_date", New DateTime(2018, 1, 18).ToString("yyyy-MM-dd"))
            .SetAttributeValue("payment_conditions_text", XMLHelper.ToXMLString("Zahlbar innerhalb von 14 Tagen ohne Abzug", "dd.MM.yyyy HH:mm:ss"))
        End With

        xmlPath.Add(cpayc)

        Dim cinvi As XElement = New XElement(ns + "invoice_item_list")
        With cinvi
            cinvi.SetAttributeValue("description_short", XMLHelper.ToXMLString("Furnier Palisander 200 cm Länge", "dd.MM.yyyy HH:mm:ss"))
            ' "F2" with en-US turns 7.0 into "7.00".
            cinvi.SetAttributeValue("quantity", (7.0).ToString("F2", usCult))

            Dim cpricea As XElement = New XElement(ns + "price_line_amount")
            With cpricea
                .SetAttributeValue("tax", (19).ToString("F2", usCult))
                ' The amounts are consistent: 1061.20 × 0.19 = 201.628, which rounds to 201.63,
                ' and 1061.20 + 201.63 = 1262.83.
                .SetAttributeValue("tax_amount", (201.63).ToString("F2", usCult))
                .SetAttributeValue("gross_price_line_amount", (1262.83).ToString("F2", usCult))
                .SetAttributeValue("net_price_line_amount", (1061.2).ToString("F2", usCult))
                .SetAttributeValue("currency", XMLHelper.ToXMLString("EUR", "dd.MM.yyyy HH:mm:ss"))
            End With
            cinvi.Add(cpricea)
            Dim cacci = New XElement(ns + "accounting_info")
            With cacci
                .SetAttributeValue("account_no", XMLHelper.ToXMLString("8401", "dd.MM.yyyy HH:mm:ss"))
                .SetAttributeValue("booking_text", XMLHelper.ToXMLString("Erlöse Warengruppe A", "dd.MM.yyyy HH:mm:ss"))
            End With

            cinvi.Add(cacci)
        End With

        xmlPath.Add(cinvi)

        ' The finished tree is kept as an XNode so that InDateiSchreiben can add it to a document.
        Me._Invoice = xmlPath

        Return New AlvaRiaResult(Nothing, AlvaRiaResult.enumTypeOfError.Info)

    End Function

    Public Sub InDateiSchreiben(pstrDateiPfad As String) Implements Interfaces.ITabelle.InDateiSchreiben

        ' A fresh document is built on each call, and XDocument.Save creates the file or
        ' overwrites an existing one at the path.
        Dim xDoc = New XDocument
        xDoc.Add(_Invoice)
        xDoc.Save(pstrDateiPfad)

    End Sub
End Class
End Namespace
