<?xml version="1.0" encoding="utf-8"?>
<!-- The page footer of printed reports: PdfPrintService serialises a PrintFooterInfo and turns it into HTML with this stylesheet. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:param name="locale"/>
  <xsl:param name="localePath"/>
  <xsl:template match="/PrintFooterInfo">
    <html>
      <body style="font-family: Arial; font-size: 7pt">
        <table width="100%">
          <tr>
            <td><xsl:value-of select="SoftwareInfo"/></td>
            <td align="right"><xsl:value-of select="DatePrinted"/>&#160;<xsl:value-of select="PrintDate"/></td>
          </tr>
        </table>
      </body>
    </html>
  </xsl:template>
</xsl:stylesheet>
