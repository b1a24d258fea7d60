<?xml version="1.0" encoding="utf-8"?>
<!-- Turns one RichHelpTip element (the document root) into the tip body that RichHelpTip
     renders itself when the content comes from properties: a hidden div <ClientId>_Content that
     showPopup (RichHelpTip.js) shows as popup, window or div. Parameters carry the control's
     client id, application path and the property values (from the control or RichHelpTip.config),
     named after the properties; the defaults are the control's. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="html" omit-xml-declaration="yes" indent="no" />

  <xsl:param name="ClientId" />
  <xsl:param name="AppPath" />
  <xsl:param name="AutoPostBack" />
  <xsl:param name="HelpDisplayType" select="'Popup'" />
  <xsl:param name="HeightDisplay" select="'100'" />
  <xsl:param name="WidthDisplay" select="'100'" />
  <xsl:param name="PopupScroll" select="'False'" />
  <xsl:param name="HelpSectionBreak" select="'P'" />
  <xsl:param name="TitleTag" select="'H3'" />
  <xsl:param name="LinkTitleText" select="'See Also'" />
  <xsl:param name="LinkTarget" select="'_blank'" />
  <xsl:param name="FeedbackLocation" select="'Below'" />
  <xsl:param name="FeedbackTitleText" select="'Did this Help?'" />
  <xsl:param name="FeedbackYesResponse" select="'Yes'" />
  <xsl:param name="FeedbackNoResponse" select="'No'" />
  <xsl:param name="FeedbackCssStyle" />
  <xsl:param name="FeedbackCssClass" />
  <xsl:param name="CloseButtonType" select="'Image'" />
  <xsl:param name="CloseButtonText" select="'Close'" />
  <xsl:param name="CloseButtonImageUrl" />
  <xsl:param name="CloseButtonLocation" select="'TopRight'" />
  <xsl:param name="BodyCssStyle" />
  <xsl:param name="BodyCssClass" />
  <xsl:param name="TitleCssStyle" />
  <xsl:param name="TitleCssClass" />
  <xsl:param name="TextCssStyle" />
  <xsl:param name="TextCssClass" />
  <xsl:param name="ImageCssStyle" />
  <xsl:param name="ImageCssClass" />
  <xsl:param name="LinkCssStyle" />
  <xsl:param name="LinkCssClass" />
  <xsl:param name="CloseButtonCssStyle" />
  <xsl:param name="CloseButtonCssClass" />

  <xsl:variable name="lower" select="'abcdefghijklmnopqrstuvwxyz'" />
  <xsl:variable name="upper" select="'ABCDEFGHIJKLMNOPQRSTUVWXYZ'" />
  <xsl:variable name="break" select="translate($HelpSectionBreak, $upper, $lower)" />
  <xsl:variable name="content" select="concat($ClientId, '_Content')" />
  <!-- Closing the tip posts the page back when AutoPostBack is on. -->
  <xsl:variable name="post" select="$AutoPostBack = 'True' or $AutoPostBack = 'true'" />

  <xsl:template match="/RichHelpTip">
    <div id="{$content}" type="{$HelpDisplayType}" Height="{translate($HeightDisplay, 'pxtemc%', '')}" Width="{translate($WidthDisplay, 'pxtemc%', '')}">
      <xsl:attribute name="scroll">
        <xsl:choose>
          <xsl:when test="translate($PopupScroll, $upper, $lower) = 'true'">yes</xsl:when>
          <xsl:otherwise>no</xsl:otherwise>
        </xsl:choose>
      </xsl:attribute>
      <xsl:attribute name="style">
        <xsl:value-of select="$BodyCssStyle" />
        <xsl:text>Display:none;</xsl:text>
      </xsl:attribute>
      <xsl:if test="$BodyCssClass != ''">
        <xsl:attribute name="class"><xsl:value-of select="$BodyCssClass" /></xsl:attribute>
      </xsl:if>

      <xsl:if test="Title">
        <xsl:element name="{translate($TitleTag, $upper, $lower)}">
          <xsl:attribute name="id"><xsl:value-of select="concat($ClientId, '_Header')" /></xsl:attribute>
          <xsl:call-template name="style">
            <xsl:with-param name="style" select="$TitleCssStyle" />
            <xsl:with-param name="class" select="$TitleCssClass" />
          </xsl:call-template>
          <xsl:value-of select="Title" />
        </xsl:element>
      </xsl:if>

      <xsl:if test="Text">
        <span>
          <xsl:call-template name="style">
            <xsl:with-param name="style" select="$TextCssStyle" />
            <xsl:with-param name="class" select="$TextCssClass" />
          </xsl:call-template>
          <xsl:value-of select="Text" />
        </span>
        <xsl:element name="{$break}" />
      </xsl:if>

      <xsl:for-each select="Image">
        <img alt="{@Alternate}">
          <xsl:attribute name="src">
            <xsl:call-template name="url">
              <xsl:with-param name="url" select="@ImageUrl" />
            </xsl:call-template>
          </xsl:attribute>
          <xsl:call-template name="style">
            <xsl:with-param name="style" select="$ImageCssStyle" />
            <xsl:with-param name="class" select="$ImageCssClass" />
          </xsl:call-template>
        </img>
        <xsl:element name="{$break}" />
      </xsl:for-each>

      <xsl:if test="Link">
        <span>
          <xsl:call-template name="style">
            <xsl:with-param name="style" select="$TextCssStyle" />
            <xsl:with-param name="class" select="$TextCssClass" />
          </xsl:call-template>
          <xsl:call-template name="text">
            <xsl:with-param name="node" select="LinkTitleText" />
            <xsl:with-param name="default" select="$LinkTitleText" />
          </xsl:call-template>
        </span>
      </xsl:if>

      <xsl:if test="$FeedbackLocation = 'Right'">
        <xsl:call-template name="feedback">
          <xsl:with-param name="position" select="'position:relative; left:15%;'" />
        </xsl:call-template>
      </xsl:if>

      <xsl:for-each select="Link">
        <xsl:variable name="href">
          <xsl:call-template name="url">
            <xsl:with-param name="url" select="@LinkUrl" />
          </xsl:call-template>
        </xsl:variable>
        <br />
        <a href="{$href}" target="{$LinkTarget}">
          <xsl:call-template name="style">
            <xsl:with-param name="style" select="$LinkCssStyle" />
            <xsl:with-param name="class" select="$LinkCssClass" />
          </xsl:call-template>
          <!-- A link in a popup opens in the page, not in the popup. -->
          <xsl:if test="$HelpDisplayType = 'Popup'">
            <xsl:attribute name="onclick">
              <xsl:choose>
                <xsl:when test="$LinkTarget = '_blank'">parent.window.open('<xsl:value-of select="$href" />');return false;</xsl:when>
                <xsl:otherwise>parent.location.href='<xsl:value-of select="$href" />';return false;</xsl:otherwise>
              </xsl:choose>
            </xsl:attribute>
          </xsl:if>
          <xsl:value-of select="@LinkText" />
        </a>
      </xsl:for-each>
      <xsl:element name="{$break}" />

      <xsl:if test="$FeedbackLocation = 'Below' or $FeedbackLocation = 'SetInCssStyle'">
        <xsl:call-template name="feedback" />
        <xsl:element name="{$break}" />
      </xsl:if>

      <xsl:call-template name="close" />
    </div>
  </xsl:template>

  <!-- "Did this Help? Yes No": each answer calls postFeedback, which posts the page back. -->
  <xsl:template name="feedback">
    <xsl:param name="position" />
    <span>
      <xsl:call-template name="style">
        <xsl:with-param name="style" select="concat($position, $FeedbackCssStyle)" />
        <xsl:with-param name="class" select="$FeedbackCssClass" />
      </xsl:call-template>
      <xsl:call-template name="text">
        <xsl:with-param name="node" select="FeedbackTitleText" />
        <xsl:with-param name="default" select="$FeedbackTitleText" />
      </xsl:call-template>
      <xsl:text>&#160;</xsl:text>
      <xsl:call-template name="answer">
        <xsl:with-param name="value" select="'true'" />
        <xsl:with-param name="text">
          <xsl:call-template name="text">
            <xsl:with-param name="node" select="FeedbackYesResponse" />
            <xsl:with-param name="default" select="$FeedbackYesResponse" />
          </xsl:call-template>
        </xsl:with-param>
      </xsl:call-template>
      <xsl:text>&#160;</xsl:text>
      <xsl:call-template name="answer">
        <xsl:with-param name="value" select="'false'" />
        <xsl:with-param name="text">
          <xsl:call-template name="text">
            <xsl:with-param name="node" select="FeedbackNoResponse" />
            <xsl:with-param name="default" select="$FeedbackNoResponse" />
          </xsl:call-template>
        </xsl:with-param>
      </xsl:call-template>
    </span>
  </xsl:template>

  <xsl:template name="answer">
    <xsl:param name="value" />
    <xsl:param name="text" />
    <a>
      <xsl:call-template name="style">
        <xsl:with-param name="style" select="$LinkCssStyle" />
        <xsl:with-param name="class" select="$LinkCssClass" />
      </xsl:call-template>
      <xsl:choose>
        <xsl:when test="$HelpDisplayType = 'Window'">
          <xsl:attribute name="href">javascript:opener.postFeedback('<xsl:value-of select="$value" />','<xsl:value-of select="$ClientId" />');window.close();</xsl:attribute>
        </xsl:when>
        <xsl:when test="$HelpDisplayType = 'Div'">
          <xsl:attribute name="href">javascript:postFeedback('<xsl:value-of select="$value" />','<xsl:value-of select="$ClientId" />');</xsl:attribute>
        </xsl:when>
        <xsl:otherwise>
          <xsl:attribute name="href">#</xsl:attribute>
          <xsl:attribute name="onclick">parent.postFeedback('<xsl:value-of select="$value" />','<xsl:value-of select="$ClientId" />');return false;</xsl:attribute>
        </xsl:otherwise>
      </xsl:choose>
      <xsl:value-of select="$text" />
    </a>
  </xsl:template>

  <!-- The close control hides the popup, closes the window or hides the div. -->
  <xsl:template name="close">
    <xsl:if test="$CloseButtonType != 'None'">
      <xsl:variable name="text">
        <xsl:call-template name="text">
          <xsl:with-param name="node" select="CloseButtonText" />
          <xsl:with-param name="default" select="$CloseButtonText" />
        </xsl:call-template>
      </xsl:variable>
      <xsl:variable name="script">
        <xsl:choose>
          <xsl:when test="$HelpDisplayType = 'Window'">
            <xsl:text>window.close();</xsl:text>
            <xsl:if test="$post">opener.document.forms[0].submit();</xsl:if>
          </xsl:when>
          <xsl:when test="$HelpDisplayType = 'Div'">
            <xsl:text>document.getElementById('</xsl:text>
            <xsl:value-of select="$content" />
            <xsl:text>').style.display='none';</xsl:text>
            <xsl:choose>
              <xsl:when test="$post">document.forms[0].submit();</xsl:when>
              <xsl:otherwise>return false;</xsl:otherwise>
            </xsl:choose>
          </xsl:when>
          <xsl:otherwise>
            <xsl:text>parent.popup.hide();</xsl:text>
            <xsl:if test="$post">parent.document.forms[0].submit();</xsl:if>
          </xsl:otherwise>
        </xsl:choose>
      </xsl:variable>
      <xsl:variable name="position">
        <xsl:if test="$CloseButtonLocation = 'TopRight'">position:absolute;top:0;right:0;</xsl:if>
      </xsl:variable>
      <xsl:choose>
        <xsl:when test="$CloseButtonType = 'Link'">
          <a href="#" id="{$ClientId}_Close" onclick="{$script}">
            <xsl:call-template name="style">
              <xsl:with-param name="style" select="concat($CloseButtonCssStyle, $position)" />
              <xsl:with-param name="class" select="$CloseButtonCssClass" />
            </xsl:call-template>
            <xsl:value-of select="$text" />
          </a>
        </xsl:when>
        <xsl:when test="$CloseButtonType = 'Image' and $CloseButtonImageUrl != ''">
          <input type="image" id="{$ClientId}_Close" alt="{$text}" title="{$text}" onclick="{$script}">
            <xsl:attribute name="src">
              <xsl:call-template name="url">
                <xsl:with-param name="url" select="$CloseButtonImageUrl" />
              </xsl:call-template>
            </xsl:attribute>
            <xsl:call-template name="style">
              <xsl:with-param name="style" select="concat($CloseButtonCssStyle, $position)" />
              <xsl:with-param name="class" select="$CloseButtonCssClass" />
            </xsl:call-template>
          </input>
        </xsl:when>
        <xsl:otherwise>
          <input type="button" id="{$ClientId}_Close" value="{$text}" onclick="{$script}">
            <xsl:call-template name="style">
              <xsl:with-param name="style" select="concat($CloseButtonCssStyle, $position)" />
              <xsl:with-param name="class" select="$CloseButtonCssClass" />
            </xsl:call-template>
          </input>
        </xsl:otherwise>
      </xsl:choose>
    </xsl:if>
  </xsl:template>

  <xsl:template name="style">
    <xsl:param name="style" />
    <xsl:param name="class" />
    <xsl:if test="$style != ''">
      <xsl:attribute name="style"><xsl:value-of select="$style" /></xsl:attribute>
    </xsl:if>
    <xsl:if test="$class != ''">
      <xsl:attribute name="class"><xsl:value-of select="$class" /></xsl:attribute>
    </xsl:if>
  </xsl:template>

  <!-- The tip's own element wins over the parameter. -->
  <xsl:template name="text">
    <xsl:param name="node" />
    <xsl:param name="default" />
    <xsl:choose>
      <xsl:when test="$node"><xsl:value-of select="$node" /></xsl:when>
      <xsl:otherwise><xsl:value-of select="$default" /></xsl:otherwise>
    </xsl:choose>
  </xsl:template>

  <!-- "~/x" is resolved against the application path. -->
  <xsl:template name="url">
    <xsl:param name="url" />
    <xsl:choose>
      <xsl:when test="starts-with($url, '~/')">
        <xsl:value-of select="$AppPath" />
        <xsl:if test="substring($AppPath, string-length($AppPath)) != '/'">/</xsl:if>
        <xsl:value-of select="substring($url, 3)" />
      </xsl:when>
      <xsl:otherwise><xsl:value-of select="$url" /></xsl:otherwise>
    </xsl:choose>
  </xsl:template>
</xsl:stylesheet>
