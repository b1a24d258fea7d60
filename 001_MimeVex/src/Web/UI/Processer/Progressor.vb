' Provides the shared base for a server-side progress bar control. It holds appearance and
' behaviour settings with validated setters, plus the alternate-image script used for unsupported
' browsers. Subclasses supply the progress mechanics through AdvanceTo, End, Reset and Start; the
' convenience overloads here only fill in defaults and delegate to them. The constructor sets each
' setting to its default and then loads the script text from the assembly's resources, so
' script_alt_image is ready before writeAltImageScript runs. encodeDirection and encodeLayout
' reduce the enums to booleans for output by subclasses.
Imports MimeVex.Web.UI.Processer
Imports System.ComponentModel
Imports System.Web.UI

Namespace Web.UI.Processer
	Partial Public MustInherit Class Progressor
		Inherits ServerControl

		Private Const DEFAULT_ALT_IMAGE_URL As String = ""
		Private Const DEFAULT_BORDER_WIDTH As Integer = 1
		Private Const DEFAULT_DIRECTION As Direction = Direction.LeftToRight
		Private Const DEFAULT_HEIGHT As Integer = 20
		Private Const DEFAULT_LAYOUT As Layout = Layout.Horizontal
		Private Const DEFAULT_MAX_PROGRESS As Integer = 100
		Protected Const DEFAULT_PERCENT_DESIGNER As Single = 0.25F
		Private Const DEFAULT_REVOLVE As Boolean = False
		Private Const DEFAULT_START_INCREMENT As Integer = 1
		Private Const DEFAULT_START_INTERVAL As Integer = 1000
		Private Const DEFAULT_WIDTH As Integer = 202
		''' <summary>
		''' Resource key whose string holds the alternate-image script, with an ${altimgurl}
		''' placeholder that writeAltImageScript fills in.
		''' </summary>
		Private Const KEY_SCRIPT_ALT_IMAGE As String = "wp_alt_image"
		Private Const RESOURCE_NAME As String = "Progressor"

		Private m_altImageUrl As String
		Private m_bgColor As System.Drawing.Color
		Private m_borderColor As System.Drawing.Color
		Private m_borderWidth As Integer
		''' <summary>
		''' Color values cannot be Const in VB, so these defaults are ReadOnly instance fields,
		''' initialised before the constructor body runs.
		''' </summary>
		Private ReadOnly DEFAULT_BG_COLOR As System.Drawing.Color = System.Drawing.Color.LightGray
		Private ReadOnly DEFAULT_BORDER_COLOR As System.Drawing.Color = System.Drawing.Color.Black
		Private m_direction As Direction
		Private m_height As Integer
		Private m_layout As Layout
		Private m_maxProgress As Integer
		''' <summary>
		''' Protected so subclasses can write it; the public Progress property only reads it.
		''' </summary>
		Protected m_progress As Integer
		Private m_revolve As Boolean
		Protected script_alt_image As String
		Private m_width As Integer

		Protected Sub New()
			Me.m_width = DEFAULT_WIDTH
			Me.m_height = DEFAULT_HEIGHT
			Me.m_borderWidth = DEFAULT_BORDER_WIDTH
			Me.m_layout = DEFAULT_LAYOUT
			Me.m_direction = DEFAULT_DIRECTION
			Me.m_bgColor = DEFAULT_BG_COLOR
			Me.m_borderColor = DEFAULT_BORDER_COLOR
			Me.m_altImageUrl = DEFAULT_ALT_IMAGE_URL
			Me.m_revolve = DEFAULT_REVOLVE
			Me.m_maxProgress = DEFAULT_MAX_PROGRESS

			' Progress starts at zero regardless of MaxProgress.
			Me.m_progress = 0

			' Runs last, after the defaults are set; a resource failure is recorded in initError
			' rather than thrown out of the constructor.
			Me.loadScript()
		End Sub

		Public MustOverride Sub AdvanceTo(ByVal progress As Integer)
		Public MustOverride Sub [End](ByVal hide As Boolean)
		Public MustOverride Sub [End](ByVal forwardURL As String)
		Public MustOverride Sub Reset()
		Public MustOverride Sub Start(ByVal interval As Integer, ByVal increment As Integer)

		Public Overridable Sub Advance()
			Me.Advance(1)
		End Sub
		Public Overridable Sub Advance(ByVal increment As Integer)
			' Relative step: with m_progress at 10, Advance(5) calls AdvanceTo(15). This method
			' does no clamping against MaxProgress and no wrapping for Revolve; that is up to the
			' subclass's AdvanceTo.
			Me.AdvanceTo(Me.m_progress + increment)
		End Sub
		Protected Function encodeDirection(ByVal direction As Direction) As String
			' True for LeftToRight and ButtomUp, false for any other Direction value.
			Return encodeBool(direction = Processer.Direction.LeftToRight OrElse direction = Processer.Direction.ButtomUp)
		End Function
		Protected Function encodeLayout(ByVal layout As Layout) As String
			' True only for Horizontal.
			Return encodeBool(Processer.Layout.Horizontal = layout)
		End Function
		Public Overridable Sub [End]()
			' The parameterless End passes True for the hide argument.
			Me.End(True)
		End Sub
		Private Sub loadScript()
			Try
				' The resource base name comes from this class's namespace, so a subclass declared
				' in another namespace uses the same resource. If the lookup throws,
				' script_alt_image stays Nothing and the message is appended to initError.
				Me.script_alt_image = New System.Resources.ResourceManager(GetType(Progressor).Namespace & "." & RESOURCE_NAME, System.Reflection.Assembly.GetExecutingAssembly).GetString(KEY_SCRIPT_ALT_IMAGE)
			Catch ex As Exception
				Me.initError &= ex.Message
			End Try
		End Sub
		Public Overridable Sub Start()
			' The parameterless Start uses interval 1000 and increment 1.
			Me.Start(DEFAULT_START_INTERVAL, DEFAULT_START_INCREMENT)
		End Sub
		Protected Sub writeAltImageScript(ByVal writer As HtmlTextWriter)
			' Writes nothing when the alternate URL is Nothing or empty, so with the default empty
			' URL no script is emitted. Otherwise every ${altimgurl} occurrence is replaced with
			' the URL exactly as given.
			If Me.m_altImageUrl IsNot Nothing AndAlso Me.m_altImageUrl.Length > 0 Then
				writer.Write(Me.script_alt_image.Replace("${altimgurl}", Me.m_altImageUrl))
			End If
		End Sub

		<Description("Url for an alternate image to use when an unsuppported browser is detected."), DefaultValue(DEFAULT_ALT_IMAGE_URL), Editor(GetType(System.Web.UI.Design.ImageUrlEditor), GetType(System.Drawing.Design.UITypeEditor)), Bindable(True), Category("Appearance")> _
		Public Overridable Property AltImageUrl() As String
			Get
				Return Me.m_altImageUrl
			End Get
			Set(ByVal value As String)
				Me.m_altImageUrl = value
			End Set
		End Property
		<Description("Progressor background color."), DefaultValue(GetType(System.Drawing.Color), ""), TypeConverter(GetType(System.Web.UI.WebControls.WebColorConverter)), Category("Appearance"), Bindable(True)> _
		Public Overridable Property BgColor() As System.Drawing.Color
			Get
				Return Me.m_bgColor
			End Get
			Set(ByVal value As System.Drawing.Color)
				Me.m_bgColor = value
			End Set
		End Property
		<Description("Progressor border color."), DefaultValue(GetType(System.Drawing.Color), ""), TypeConverter(GetType(System.Web.UI.WebControls.WebColorConverter)), Category("Appearance"), Bindable(True)> _
		Public Overridable Property BorderColor() As System.Drawing.Color
			Get
				Return Me.m_borderColor
			End Get
			Set(ByVal value As System.Drawing.Color)
				Me.m_borderColor = value
			End Set
		End Property
		<Description("Progressor border width."), DefaultValue(DEFAULT_BORDER_WIDTH), TypeConverter(GetType(PixelConverter)), Category("Layout"), Bindable(True)> _
		Public Overridable Property BorderWidth() As Integer
			Get
				Return Me.m_borderWidth
			End Get
			Set(ByVal value As Integer)
				' Zero is accepted and only negative values throw; Height and Width apply the same
				' rule.
				If value < 0 Then Throw New ArgumentOutOfRangeException
				Me.m_borderWidth = value
			End Set
		End Property
		<Description("Progressing direction."), DefaultValue(DEFAULT_DIRECTION), Category("Layout"), Bindable(True)> _
		Public Overridable Property Direction() As Direction
			Get
				Return Me.m_direction
			End Get
			Set(ByVal value As Direction)
				Me.m_direction = value
			End Set
		End Property
		<Description("Progressor height."), DefaultValue(DEFAULT_HEIGHT), TypeConverter(GetType(PixelConverter)), Category("Layout"), Bindable(True)> _
		Public Overridable Property Height() As Integer
			Get
				Return Me.m_height
			End Get
			Set(ByVal value As Integer)
				If value < 0 Then Throw New ArgumentOutOfRangeException
				Me.m_height = value
			End Set
		End Property
		<Description("Progressor layout."), DefaultValue(DEFAULT_LAYOUT), Category("Layout"), Bindable(True)> _
		Public Overridable Property Layout() As Layout
			Get
				Return Me.m_layout
			End Get
			Set(ByVal value As Layout)
				Me.m_layout = value
			End Set
		End Property
		<Description("Maximum progress."), DefaultValue(DEFAULT_MAX_PROGRESS), Category("Behavior"), Bindable(True)> _
		Public Overridable Property MaxProgress() As Integer
			Get
				Return Me.m_maxProgress
			End Get
			Set(ByVal value As Integer)
				' Must be at least 1; unlike the size setters, zero also throws.
				If value <= 0 Then Throw New ArgumentOutOfRangeException
				Me.m_maxProgress = value
			End Set
		End Property
		''' <summary>
		''' Hidden from the property grid and from designer serialization; the value is read-only
		''' here and changes only through subclasses.
		''' </summary>
		<Description("Current progress."), Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Bindable(False), Category("Behavior")> _
		Public Overridable ReadOnly Property Progress() As Integer
			Get
				Return Me.m_progress
			End Get
		End Property
		<Description("If progressor will revolve after reaching maximum progress."), DefaultValue(DEFAULT_REVOLVE), Category("Behavior"), Bindable(True)> _
		Public Overridable Property Revolve() As Boolean
			Get
				Return Me.m_revolve
			End Get
			Set(ByVal value As Boolean)
				Me.m_revolve = value
			End Set
		End Property
		<Description("Progressor width."), DefaultValue(DEFAULT_WIDTH), TypeConverter(GetType(PixelConverter)), Category("Layout"), Bindable(True)> _
		Public Overridable Property Width() As Integer
			Get
				Return Me.m_width
			End Get
			Set(ByVal value As Integer)
				If value < 0 Then Throw New ArgumentOutOfRangeException
				Me.m_width = value
			End Set
		End Property
	End Class
End Namespace
