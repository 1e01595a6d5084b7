<?xml version="1.0" encoding="UTF-8"?>
<!-- Stand-in stylesheet (stubs/ERechnungTools): UBL credit note to the standard XML; the invoice stylesheet reads both. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:include href="ubl-invoice-xr.xsl"/>
</xsl:stylesheet>
