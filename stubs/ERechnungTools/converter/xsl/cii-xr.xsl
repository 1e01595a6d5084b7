<?xml version="1.0" encoding="UTF-8"?>
<!-- Stand-in stylesheet (stubs/ERechnungTools): CII invoice (XRechnung/ZUGFeRD) to the standard XML of the e-invoice converter
     (namespace urn:ce.eu:en16931:2017:xoev-de:kosit:standard:xrechnung-1, EN 16931 business term names), XSLT 1.0. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform"
    xmlns:rsm="urn:un:unece:uncefact:data:standard:CrossIndustryInvoice:100"
    xmlns:ram="urn:un:unece:uncefact:data:standard:ReusableAggregateBusinessInformationEntity:100"
    xmlns:udt="urn:un:unece:uncefact:data:standard:UnqualifiedDataType:100"
    xmlns:xr="urn:ce.eu:en16931:2017:xoev-de:kosit:standard:xrechnung-1" exclude-result-prefixes="rsm ram udt">
  <xsl:output method="xml" indent="yes" encoding="UTF-8"/>
  <xsl:template name="date">
    <xsl:param name="d"/>
    <xsl:value-of select="concat(substring($d, 1, 4), '-', substring($d, 5, 2), '-', substring($d, 7, 2))"/>
  </xsl:template>
  <xsl:template name="address">
    <xsl:param name="a"/>
    <xsl:param name="p"/>
    <xsl:if test="$a/ram:LineOne"><xsl:element name="xr:{$p}_address_line_1"><xsl:value-of select="$a/ram:LineOne"/></xsl:element></xsl:if>
    <xsl:if test="$a/ram:LineTwo"><xsl:element name="xr:{$p}_address_line_2"><xsl:value-of select="$a/ram:LineTwo"/></xsl:element></xsl:if>
    <xsl:if test="$a/ram:LineThree"><xsl:element name="xr:{$p}_address_line_3"><xsl:value-of select="$a/ram:LineThree"/></xsl:element></xsl:if>
    <xsl:element name="xr:{$p}_city"><xsl:value-of select="$a/ram:CityName"/></xsl:element>
    <xsl:element name="xr:{$p}_post_code"><xsl:value-of select="$a/ram:PostcodeCode"/></xsl:element>
    <xsl:element name="xr:{$p}_country_code"><xsl:value-of select="$a/ram:CountryID"/></xsl:element>
  </xsl:template>
  <xsl:template match="/rsm:CrossIndustryInvoice">
    <xsl:variable name="doc" select="rsm:ExchangedDocument"/>
    <xsl:variable name="agr" select="rsm:SupplyChainTradeTransaction/ram:ApplicableHeaderTradeAgreement"/>
    <xsl:variable name="set" select="rsm:SupplyChainTradeTransaction/ram:ApplicableHeaderTradeSettlement"/>
    <xsl:variable name="sum" select="$set/ram:SpecifiedTradeSettlementHeaderMonetarySummation"/>
    <xsl:variable name="seller" select="$agr/ram:SellerTradeParty"/>
    <xsl:variable name="buyer" select="$agr/ram:BuyerTradeParty"/>
    <xr:invoice>
      <xr:Invoice_number><xsl:value-of select="$doc/ram:ID"/></xr:Invoice_number>
      <xr:Invoice_issue_date><xsl:call-template name="date"><xsl:with-param name="d" select="$doc/ram:IssueDateTime/udt:DateTimeString"/></xsl:call-template></xr:Invoice_issue_date>
      <xr:Invoice_type_code><xsl:value-of select="$doc/ram:TypeCode"/></xr:Invoice_type_code>
      <xr:Invoice_currency_code><xsl:value-of select="$set/ram:InvoiceCurrencyCode"/></xr:Invoice_currency_code>
      <xsl:if test="$agr/ram:BuyerReference"><xr:Buyer_reference><xsl:value-of select="$agr/ram:BuyerReference"/></xr:Buyer_reference></xsl:if>
      <xsl:if test="$agr/ram:SpecifiedProcuringProject"><xr:Project_reference><xsl:value-of select="$agr/ram:SpecifiedProcuringProject/ram:ID"/></xr:Project_reference></xsl:if>
      <xsl:if test="$set/ram:SpecifiedTradePaymentTerms/ram:Description"><xr:Payment_terms><xsl:value-of select="$set/ram:SpecifiedTradePaymentTerms/ram:Description"/></xr:Payment_terms></xsl:if>
      <xr:Specification_identifier><xsl:value-of select="rsm:ExchangedDocumentContext/ram:GuidelineSpecifiedDocumentContextParameter/ram:ID"/></xr:Specification_identifier>
      <xr:SELLER>
        <xr:Seller_name><xsl:value-of select="$seller/ram:Name"/></xr:Seller_name>
        <xsl:if test="$seller/ram:SpecifiedTaxRegistration/ram:ID[@schemeID='VA']"><xr:Seller_VAT_identifier><xsl:value-of select="$seller/ram:SpecifiedTaxRegistration/ram:ID[@schemeID='VA']"/></xr:Seller_VAT_identifier></xsl:if>
        <xsl:if test="$seller/ram:URIUniversalCommunication"><xr:Seller_electronic_address><xsl:value-of select="$seller/ram:URIUniversalCommunication/ram:URIID"/></xr:Seller_electronic_address></xsl:if>
        <xr:SELLER_POSTAL_ADDRESS><xsl:call-template name="address"><xsl:with-param name="a" select="$seller/ram:PostalTradeAddress"/><xsl:with-param name="p" select="'Seller'"/></xsl:call-template></xr:SELLER_POSTAL_ADDRESS>
        <xsl:for-each select="$seller/ram:DefinedTradeContact">
          <xr:SELLER_CONTACT>
            <xr:Seller_contact_point><xsl:value-of select="ram:PersonName"/></xr:Seller_contact_point>
            <xr:Seller_contact_telephone_number><xsl:value-of select="ram:TelephoneUniversalCommunication/ram:CompleteNumber"/></xr:Seller_contact_telephone_number>
            <xr:Seller_contact_email_address><xsl:value-of select="ram:EmailURIUniversalCommunication/ram:URIID"/></xr:Seller_contact_email_address>
          </xr:SELLER_CONTACT>
        </xsl:for-each>
      </xr:SELLER>
      <xr:BUYER>
        <xr:Buyer_name><xsl:value-of select="$buyer/ram:Name"/></xr:Buyer_name>
        <xsl:if test="$buyer/ram:ID"><xr:Buyer_identifier><xsl:value-of select="$buyer/ram:ID"/></xr:Buyer_identifier></xsl:if>
        <xr:BUYER_POSTAL_ADDRESS><xsl:call-template name="address"><xsl:with-param name="a" select="$buyer/ram:PostalTradeAddress"/><xsl:with-param name="p" select="'Buyer'"/></xsl:call-template></xr:BUYER_POSTAL_ADDRESS>
      </xr:BUYER>
      <xr:DOCUMENT_TOTALS>
        <xr:Sum_of_Invoice_line_net_amount><xsl:value-of select="$sum/ram:LineTotalAmount"/></xr:Sum_of_Invoice_line_net_amount>
        <xr:Invoice_total_amount_without_VAT><xsl:value-of select="$sum/ram:TaxBasisTotalAmount"/></xr:Invoice_total_amount_without_VAT>
        <xr:Invoice_total_VAT_amount><xsl:value-of select="$sum/ram:TaxTotalAmount[1]"/></xr:Invoice_total_VAT_amount>
        <xr:Invoice_total_amount_with_VAT><xsl:value-of select="$sum/ram:GrandTotalAmount"/></xr:Invoice_total_amount_with_VAT>
        <xr:Amount_due_for_payment><xsl:value-of select="$sum/ram:DuePayableAmount"/></xr:Amount_due_for_payment>
      </xr:DOCUMENT_TOTALS>
      <xsl:for-each select="$set/ram:ApplicableTradeTax">
        <xr:VAT_BREAKDOWN>
          <xr:VAT_category_taxable_amount><xsl:value-of select="ram:BasisAmount"/></xr:VAT_category_taxable_amount>
          <xr:VAT_category_tax_amount><xsl:value-of select="ram:CalculatedAmount"/></xr:VAT_category_tax_amount>
          <xr:VAT_category_code><xsl:value-of select="ram:CategoryCode"/></xr:VAT_category_code>
          <xr:VAT_category_rate><xsl:value-of select="ram:RateApplicablePercent"/></xr:VAT_category_rate>
        </xr:VAT_BREAKDOWN>
      </xsl:for-each>
      <xsl:for-each select="rsm:SupplyChainTradeTransaction/ram:IncludedSupplyChainTradeLineItem">
        <xr:INVOICE_LINE>
          <xr:Invoice_line_identifier><xsl:value-of select="ram:AssociatedDocumentLineDocument/ram:LineID"/></xr:Invoice_line_identifier>
          <xr:Invoiced_quantity><xsl:value-of select="ram:SpecifiedLineTradeDelivery/ram:BilledQuantity"/></xr:Invoiced_quantity>
          <xr:Invoiced_quantity_unit_of_measure_code><xsl:value-of select="ram:SpecifiedLineTradeDelivery/ram:BilledQuantity/@unitCode"/></xr:Invoiced_quantity_unit_of_measure_code>
          <xr:Invoice_line_net_amount><xsl:value-of select="ram:SpecifiedLineTradeSettlement/ram:SpecifiedTradeSettlementLineMonetarySummation/ram:LineTotalAmount"/></xr:Invoice_line_net_amount>
          <xr:PRICE_DETAILS><xr:Item_net_price><xsl:value-of select="ram:SpecifiedLineTradeAgreement/ram:NetPriceProductTradePrice/ram:ChargeAmount"/></xr:Item_net_price></xr:PRICE_DETAILS>
          <xr:ITEM_INFORMATION><xr:Item_name><xsl:value-of select="ram:SpecifiedTradeProduct/ram:Name"/></xr:Item_name></xr:ITEM_INFORMATION>
        </xr:INVOICE_LINE>
      </xsl:for-each>
    </xr:invoice>
  </xsl:template>
</xsl:stylesheet>
