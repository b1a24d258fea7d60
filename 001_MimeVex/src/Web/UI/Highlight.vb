' Renders an ASP.NET web control that shows a source file as HTML-encoded text inside a textarea,
' and emits the stylesheet and scripts that let a client-side highlighter colour it. Render takes
' the file from codePatch, mapped to a physical path, or else from the current page's physical
' path plus an extension chosen by Syntax. Syntax also sets the textarea's class and which
' language script is loaded. RessourceFolder is the URL base for those assets, and the first
' render fills in a default when it is empty.
Imports System
Imports System.Web.UI
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing
Namespace Web.UI
<ToolboxData("<{0}:Highlight runat=server></{0}:Highlight>")> _
<System.Drawing.ToolboxBitmapAttribute(GetType(Highlight), "Ico.Highlight.bmp")> _
<Designer(GetType(HighlightDesign))> Public Class Highlight
    Inherits System.Web.UI.WebControls.WebControl

    ''' <summary>
    ''' Each value selects a file extension (.vb, .cs, .xml), a textarea class (vb, c#, xml) and a
    ''' language script in Render.
    ''' </summary>
    Public Enum enSyntax
        VB
        CSharp
        Xml
    End Enum
    Private m_enSyntax As enSyntax = enSyntax.VB
    Private m_sResourceFolder As String = ""

    ''' <summary>
    ''' When set, Render maps this through Request.MapPath and ignores Syntax when choosing the
    ''' file, but Syntax still picks the textarea class and language script.
    ''' </summary>
    <DefaultValueAttribute(""), DescriptionAttribute("Code Patch(*.cs,*.vb,*.xml).please use full path,and enSyntax not take effect,"), CategoryAttribute("Behavior"), BindableAttribute(False)> _
    Public codePatch As String

    ''' <summary>
    ''' Reads the file first, then builds the asset tags, then writes the div with the textarea, and
    ''' writes the scripts last, so HighlightAll('code') runs after the textarea named code is
    ''' already in the markup.
    ''' </summary>
    Protected Overrides Sub Render(ByVal ausgabe As HtmlTextWriter)
        Dim strTextToHighlight As String = String.Empty
        Dim strScript As String = ""
        Dim currentPage As Page
        currentPage = Me.Page

        Dim sTxtPath As String = String.Empty
        Dim aStreamReader As System.IO.StreamReader
        ' Any failure to resolve or read the file is swallowed, which leaves strTextToHighlight
        ' empty, so the control still renders an empty textarea.
        Try

            ' A Nothing field also compares equal to "" in VB, so an unset codePatch takes this
            ' branch; for a page at C:\site\default.aspx with Syntax VB, the file read is
            ' C:\site\default.aspx.vb.
            If codePatch = "" Then
                If Syntax = enSyntax.VB Then
                    sTxtPath = currentPage.Request.PhysicalPath + ".vb"
                End If
                If Syntax = enSyntax.CSharp Then
                    sTxtPath = currentPage.Request.PhysicalPath + ".cs"
                End If
                If Syntax = enSyntax.Xml Then
                    sTxtPath = currentPage.Request.PhysicalPath + ".xml"
                End If
            Else
                sTxtPath = currentPage.Request.MapPath(codePatch)
            End If


            ' The file is decoded as UTF-8.
            aStreamReader = New System.IO.StreamReader(sTxtPath, System.Text.Encoding.UTF8)
            strTextToHighlight = aStreamReader.ReadToEnd()
            aStreamReader.Close()
        Catch
        End Try

        ' An empty folder defaults to the application's highlight/ folder, e.g.
        ' /shop/highlight/. The default is stored, so later renders reuse it.
        If m_sResourceFolder = "" Then
            m_sResourceFolder = ResolveUrl("~/highlight/")
        End If
        Dim sBase As String = m_sResourceFolder
        ' Every asset URL is sBase followed directly by a file name, so a custom folder must end
        ' with a slash, e.g. /assets/ gives /assets/highlight.css.
        strScript += "<link type='text/css' rel='stylesheet' href='" + sBase + "highlight.css'></link>"
        strScript += "<script class='javascript' src='" + sBase + "highlight.js'></script>"
        If Syntax = enSyntax.VB Then
            strScript += "<script class='javascript' src='" + sBase + "vb.js'></script>"
        End If
        If Syntax = enSyntax.CSharp Then
            strScript += "<script class='javascript' src='" + sBase + "csharp.js'></script>"
        End If
        If Syntax = enSyntax.Xml Then
            strScript += "<script class='javascript' src='" + sBase + "xml.js'></script>"
        End If
        strScript += "<script class='javascript'>"
        strScript += "dp.SyntaxHighlighter.HighlightAll('code');"
        strScript += "</script>"

        ' The control's standard attributes and its Width and Height all go on the opening div; a
        ' Width of 300 pixels is written as width='300px'.
        AddAttributesToRender(ausgabe)
        ausgabe.AddAttribute("width", Width.ToString())
        ausgabe.AddAttribute("height", Height.ToString())
        ausgabe.RenderBeginTag("div")

        ' HTML-encoding makes markup in the source show as literal text in the textarea, and the
        ' class value tells the highlighter which language rules to apply.
        If Syntax = enSyntax.VB Then
            ausgabe.Write("<span style='font-family:arial;font-size:11px;'>Page Source:</span><br><textarea style='height:100%' class='vb' name='code' id='code'>" + System.Web.HttpUtility.HtmlEncode(strTextToHighlight) + "</textarea>")
        End If
        If Syntax = enSyntax.CSharp Then
            ausgabe.Write("<span style='font-family:arial;font-size:11px;'>Page Source:</span><br><textarea style='height:100%' class='c#' name='code' id='code'>" + System.Web.HttpUtility.HtmlEncode(strTextToHighlight) + "</textarea>")
        End If
        If Syntax = enSyntax.Xml Then
            ausgabe.Write("<span style='font-family:arial;font-size:11px;'>Page Source:</span><br><textarea style='height:100%' class='xml' name='code' id='code'>" + System.Web.HttpUtility.HtmlEncode(strTextToHighlight) + "</textarea>")
        End If
        ausgabe.RenderEndTag()

        ausgabe.Write(strScript)
    End Sub





    ''' <summary>
    ''' URL base for highlight.css, highlight.js and the language script; it reads as empty before
    ''' the first render unless set.
    ''' </summary>
    <BindableAttribute(False), CategoryAttribute("Behavior"), DescriptionAttribute("Defines the syntax type that shall be highlighted."), DefaultValueAttribute(0)> _
Public Property RessourceFolder() As String
        Get
            Return (m_sResourceFolder)
        End Get
        Set(ByVal Value As String)
            m_sResourceFolder = Value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to VB.
    ''' </summary>
    <BindableAttribute(False), CategoryAttribute("Behavior"), DescriptionAttribute("Defines the syntax type that shall be highlighted."), DefaultValueAttribute(0)> _
  Public Property Syntax() As Highlight.enSyntax
        Get
            Return (m_enSyntax)
        End Get
        Set(ByVal Value As enSyntax)
            m_enSyntax = Value
        End Set
    End Property
End Class

End Namespace
