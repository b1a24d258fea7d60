' Renders a list box inside a div whose overflow settings let the list scroll. Width, height and
' border settings are kept in view state under their own keys, and Render turns them into the
' div's inline style. OnInit registers client script embedded in the assembly once per page. It
' also queues a per-control startup call that passes the client ID to
' __ScrollableListBoxRefineHeightAndWidth, which that script is expected to define. In design mode
' the sizes are copied into the base control.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Drawing
Imports System.Text
Imports System.ComponentModel
Imports System.IO

Namespace Web.UI

    ''' <summary>
    ''' Represents a System.Web.UI.WebControls.ListBox which can be scrolled
    ''' </summary>
    <ToolboxBitmap(GetType(WebControl), "Ico.ScrollableListBox.bmp")> _
	Public Class ScrollableListBox
		Inherits ListBox

        Protected Overrides Sub OnInit(ByVal e As EventArgs)
            Dim cs As ClientScriptManager = Me.Page.ClientScript
            Dim startupType As Type = Me.GetType()

            ' The script is read from the assembly resource on every init. If the resource name
            ' does not match, the stream is Nothing and the StreamReader constructor throws.
            Using sr As StreamReader = New StreamReader(Me.GetType().Assembly.GetManifestResourceStream("MimeVex.Web.UI.Resource.ScrollableListBox." & "ScrollableListBox.js"))
                Dim script As String = sr.ReadToEnd
                ' The key is built from the type name, so several list boxes on one page share a
                ' single copy of the script block.
                If Not cs.IsClientScriptBlockRegistered(Me.GetType().ToString() & "_ScrollableListBox") Then
                    Me.Page.RegisterClientScriptBlock(Me.GetType().ToString() & "_ScrollableListBox", script)
                End If
            End Using

            'render onload script
            cs.RegisterStartupScript( _
                startupType, _
                "ScrollableListBoxStartup" & Me.UniqueID, _
                String.Format("__ScrollableListBoxRefineHeightAndWidth('{0}');", Me.ClientID), _
                True)

            ' By this point a startup call keyed by UniqueID has been queued, one per list box,
            ' and its True argument makes the page wrap it in script tags.
            MyBase.OnInit(e)
        End Sub

		Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
            ' Outside design mode both directions stay auto, so scroll bars appear only when the
            ' content overflows the div.
            Dim cx As String = "auto"
            Dim cy As String = "auto"

            If DesignMode Then
                ' Me.Width reads this class's view state entry, while the base property belongs to
                ' the inherited style, so the designer's rendering of the list itself also gets
                ' the size.
                MyBase.Width = Me.Width
                MyBase.Height = Me.Height

                ' In the designer, horizontal scrolling is always forced, and vertical scrolling
                ' only when a height is set.
                cx = "scroll"
                If Not Me.Height.IsEmpty Then
                    cy = "scroll"
                End If
            End If

			' With Width 200px and Height 100px outside design mode and a ClientID of ListBox1,
			' this writes <div style='overflow-x: auto;overflow-y: auto; width: 200px;height:
			' 100px;' id='ListBox1_div'>.
			writer.Write( _
				"<div style='overflow-x: {2};overflow-y: {3}; {0}' id='{1}'>", _
					Me.AddStyleAttributesToRender(), Me.ClientID & "_div", cx, cy)
			MyBase.Render(writer)
			' The div is closed after the base list markup, so the list is its only content.
			writer.Write("</div>")
		End Sub

        Public Overrides Property Width() As System.Web.UI.WebControls.Unit
            Get
                Dim local As Object = Me.ViewState("Width")
                ' An unset entry returns Unit.Empty, which AddStyleAttributesToRender skips.
                If local Is Nothing Then
                    Return Unit.Empty
                End If
                Return CType(local, Unit)
            End Get
            Set(ByVal Value As System.Web.UI.WebControls.Unit)
                ' Only negative amounts are rejected and zero is stored; Height and BorderWidth
                ' follow the same rule.
                If (Value.Value < 0) Then
                    Throw New ArgumentOutOfRangeException("value")
                End If
                Me.ViewState("Width") = Value
            End Set
        End Property

        Public Overrides Property Height() As System.Web.UI.WebControls.Unit
            Get
                Dim local As Object = Me.ViewState("Height")
                If local Is Nothing Then
                    Return Unit.Empty
                End If
                Return CType(local, Unit)
            End Get
            Set(ByVal Value As System.Web.UI.WebControls.Unit)
                If (Value.Value < 0) Then
                    Throw New ArgumentOutOfRangeException("value")
                End If
                Me.ViewState("Height") = Value
            End Set
        End Property

        <Category("Appearance"), Browsable(True), TypeConverter(GetType(WebColorConverter)), _
        DefaultValue(GetType(Color), ""), Description("Color of the border around the control")> _
         Public Overrides Property BorderColor() As Drawing.Color
			Get
                Dim local As Object = Me.ViewState("BorderColor")
                If local Is Nothing Then
                    Return Color.Empty
                End If
                Return CType(local, Color)
			End Get
			Set(ByVal Value As Drawing.Color)
                Me.ViewState("BorderColor") = Value
			End Set
		End Property

        <Category("Appearance"), Browsable(True), DefaultValue(BorderStyle.NotSet), Description("Style of the border around the control")> _
         Public Overrides Property BorderStyle() As System.Web.UI.WebControls.BorderStyle
            Get
                Dim local As Object = Me.ViewState("BorderStyle")
                If local Is Nothing Then
                    Return BorderStyle.NotSet
                End If
                Return CType(local, BorderStyle)
            End Get
            Set(ByVal Value As System.Web.UI.WebControls.BorderStyle)
                Me.ViewState("BorderStyle") = value
            End Set
        End Property


        <Category("Appearance"), Browsable(True), DefaultValue(GetType(Unit), ""), Description("Width of the border around the control")> _
         Public Overrides Property BorderWidth() As System.Web.UI.WebControls.Unit
            Get
                Dim local As Object = Me.ViewState("BorderWidth")
                If local Is Nothing Then
                    Return Unit.Empty
                End If
                Return CType(local, Unit)
            End Get
            Set(ByVal Value As System.Web.UI.WebControls.Unit)
                If (Value.Value < 0) Then
                    Throw New ArgumentOutOfRangeException("value")
                End If
                Me.ViewState("BorderWidth") = Value
            End Set
        End Property

        ''' <summary>
        ''' Adds style attributes to created html. NOTE: It is the responsibility of the
        ''' calling function to close the tag once style attributes have been rendered.
        ''' </summary>
        ''' <remarks>This same function is used when rendering this control in developer-mode. As long as
        ''' there is no dependency on an HtmlTextWriter, we can use this function for design-mode rendering as well</remarks>
        Private Function AddStyleAttributesToRender() As String
            ' Each set property appends one declaration, in the order width, height, border-color,
            ' border-width, border-style. Empty or NotSet values add nothing, so with nothing set
            ' the result is "". Units use the invariant culture, so a decimal point never becomes
            ' a comma.
            Dim builder As StringBuilder = New StringBuilder("", 16)

            If Not Me.Width.IsEmpty Then
                builder.Append( _
                    String.Format( _
                        "width: {0};", _
                        Me.Width.ToString(System.Globalization.CultureInfo.InvariantCulture)))
            End If

            If Not Me.Height.IsEmpty Then
                builder.Append( _
                    String.Format( _
                        "height: {0};", _
                        Me.Height.ToString(System.Globalization.CultureInfo.InvariantCulture)))
            End If

            ' ColorTranslator.ToHtml turns Color.FromArgb(255, 0, 0) into #FF0000.
            If Not Me.BorderColor.IsEmpty Then
                builder.Append( _
                    String.Format( _
                        "border-color: {0};", _
                        System.Drawing.ColorTranslator.ToHtml(Me.BorderColor)))
            End If

            If Not Me.BorderWidth.IsEmpty Then
                builder.Append( _
                    String.Format( _
                        "border-width: {0};", _
                        Me.BorderWidth.ToString(System.Globalization.CultureInfo.InvariantCulture)))
            End If

            ' The enum name is written as is, so BorderStyle.Dashed becomes border-style: Dashed;.
            If Me.BorderStyle <> BorderStyle.NotSet Then
                builder.Append( _
                    String.Format( _
                        "border-style: {0};", _
                        Me.BorderStyle.ToString()))
            End If

            Return builder.ToString()
        End Function

    End Class

End Namespace
