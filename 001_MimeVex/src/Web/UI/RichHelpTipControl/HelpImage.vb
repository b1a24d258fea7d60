' Holds an image URL and alternate text for a help tip in a StateBag that is created only when
' first needed. It implements IStateManager so an owning control can persist both values across
' postbacks. ViewState creates the bag on first access and starts its tracking if TrackViewState
' has already run, so values set before tracking stay out of the saved state. SetDirty forces
' every stored value to be saved.
Imports System.ComponentModel
Imports System.Resources
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Web.UI.RichHelpTipControl
    <TypeConverter(GetType(HelpImageConverter))> _
    Public Class HelpImage
        Implements IStateManager

#Region "Private Variables"
        ''' <summary>
        ''' Set by TrackViewState and checked when the bag is created later, so a late bag still
        ''' begins tracking.
        ''' </summary>
        Private _isTrackingViewState As Boolean

        ''' <summary>
        ''' Stays Nothing until a property is read or set or state is loaded.
        ''' </summary>
        Private _viewState As StateBag
#End Region

        Public Sub New()

        End Sub

        Public Sub New(ByVal imageUrl As String, ByVal alternate As String)
            Me.ImageUrl = imageUrl
            Me.Alternate = alternate
        End Sub

#Region "StateManagement"

        ''' <summary>
        ''' Goes through ViewState so the bag is created if needed; a Nothing state leaves the bag
        ''' untouched.
        ''' </summary>
        Public Sub LoadViewState(ByVal state As Object) Implements IStateManager.LoadViewState
            If state IsNot Nothing Then
                DirectCast(ViewState, IStateManager).LoadViewState(state)
            End If
        End Sub

        ''' <summary>
        ''' Returns Nothing when no bag exists, so an untouched image contributes no saved state.
        ''' </summary>
        Public Function SaveViewState() As Object Implements IStateManager.SaveViewState
            If _viewState IsNot Nothing Then
                Return DirectCast(_viewState, IStateManager).SaveViewState()
            End If
            Return Nothing
        End Function


        ''' <summary>
        ''' Marks each stored key dirty so the next SaveViewState includes all values, even those
        ''' set before tracking began.
        ''' </summary>
        Friend Sub SetDirty()
            If _viewState IsNot Nothing Then
                For Each key As String In _viewState.Keys
                    _viewState.SetItemDirty(key, True)
                Next
            End If
        End Sub

        Public Sub TrackViewState() Implements IStateManager.TrackViewState
            _isTrackingViewState = True
            If _viewState IsNot Nothing Then
                DirectCast(_viewState, IStateManager).TrackViewState()
            End If
        End Sub

#End Region

#Region "Properties"

        <Description("Alternative Text for Image"), Category("Appearance")> _
        Public Property Alternate() As String
            Get
                ' An unset key yields Nothing, which the getter turns into an empty string;
                ' ImageUrl follows the same rule.
                Dim state As String = DirectCast(ViewState("Alternate"), String)
                If state IsNot Nothing Then
                    Return state
                End If
                Return String.Empty
            End Get
            Set(ByVal value As String)
                ViewState("Alternate") = value
            End Set
        End Property

        <Category("Behaviour"), Description("Url of Image")> _
        Public Property ImageUrl() As String
            Get
                Dim state As String = DirectCast(ViewState("ImageUrl"), String)
                If state IsNot Nothing Then
                    Return state
                End If
                Return String.Empty
            End Get
            Set(ByVal value As String)
                ViewState("ImageUrl") = value
            End Set
        End Property

        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property IsTrackingViewState() As Boolean Implements IStateManager.IsTrackingViewState
            Get
                Return _isTrackingViewState
            End Get
        End Property


        Protected ReadOnly Property ViewState() As StateBag
            Get
                If _viewState Is Nothing Then
                    ' False makes the bag's keys case-sensitive.
                    _viewState = New StateBag(False)
                    ' This catches up on tracking if TrackViewState ran before the bag existed;
                    ' without it, later changes would not be marked dirty or saved.
                    If _isTrackingViewState Then
                        DirectCast(_viewState, IStateManager).TrackViewState()
                    End If
                End If
                Return _viewState
            End Get
        End Property
#End Region

    End Class

End Namespace
