' Holds a link URL and text in a lazily created StateBag and implements IStateManager so a parent
' can track, save and restore the link across postbacks. The bag is created on first access. If
' TrackViewState ran earlier, the remembered flag makes the new bag start tracking too.
' SaveViewState returns Nothing while no bag exists. SetDirty marks every stored key dirty so
' values set before tracking began are still saved.
Namespace Web.UI.RichHelpTipControl


    <System.ComponentModel.TypeConverter(GetType(MimeVex.Web.UI.RichHelpTipControl.LinkConverter))> _
    Public Class Link
        Implements System.Web.UI.IStateManager
#Region " Private Fields "
        ''' <summary>
        ''' Remembered separately so a bag created after TrackViewState still starts tracking.
        ''' </summary>
        Private _isTrackingViewState As Boolean = False
        Private _viewState As System.Web.UI.StateBag
#End Region

#Region " Constructor method "
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Values set here go into the bag before any tracking, so they are only saved after
        ''' SetDirty marks them.
        ''' </summary>
        Public Sub New(ByVal linkUrl As String, ByVal linkText As String)
            Me.LinkUrl = linkUrl
            Me.LinkText = linkText
        End Sub
#End Region

#Region " Public IStateManager "
        Public Sub LoadViewState(ByVal state As Object) Implements System.Web.UI.IStateManager.LoadViewState
            ' A Nothing state is ignored. Any other state forces the bag to be created before
            ' loading into it.
            If Not (state Is Nothing) Then
                CType(ViewState, System.Web.UI.IStateManager).LoadViewState(state)
            End If
        End Sub

        Public Function SaveViewState() As Object Implements System.Web.UI.IStateManager.SaveViewState
            ' Nothing when no property was ever read or written, since only then does the bag not
            ' exist.
            If _viewState IsNot Nothing Then
                Return CType(_viewState, System.Web.UI.IStateManager).SaveViewState()
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Marks each stored key dirty so SaveViewState includes it, for example values given to
        ''' the two-argument constructor.
        ''' </summary>
        Friend Sub SetDirty()
            If _viewState IsNot Nothing Then
                For Each key As String In _viewState.Keys
                    _viewState.SetItemDirty(key, True)
                Next
            End If
        End Sub

        Public Sub TrackViewState() Implements System.Web.UI.IStateManager.TrackViewState
            _isTrackingViewState = True
            If _viewState IsNot Nothing Then
                CType(_viewState, System.Web.UI.IStateManager).TrackViewState()
            End If
        End Sub

        <System.ComponentModel.Browsable(False), _
         System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property IsTrackingViewState() As Boolean Implements System.Web.UI.IStateManager.IsTrackingViewState
            Get
                Return _isTrackingViewState
            End Get
        End Property
#End Region

#Region " Public properties "
        <System.ComponentModel.Category("Appearance"), _
         System.ComponentModel.Description("Text of Link")> _
        Public Property LinkText() As String
            Get
                ' An unset key reads as Nothing and is returned as an empty string. Reading also
                ' creates the bag.
                Dim text As String = CStr(ViewState("LinkText"))
                If text IsNot Nothing Then Return text Else Return String.Empty
            End Get
            Set(ByVal Value As String)
                ViewState("LinkText") = Value
            End Set
        End Property

        <System.ComponentModel.Category("Behaviour"), _
        System.ComponentModel.Description("Url of Link")> _
        Public Property LinkUrl() As String
            Get
                Dim text As String = CStr(ViewState("LinkUrl"))
                If text IsNot Nothing Then Return text Else Return String.Empty
            End Get
            Set(ByVal Value As String)
                ViewState("LinkUrl") = Value
            End Set
        End Property
#End Region

#Region " Protected properties "
        Protected ReadOnly Property ViewState() As System.Web.UI.StateBag
            Get
                If _viewState Is Nothing Then
                    ' False makes key lookups case-sensitive, so "LinkText" and "linktext" are
                    ' different entries.
                    _viewState = New System.Web.UI.StateBag(False)
                    If _isTrackingViewState Then CType(_viewState, System.Web.UI.IStateManager).TrackViewState()
                End If
                Return _viewState
            End Get
        End Property
#End Region


    End Class


End Namespace
