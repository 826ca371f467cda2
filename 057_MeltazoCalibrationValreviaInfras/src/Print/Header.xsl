<?xml version="1.0" encoding="utf-8"?>
<!-- The page header of printed reports: PdfPrintService serialises a PrintHeaderInfo and turns it into HTML with this stylesheet. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:param name="locale"/>
  <xsl:param name="localePath"/>
  <xsl:template match="/PrintHeaderInfo">
    <html>
      <body style="font-family: Arial; font-size: 9pt">
        <table width="100%">
          <tr>
            <td><xsl:if test="HeaderLogo != ''"><img src="{HeaderLogo}" height="40"/></xsl:if></td>
            <td><b><xsl:value-of select="HeaderText"/></b><br/><xsl:value-of select="Information"/></td>
            <td align="right"><xsl:value-of select="Author"/></td>
          </tr>
        </table>
      </body>
    </html>
  </xsl:template>
</xsl:stylesheet>
