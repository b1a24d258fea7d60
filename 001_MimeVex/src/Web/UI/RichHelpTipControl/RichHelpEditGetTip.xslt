<?xml version="1.0" encoding="utf-8"?>
<!-- Outputs the tip whose id is the parameter id. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="xml" indent="yes" omit-xml-declaration="yes" />
  <xsl:param name="id" />
  <xsl:template match="/">
    <xsl:copy-of select="(//RichHelpTip[@id = $id])[1]" />
  </xsl:template>
</xsl:stylesheet>
