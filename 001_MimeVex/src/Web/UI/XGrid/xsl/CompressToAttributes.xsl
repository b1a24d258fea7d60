<?xml version="1.0" encoding="utf-8"?>
<!-- Turns root/ntb:e rows of field elements into ntb:e rows whose cells are attributes named by
     the field's position in base-26 letters (a..z, ba..zz), with the row index in xi. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform"
    xmlns:ntb="http://www.gridvendor.example" xmlns:http="urn:HttpServer" exclude-result-prefixes="http">
  <xsl:output method="xml" omit-xml-declaration="yes"/>
  <xsl:variable name="letters" select="'abcdefghijklmnopqrstuvwxyz'"/>
  <xsl:template match="/root">
    <root><xsl:apply-templates select="ntb:e"/></root>
  </xsl:template>
  <xsl:template match="ntb:e">
    <ntb:e xi="{position() - 1}">
      <xsl:for-each select="*">
        <xsl:variable name="i" select="position() - 1"/>
        <xsl:attribute name="{concat(substring($letters, floor($i div 26) + 1, number($i &gt; 25)), substring($letters, ($i mod 26) + 1, 1))}">
          <xsl:value-of select="."/>
        </xsl:attribute>
      </xsl:for-each>
    </ntb:e>
  </xsl:template>
</xsl:stylesheet>
