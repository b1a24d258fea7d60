' Emits the preview pane's CSS as an inline style element. It builds a body rule from the
' inherited font, colour and border settings of the web Style base, and a badWordHighlight class
' rule from a free-form CSS string. AddAttributesToRender calls GetStyleOfBody, which turns each
' Color into a hex code through colorToHTMLCode and intToHex. The constructor sets defaults, so a
' fresh instance already renders black text on white.
Option Strict On
Option Explicit On 

Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace RapidSpell
''' <summary>
''' Class to represent the preview pane's style
''' </summary>
Public Class PreviewPaneStyle
    Inherits Style

#Region "Public Properties"

    ''' <summary>
    ''' Holds raw CSS declarations that are written unchanged inside the .badWordHighlight rule.
    ''' </summary>
    <NotifyParentProperty(True), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), PersistenceMode(PersistenceMode.Attribute), Description("CSS style for the bad word highlight.")> _
    Public Property BadWordHighlightStyle() As String
        Get
            Return _badWordHighlightStyle
        End Get
        Set(ByVal Value As String)
            _badWordHighlightStyle = Value
        End Set
    End Property

#End Region

#Region "Public Methods"

    Public Sub AddAttributesToRender(ByVal writer As System.Web.UI.HtmlTextWriter)
        ' Writes a whole style element straight into the output rather than adding attributes to a
        ' tag.
        Dim styles As String = "<style>" & "body{" & GetStyleOfBody() & "}" & ".badWordHighlight{" & _badWordHighlightStyle & "}</style>"
        writer.Write(styles)
    End Sub

    Public Shared Function colorToHTMLCode(ByVal c As System.Drawing.Color) As String
        Dim preText As String = "#"
        ' Color.Red gives R=255, G=0, B=0, so the result is "#ff0000", always lowercase with two
        ' digits per channel.
        Return preText & intToHex(c.R) & intToHex(c.G) & intToHex(c.B)
    End Function

    Public Function GetStyleOfBody() As String
        Dim fontStyle As String = ""
        If Font.Bold Then
            fontStyle &= "font-weight: bold;"
        End If

        If Font.Italic Then
            fontStyle &= "font-style: italic;"
        End If

        If Font.Underline Then
            fontStyle &= "text-decoration: underline;"
        End If

        If Font.Strikeout Then
            ' When both flags are set, an underline declaration was already appended above, so
            ' this later declaration wins in CSS and both lines are shown.
            If Font.Underline Then
                fontStyle &= "text-decoration: underline line-through;"
            Else
                fontStyle &= "text-decoration: line-through;"
            End If
        End If

        Dim preFix As String = "font-family:" & Font.Name & "; font-size:" & Font.Size.ToString() & "; " & fontStyle
        ' The border shorthand is built from the width, the style enum's name and the hex colour.
        Return preFix & " background-color:" & colorToHTMLCode(BackColor) & "; color:" & colorToHTMLCode(ForeColor) & "; border: " & BorderWidth.ToString & " " & BorderStyle.ToString & " " & colorToHTMLCode(BorderColor) & " "
    End Function

#End Region

#Region "Private Methods"

    Private Shared Function intToHex(ByVal i As Integer) As String
        Dim s As String = Convert.ToString(i, 16)
        ' Pads single hex digits so each channel stays two characters wide, e.g. 10 becomes "a"
        ' and then "0a".
        If s.Length = 1 Then s = "0" & s
        Return s
    End Function

#End Region

#Region "Public Constructors"

    Public Sub New()
        Font.Name = "Sans-Serif, Arial, Helvetica"
        Font.Size = New FontUnit(10)
        ForeColor = System.Drawing.Color.Black
        BackColor = System.Drawing.Color.White
        Width = 318
        Height = 150
    End Sub

#End Region

#Region "Private Properties"

    ''' <summary>
    ''' Default highlight: a red underline on a light blue background.
    ''' </summary>
    Private _badWordHighlightStyle As String = "border-bottom: 1px solid red; background-color: #ddddff"

#End Region
End Class
End Namespace
