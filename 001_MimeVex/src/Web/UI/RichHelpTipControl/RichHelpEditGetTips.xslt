<?xml version="1.0" encoding="utf-8"?>
<!-- Lists the tips of a helptips document: one Tip element with id and title for each. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="xml" indent="yes" omit-xml-declaration="yes" />
  <xsl:template match="/">
    <Tips>
      <xsl:for-each select="//RichHelpTip">
        <Tip id="{@id}" title="{Title}" />
      </xsl:for-each>
    </Tips>
  </xsl:template>
</xsl:stylesheet>
