<?xml version="1.0" encoding="utf-8"?>
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="html" indent="no"/>
  <xsl:template match="/shoppinglist">
    <xsl:variable name="clusters" select="document(@clusters)/clusters/cluster"/>
    <html>
      <body>
        <h1>Shopping List</h1>
        <table>
          <tr><th>Location</th><th>Cluster</th><th>Type</th><th>QL</th></tr>
          <xsl:for-each select="document(@implants)/implants/*[@type='cluster']">
            <xsl:variable name="location" select="local-name()"/>
            <xsl:variable name="ql" select="ql/@value"/>
            <xsl:for-each select="shiny|bright|faded">
              <xsl:if test="@id != -1">
                <tr>
                  <td><xsl:value-of select="$location"/></td>
                  <td><xsl:value-of select="$clusters[@buff = current()/@id]/@name"/></td>
                  <td><xsl:value-of select="local-name()"/></td>
                  <td><xsl:value-of select="$ql"/></td>
                </tr>
              </xsl:if>
            </xsl:for-each>
          </xsl:for-each>
        </table>
      </body>
    </html>
  </xsl:template>
</xsl:stylesheet>
