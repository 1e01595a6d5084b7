<?xml version="1.0" encoding="UTF-8"?>
<!-- Stand-in stylesheet (stubs/ERechnungTools): UBL invoice or credit note (XRechnung) to the standard XML of the e-invoice converter
     (namespace urn:ce.eu:en16931:2017:xoev-de:kosit:standard:xrechnung-1, EN 16931 business term names), XSLT 1.0. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform"
    xmlns:cac="urn:oasis:names:specification:ubl:schema:xsd:CommonAggregateComponents-2"
    xmlns:cbc="urn:oasis:names:specification:ubl:schema:xsd:CommonBasicComponents-2"
    xmlns:xr="urn:ce.eu:en16931:2017:xoev-de:kosit:standard:xrechnung-1" exclude-result-prefixes="cac cbc">
  <xsl:output method="xml" indent="yes" encoding="UTF-8"/>
  <xsl:template name="address">
    <xsl:param name="a"/>
    <xsl:param name="p"/>
    <xsl:if test="$a/cbc:StreetName"><xsl:element name="xr:{$p}_address_line_1"><xsl:value-of select="$a/cbc:StreetName"/></xsl:element></xsl:if>
    <xsl:if test="$a/cbc:AdditionalStreetName"><xsl:element name="xr:{$p}_address_line_2"><xsl:value-of select="$a/cbc:AdditionalStreetName"/></xsl:element></xsl:if>
    <xsl:if test="$a/cac:AddressLine/cbc:Line"><xsl:element name="xr:{$p}_address_line_3"><xsl:value-of select="$a/cac:AddressLine/cbc:Line"/></xsl:element></xsl:if>
    <xsl:element name="xr:{$p}_city"><xsl:value-of select="$a/cbc:CityName"/></xsl:element>
    <xsl:element name="xr:{$p}_post_code"><xsl:value-of select="$a/cbc:PostalZone"/></xsl:element>
    <xsl:element name="xr:{$p}_country_code"><xsl:value-of select="$a/cac:Country/cbc:IdentificationCode"/></xsl:element>
  </xsl:template>
  <xsl:template match="/*">
    <xsl:variable name="seller" select="cac:AccountingSupplierParty/cac:Party"/>
    <xsl:variable name="buyer" select="cac:AccountingCustomerParty/cac:Party"/>
    <xsl:variable name="sum" select="cac:LegalMonetaryTotal"/>
    <xr:invoice>
      <xr:Invoice_number><xsl:value-of select="cbc:ID"/></xr:Invoice_number>
      <xr:Invoice_issue_date><xsl:value-of select="cbc:IssueDate"/></xr:Invoice_issue_date>
      <xr:Invoice_type_code><xsl:value-of select="cbc:InvoiceTypeCode | cbc:CreditNoteTypeCode"/></xr:Invoice_type_code>
      <xr:Invoice_currency_code><xsl:value-of select="cbc:DocumentCurrencyCode"/></xr:Invoice_currency_code>
      <xsl:if test="cbc:BuyerReference"><xr:Buyer_reference><xsl:value-of select="cbc:BuyerReference"/></xr:Buyer_reference></xsl:if>
      <xsl:if test="cac:ProjectReference"><xr:Project_reference><xsl:value-of select="cac:ProjectReference/cbc:ID"/></xr:Project_reference></xsl:if>
      <xsl:if test="cac:PaymentTerms/cbc:Note"><xr:Payment_terms><xsl:value-of select="cac:PaymentTerms/cbc:Note"/></xr:Payment_terms></xsl:if>
      <xr:Specification_identifier><xsl:value-of select="cbc:CustomizationID"/></xr:Specification_identifier>
      <xr:SELLER>
        <xr:Seller_name><xsl:value-of select="$seller/cac:PartyLegalEntity/cbc:RegistrationName"/></xr:Seller_name>
        <xsl:if test="$seller/cac:PartyTaxScheme/cbc:CompanyID"><xr:Seller_VAT_identifier><xsl:value-of select="$seller/cac:PartyTaxScheme/cbc:CompanyID"/></xr:Seller_VAT_identifier></xsl:if>
        <xsl:if test="$seller/cbc:EndpointID"><xr:Seller_electronic_address><xsl:value-of select="$seller/cbc:EndpointID"/></xr:Seller_electronic_address></xsl:if>
        <xr:SELLER_POSTAL_ADDRESS><xsl:call-template name="address"><xsl:with-param name="a" select="$seller/cac:PostalAddress"/><xsl:with-param name="p" select="'Seller'"/></xsl:call-template></xr:SELLER_POSTAL_ADDRESS>
        <xsl:for-each select="$seller/cac:Contact">
          <xr:SELLER_CONTACT>
            <xr:Seller_contact_point><xsl:value-of select="cbc:Name"/></xr:Seller_contact_point>
            <xr:Seller_contact_telephone_number><xsl:value-of select="cbc:Telephone"/></xr:Seller_contact_telephone_number>
            <xr:Seller_contact_email_address><xsl:value-of select="cbc:ElectronicMail"/></xr:Seller_contact_email_address>
          </xr:SELLER_CONTACT>
        </xsl:for-each>
      </xr:SELLER>
      <xr:BUYER>
        <xr:Buyer_name><xsl:value-of select="$buyer/cac:PartyLegalEntity/cbc:RegistrationName"/></xr:Buyer_name>
        <xsl:if test="$buyer/cac:PartyIdentification/cbc:ID"><xr:Buyer_identifier><xsl:value-of select="$buyer/cac:PartyIdentification/cbc:ID"/></xr:Buyer_identifier></xsl:if>
        <xr:BUYER_POSTAL_ADDRESS><xsl:call-template name="address"><xsl:with-param name="a" select="$buyer/cac:PostalAddress"/><xsl:with-param name="p" select="'Buyer'"/></xsl:call-template></xr:BUYER_POSTAL_ADDRESS>
      </xr:BUYER>
      <xr:DOCUMENT_TOTALS>
        <xr:Sum_of_Invoice_line_net_amount><xsl:value-of select="$sum/cbc:LineExtensionAmount"/></xr:Sum_of_Invoice_line_net_amount>
        <xr:Invoice_total_amount_without_VAT><xsl:value-of select="$sum/cbc:TaxExclusiveAmount"/></xr:Invoice_total_amount_without_VAT>
        <xr:Invoice_total_VAT_amount><xsl:value-of select="cac:TaxTotal[1]/cbc:TaxAmount"/></xr:Invoice_total_VAT_amount>
        <xr:Invoice_total_amount_with_VAT><xsl:value-of select="$sum/cbc:TaxInclusiveAmount"/></xr:Invoice_total_amount_with_VAT>
        <xr:Amount_due_for_payment><xsl:value-of select="$sum/cbc:PayableAmount"/></xr:Amount_due_for_payment>
      </xr:DOCUMENT_TOTALS>
      <xsl:for-each select="cac:TaxTotal/cac:TaxSubtotal">
        <xr:VAT_BREAKDOWN>
          <xr:VAT_category_taxable_amount><xsl:value-of select="cbc:TaxableAmount"/></xr:VAT_category_taxable_amount>
          <xr:VAT_category_tax_amount><xsl:value-of select="cbc:TaxAmount"/></xr:VAT_category_tax_amount>
          <xr:VAT_category_code><xsl:value-of select="cac:TaxCategory/cbc:ID"/></xr:VAT_category_code>
          <xr:VAT_category_rate><xsl:value-of select="cac:TaxCategory/cbc:Percent"/></xr:VAT_category_rate>
        </xr:VAT_BREAKDOWN>
      </xsl:for-each>
      <xsl:for-each select="cac:InvoiceLine | cac:CreditNoteLine">
        <xr:INVOICE_LINE>
          <xr:Invoice_line_identifier><xsl:value-of select="cbc:ID"/></xr:Invoice_line_identifier>
          <xr:Invoiced_quantity><xsl:value-of select="cbc:InvoicedQuantity | cbc:CreditedQuantity"/></xr:Invoiced_quantity>
          <xr:Invoiced_quantity_unit_of_measure_code><xsl:value-of select="(cbc:InvoicedQuantity | cbc:CreditedQuantity)/@unitCode"/></xr:Invoiced_quantity_unit_of_measure_code>
          <xr:Invoice_line_net_amount><xsl:value-of select="cbc:LineExtensionAmount"/></xr:Invoice_line_net_amount>
          <xr:PRICE_DETAILS><xr:Item_net_price><xsl:value-of select="cac:Price/cbc:PriceAmount"/></xr:Item_net_price></xr:PRICE_DETAILS>
          <xr:ITEM_INFORMATION><xr:Item_name><xsl:value-of select="cac:Item/cbc:Name"/></xr:Item_name></xr:ITEM_INFORMATION>
        </xr:INVOICE_LINE>
      </xsl:for-each>
    </xr:invoice>
  </xsl:template>
</xsl:stylesheet>
