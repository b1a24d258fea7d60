Imports System
Imports System.ComponentModel
Imports System.Drawing
Imports System.IO
Imports System.Text
Imports System.Resources
Imports System.Reflection
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Web.UI.Processer
	''' <summary>
	''' Label with customizable text.
	''' </summary>
	<Description("Label with customizable text."), DefaultProperty("Text"), ToolboxData("<{0}:Label runat=server></{0}:Label>"), ToolboxBitmap(GetType(WebControl), "Ico.Label.bmp")> _
Partial Public Class Label
		Inherits ServerControl

	    Private Const RESOURCE_NAME As String = "Label"
		Private Const KEY_WL_CREATE_DESIGNER As String = "label_create_designer"
		Private Const KEY_WL_CREATE_NS4 As String = "label_create_ns4"
		Private Const KEY_WL_CREATE As String = "label_create"
		Private Const KEY_WL_UPDATE As String = "label_update"
		Private Const KEY_WL_LIB_NS4 As String = "label_lib_ns4"
		Private Const KEY_WL_LIB As String = "label_lib"
		Private Const DEFAULT_TEXT_STYLE as String = "font-family: Serif,Arial,Sans-Serif; font-weight:bold; font-size:14px; line-height:16px;"
		Private ReadOnly DEFAULT_TEXT_COLOR As Color = Color.Black

		Private _associatedProgressorID As String
		Protected script_wl_create_designer As String
		Protected script_wl_create_ns4 As String
		Protected script_wl_create As String
		Protected script_wl_update As String
		Protected script_wl_lib_ns4 As String
		Protected script_wl_lib As String

		Private _textStyle As String = DEFAULT_TEXT_STYLE
		Private _textColor As Color = DEFAULT_TEXT_COLOR

		''' <summary>
		''' Loads the label scripts.
		''' </summary>
		Public sub New()
			Me.loadScript
		End sub

		Private Sub loadScript()
			Try
				' The resource base name comes from this class's namespace. A subclass
				' declared in another namespace therefore uses the same resource set.
				Dim resourceMan As New ResourceManager(GetType(Label).Namespace & "." & RESOURCE_NAME, Assembly.GetExecutingAssembly)
				
				Me.script_wl_create_designer = resourceMan.GetString(KEY_WL_CREATE_DESIGNER)

				Me.script_wl_create = resourceMan.GetString(KEY_WL_CREATE)

				Me.script_wl_create_ns4 = resourceMan.GetString(KEY_WL_CREATE_NS4)

				Me.script_wl_lib = resourceMan.GetString(KEY_WL_LIB)

				Me.script_wl_lib_ns4 = resourceMan.GetString(KEY_WL_LIB_NS4)

				Me.script_wl_update = resourceMan.GetString(KEY_WL_UPDATE)
			Catch exp As Exception
				' Load failures are collected rather than thrown, so construction always succeeds.
				' Render then writes this text in place of the label.
				Me.initError &= exp.Message
			End Try
		End Sub

		''' <summary>
		''' Render function. Feed begin script content into rendering stream.
		''' </summary>
		''' <param name="writer"></param>
		Protected Overrides Sub Render(writer As HtmlTextWriter)
			Dim s As String
			If Not ( Me.initError.Length > 0) Then
				' The client element id is the associated progressor ID when non-empty, otherwise
				' ClientID. Update uses the same rule, and the two must stay in step or updates
				' target the wrong element.
				If Me._associatedProgressorID Is Nothing OrElse Me._associatedProgressorID.Length = 0 Then
					s = Me.ClientID
				Else
					s = Me._associatedProgressorID
				End If
				' The designer path only writes a preview and never sets hasCreated.
				If Me.isInDesigner Then
					Dim sb As New StringBuilder(Me.script_wl_create_designer)
					sb.Replace("${id}", s)
					sb.Replace("${textstyle}",Me._textStyle)
					sb.Replace("${textcolor}",encodeColor(Me._textColor))
					sb.Replace("${text}",If(Me._associatedProgressorID Is Nothing OrElse Me._associatedProgressorID.Length = 0,"Label '" & ID & "' has no associated progressor.",  "Label '" & ID & "' is associated with progressor: " & _associatedProgressorID))
					
					writer.Write(sb.ToString)
					writer.Flush
				ElseIf Not ( Me.isAncient ) AndAlso Not ( Me.hasCreated ) Then
					Dim sb, sb_lib As StringBuilder
					if Me.isNS4 Then
						sb = New StringBuilder(Me.script_wl_create_ns4)
						sb_lib = New StringBuilder(Me.script_wl_lib_ns4)
					Else
						sb = New StringBuilder(Me.script_wl_create)
						sb_lib = New StringBuilder(Me.script_wl_lib)
					End If
					
					sb.Replace("${id}", s)
					
					sb_lib.Replace("${id}", s)
					sb_lib.Replace("${textstyle}",If(Me._textStyle Is Nothing,"", Me._textStyle))
					sb_lib.Replace("${textcolor}",encodeColor(Me._textColor))
					
					' Unbuffered output sends the create script, and every later Update, to the
					' browser while the long task still runs. With buffering on, all text would
					' arrive at the end.
					' The page's buffered markup goes out first: Mono sends unbuffered writes ahead of it.
					HttpContext.Current.Response.Flush()
					HttpContext.Current.Response.Buffer = false
					
					writer.Write(sb.ToString)
					
					Me.writeScript(writer, sb_lib.ToString)
					
					writer.Flush
					' This is set only after the scripts are written, so Update ignores calls made
					' before the client element exists.
					Me.hasCreated = true
				End If
			Else
				writer.Write(Me.initError)
				writer.Flush
			End If
		End Sub

        ''' <summary>
        ''' Update label text presenting to client.
        ''' </summary>
        ''' <param name="text">Label text to update.</param>
        Public Overridable Sub Update(text As String)
            ' Calls before Render has created the label are dropped silently.
            If Me.hasCreated Then
                Dim s As String
                If Me._associatedProgressorID Is Nothing OrElse Me._associatedProgressorID.Length = 0 Then
                    s = Me.ClientID
                Else
                    s = Me._associatedProgressorID
                End If
                Dim sb As New StringBuilder(Me.script_wl_update)
                sb.Replace("${id}", s)
                sb.Replace("${text}", encodeJs(text))
                ' Write failures are swallowed, including a missing HttpContext, so a long task
                ' calling Update keeps going.
                Try
                    HttpContext.Current.Response.Buffer = False
                    Dim writer As New HtmlTextWriter(HttpContext.Current.Response.Output)
                    Me.writeScript(writer, sb.ToString)
                    writer.Flush
                Catch
                End Try
            End If
        End Sub

        ''' <summary>
		''' Get or set the associated progressor ID.
		''' </summary>
		<Category("Data"), Bindable(True), Description("ID of the associated progressor."), defaultValue("")> _
Public Overridable Property AssociatedProgressorID() As String
			Get
				Return Me._associatedProgressorID
			End Get
			Set(ByVal Value As String)
				Me._associatedProgressorID = Value
			End Set
		End Property

		''' <summary>
		''' Get or set the text color.
		''' </summary>
		<Category("Appearance"), Bindable(True), Description("Text color."), TypeConverter(GetType(WebColorConverter)), DefaultValue(GetType(Color), "")> _
Public Overridable Property TextColor() As Color
			Get
				Return Me._textColor
			End Get
			Set(ByVal Value As Color)
				Me._textColor = Value
			End Set
		End Property

		''' <summary>
		''' Get or set the text style.
		''' </summary>
		<Category("Appearance"), Bindable(True), Description("Inline text style."), DefaultValue(DEFAULT_TEXT_STYLE)> _
		Public Overridable Property TextStyle() As String
			Get
				Return Me._textStyle
			End Get
			Set(ByVal Value As String)
				Me._textStyle = Value
			End Set
		End Property
	End Class
End Namespace
