Imports System.Drawing
Imports System.Windows.Forms

Namespace Web.UI.MediaObjects

    ''' <summary>
    ''' The dialog behind the WebPlayer designer's Edit verb: one field for each player setting.
    ''' </summary>
    Friend Class WebPlayerDesigner

        Public Sub New()
            ' InitializeComponent has to run before the loops below, because it creates the three
            ' list controls that they fill.
            MyBase.New()
            InitializeComponent()
            ' Each list holds the boxed enum values themselves, in the order Enum.GetValues
            ' returns them (sorted by underlying value), so the PlayerType, PlayerVersion and
            ' DisplayTextMode getters can cast SelectedItem straight back to the enum type.
            For Each v As Object In [Enum].GetValues(GetType(WebPlayer.TypeOfPlayer)) : PlayerTypeList.Items.Add(v) : Next
            For Each v As Object In [Enum].GetValues(GetType(WebPlayer.VersionOfAutoPlayer)) : PlayerVersionList.Items.Add(v) : Next
            For Each v As Object In [Enum].GetValues(GetType(WebPlayer.DisplayTextModeEnum)) : DisplayTextModeList.Items.Add(v) : Next
        End Sub

        ''' <summary>
        ''' Opens a ColorDialog set to the current colour. Only an OK result writes the choice back
        ''' through BackgroundColor, and the Using block disposes the dialog whichever button closed
        ''' it.
        ''' </summary>
        Private Sub ColorBtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ColorBtn.Click
            Using dlg As New ColorDialog()
                dlg.Color = BackgroundColor
                If dlg.ShowDialog(Me) = DialogResult.OK Then BackgroundColor = dlg.Color
            End Using
        End Sub

        Public Property PlayerType() As WebPlayer.TypeOfPlayer
            Get
                ' With nothing selected, SelectedItem is Nothing, and CType of Nothing to an enum
                ' type gives the member whose underlying value is 0 rather than an error.
                Return CType(PlayerTypeList.SelectedItem, WebPlayer.TypeOfPlayer)
            End Get
            Set(ByVal value As WebPlayer.TypeOfPlayer)
                PlayerTypeList.SelectedItem = value
            End Set
        End Property

        Public Property PlayerVersion() As WebPlayer.VersionOfAutoPlayer
            Get
                Return CType(PlayerVersionList.SelectedItem, WebPlayer.VersionOfAutoPlayer)
            End Get
            Set(ByVal value As WebPlayer.VersionOfAutoPlayer)
                PlayerVersionList.SelectedItem = value
            End Set
        End Property

        Public Property DisplayTextMode() As WebPlayer.DisplayTextModeEnum
            Get
                Return CType(DisplayTextModeList.SelectedItem, WebPlayer.DisplayTextModeEnum)
            End Get
            Set(ByVal value As WebPlayer.DisplayTextModeEnum)
                DisplayTextModeList.SelectedItem = value
            End Set
        End Property

        Public Property MediaUrl() As String
            Get
                Return MediaUrlText.Text
            End Get
            Set(ByVal value As String)
                MediaUrlText.Text = value
            End Set
        End Property

        Public Property DisplayText() As String
            Get
                Return DisplayTextText.Text
            End Get
            Set(ByVal value As String)
                DisplayTextText.Text = value
            End Set
        End Property

        Public Property PlayerSize() As Size
            Get
                ' Width and height come from two separate number boxes. CInt rounds any fraction
                ' to the nearest whole number, with halves going to the even one, so 10.5 gives 10
                ' and 11.5 gives 12.
                Return New Size(CInt(WidthBox.Value), CInt(HeightBox.Value))
            End Get
            Set(ByVal value As Size)
                WidthBox.Value = value.Width
                HeightBox.Value = value.Height
            End Set
        End Property

        Public Property BackgroundColor() As Color
            Get
                ' The colour is not kept in a field. The swatch panel's BackColor is both what the
                ' user sees and the stored value, so changing the panel changes this property.
                Return ColorPanel.BackColor
            End Get
            Set(ByVal value As Color)
                ColorPanel.BackColor = value
            End Set
        End Property

        Public Property Volume() As Integer
            Get
                Return VolumeBar.Value
            End Get
            Set(ByVal value As Integer)
                ' Values outside 0..100 are clamped before they reach the bar, so 150 is stored as
                ' 100 and -5 as 0. The getter returns whatever the bar holds.
                VolumeBar.Value = Math.Min(Math.Max(value, 0), 100)
            End Set
        End Property

        Public Property AutoStart() As Boolean
            Get
                ' This and the other Boolean properties below read and write a check box's Checked
                ' state directly, so the dialog's controls are the only storage for these
                ' settings.
                Return AutoStartCheck.Checked
            End Get
            Set(ByVal value As Boolean)
                AutoStartCheck.Checked = value
            End Set
        End Property

        Public Property WillLoop() As Boolean
            Get
                Return WillLoopCheck.Checked
            End Get
            Set(ByVal value As Boolean)
                WillLoopCheck.Checked = value
            End Set
        End Property

        Public Property HasLogo() As Boolean
            Get
                Return HasLogoCheck.Checked
            End Get
            Set(ByVal value As Boolean)
                HasLogoCheck.Checked = value
            End Set
        End Property

        Public Property StretchToFit() As Boolean
            Get
                Return StretchToFitCheck.Checked
            End Get
            Set(ByVal value As Boolean)
                StretchToFitCheck.Checked = value
            End Set
        End Property

        Public Property HasMenu() As Boolean
            Get
                Return HasMenuCheck.Checked
            End Get
            Set(ByVal value As Boolean)
                HasMenuCheck.Checked = value
            End Set
        End Property

        Public Property ShowControls() As Boolean
            Get
                Return ShowControlsCheck.Checked
            End Get
            Set(ByVal value As Boolean)
                ShowControlsCheck.Checked = value
            End Set
        End Property

        Public Property ShowDisplayScreen() As Boolean
            Get
                Return ShowDisplayScreenCheck.Checked
            End Get
            Set(ByVal value As Boolean)
                ShowDisplayScreenCheck.Checked = value
            End Set
        End Property
    End Class
End Namespace
