<?xml version="1.0" encoding="utf-8"?>
<!-- Report layout for the analysis print models (plainest form): title, plot image, then each
     value of the model; a list becomes a table with one row per item. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:param name="locale"/>
  <xsl:param name="localePath"/>
  <xsl:output method="html" indent="yes"/>
  <xsl:template match="/*">
    <html>
      <body>
        <h2><xsl:value-of select="AnalysisName"/><xsl:text> </xsl:text><xsl:value-of select="CharacteristicName"/></h2>
        <xsl:if test="string(ImagePath)"><img src="{ImagePath}"/></xsl:if>
        <xsl:for-each select="*[not(*)][string(.)]">
          <p><xsl:value-of select="name()"/>: <xsl:value-of select="."/></p>
        </xsl:for-each>
        <table border="1">
          <xsl:for-each select="*[*] | ResultSet/*/*">
            <tr>
              <th><xsl:value-of select="name()"/></th>
              <xsl:for-each select="*"><td><xsl:value-of select="normalize-space(.)"/></td></xsl:for-each>
            </tr>
          </xsl:for-each>
        </table>
      </body>
    </html>
  </xsl:template>
</xsl:stylesheet>
