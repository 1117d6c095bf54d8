<?xml version="1.0" encoding="utf-8"?>
<!-- The sales log (saleslog.xml) as an HTML table, laid out as the transaction report. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:import href="transactionreport.xsl"/>
  <xsl:variable name="title" select="'Sales Report'"/>
</xsl:stylesheet>
