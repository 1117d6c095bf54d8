<?xml version="1.0" encoding="utf-8"?>
<!-- A log kept by common.appendLogEntry (root, one element per entry, one child per value) as an
     HTML table: one column for each child name found in the entries, one row for each entry. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="html" encoding="utf-8" indent="yes"/>
  <xsl:variable name="title" select="'Transaction Report'"/>
  <xsl:key name="column" match="/*/*/*" use="name()"/>
  <xsl:variable name="columns" select="/*/*/*[generate-id() = generate-id(key('column', name())[1])]"/>
  <xsl:template match="/">
    <html>
      <head><title><xsl:value-of select="$title"/></title></head>
      <body>
        <h2><xsl:value-of select="$title"/></h2>
        <table border="1" cellpadding="3">
          <tr>
            <xsl:for-each select="$columns"><th><xsl:value-of select="name()"/></th></xsl:for-each>
          </tr>
          <xsl:for-each select="/*/*">
            <xsl:variable name="entry" select="."/>
            <tr>
              <xsl:for-each select="$columns">
                <xsl:variable name="name" select="name()"/>
                <td><xsl:value-of select="$entry/*[name() = $name]"/></td>
              </xsl:for-each>
            </tr>
          </xsl:for-each>
        </table>
      </body>
    </html>
  </xsl:template>
</xsl:stylesheet>
