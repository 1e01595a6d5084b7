<?xml version="1.0" encoding="UTF-8"?>
<!-- Stand-in stylesheet (stubs/ERechnungTools): the converter's standard XML as a plain HTML page (invoice data, seller, buyer,
     positions, VAT and totals), XSLT 1.0. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform"
    xmlns:xr="urn:ce.eu:en16931:2017:xoev-de:kosit:standard:xrechnung-1" exclude-result-prefixes="xr">
  <xsl:output method="html" encoding="UTF-8" doctype-system="about:legacy-compat"/>
  <xsl:template match="/xr:invoice">
    <html>
      <head><title>Rechnung <xsl:value-of select="xr:Invoice_number"/></title></head>
      <body>
        <h1><xsl:choose><xsl:when test="xr:Invoice_type_code = '381' or xr:Invoice_type_code = '384'">Gutschrift</xsl:when><xsl:otherwise>Rechnung</xsl:otherwise></xsl:choose> <xsl:value-of select="concat(' ', xr:Invoice_number)"/></h1>
        <table>
          <tr><th>Rechnungsdatum</th><td><xsl:value-of select="xr:Invoice_issue_date"/></td></tr>
          <tr><th>Käuferreferenz</th><td><xsl:value-of select="xr:Buyer_reference"/></td></tr>
          <tr><th>Projekt</th><td><xsl:value-of select="xr:Project_reference"/></td></tr>
          <tr><th>Zahlungsbedingungen</th><td><xsl:value-of select="xr:Payment_terms"/></td></tr>
        </table>
        <h2>Verkäufer</h2>
        <xsl:for-each select="xr:SELLER">
          <p><xsl:value-of select="xr:Seller_name"/><br/><xsl:value-of select="xr:SELLER_POSTAL_ADDRESS/xr:Seller_address_line_1"/><br/>
            <xsl:value-of select="concat(xr:SELLER_POSTAL_ADDRESS/xr:Seller_post_code, ' ', xr:SELLER_POSTAL_ADDRESS/xr:Seller_city)"/><br/>
            USt-IdNr.: <xsl:value-of select="xr:Seller_VAT_identifier"/></p>
        </xsl:for-each>
        <h2>Käufer</h2>
        <xsl:for-each select="xr:BUYER">
          <p><xsl:value-of select="xr:Buyer_name"/><br/><xsl:value-of select="xr:BUYER_POSTAL_ADDRESS/xr:Buyer_address_line_1"/><br/>
            <xsl:value-of select="concat(xr:BUYER_POSTAL_ADDRESS/xr:Buyer_post_code, ' ', xr:BUYER_POSTAL_ADDRESS/xr:Buyer_city)"/></p>
        </xsl:for-each>
        <h2>Positionen</h2>
        <table>
          <tr><th>Pos.</th><th>Bezeichnung</th><th>Menge</th><th>Einzelpreis</th><th>Netto</th></tr>
          <xsl:for-each select="xr:INVOICE_LINE">
            <tr><td><xsl:value-of select="xr:Invoice_line_identifier"/></td><td><xsl:value-of select="xr:ITEM_INFORMATION/xr:Item_name"/></td>
              <td><xsl:value-of select="concat(xr:Invoiced_quantity, ' ', xr:Invoiced_quantity_unit_of_measure_code)"/></td>
              <td><xsl:value-of select="xr:PRICE_DETAILS/xr:Item_net_price"/></td><td><xsl:value-of select="xr:Invoice_line_net_amount"/></td></tr>
          </xsl:for-each>
        </table>
        <h2>Summen (<xsl:value-of select="xr:Invoice_currency_code"/>)</h2>
        <table>
          <xsl:for-each select="xr:VAT_BREAKDOWN">
            <tr><th>USt. <xsl:value-of select="xr:VAT_category_rate"/> % auf <xsl:value-of select="xr:VAT_category_taxable_amount"/></th><td><xsl:value-of select="xr:VAT_category_tax_amount"/></td></tr>
          </xsl:for-each>
          <tr><th>Summe netto</th><td><xsl:value-of select="xr:DOCUMENT_TOTALS/xr:Invoice_total_amount_without_VAT"/></td></tr>
          <tr><th>Summe brutto</th><td><xsl:value-of select="xr:DOCUMENT_TOTALS/xr:Invoice_total_amount_with_VAT"/></td></tr>
          <tr><th>Zahlbetrag</th><td><xsl:value-of select="xr:DOCUMENT_TOTALS/xr:Amount_due_for_payment"/></td></tr>
        </table>
      </body>
    </html>
  </xsl:template>
</xsl:stylesheet>
