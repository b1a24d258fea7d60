' Exposes the color picker's client-side hooks for load, initialization and color changes, each
' stored under its own name through the base GetValue and SetValue and persisted as an inner
' element of the control's markup; ClientEventsConverter handles conversion of the set.
Namespace Web.UI
#Region " ColorPickerClientEvents class "
    <System.ComponentModel.TypeConverter(GetType(ClientEventsConverter))> _
    Public Class ColorPickerClientEvents
        Inherits ClientEvents

#Region " Overridden ClientEvents Properties "
        ''' <summary>
        ''' Redeclares the inherited Load with Overloads so it can carry this class's attributes,
        ''' with an empty-string default rather than Nothing.
        ''' </summary>
        <System.ComponentModel.NotifyParentProperty(True), System.ComponentModel.DefaultValue(""), System.Web.UI.PersistenceMode(System.Web.UI.PersistenceMode.InnerProperty)> _
        Public Overloads Property Load() As ClientEvent
            Get
                Return GetValue("Load")
            End Get
            Set(ByVal Value As ClientEvent)
                SetValue("Load", Value)
            End Set
        End Property
#End Region

        <System.Web.UI.PersistenceMode(System.Web.UI.PersistenceMode.InnerProperty), System.ComponentModel.NotifyParentProperty(True), System.ComponentModel.DefaultValue("")> _
        Public Property BeforeColorChanged() As ClientEvent
            Get
                ' BeforeColorChanged and ColorChanged are kept under different keys, so each holds
                ' its own handler.
                Return GetValue("BeforeColorChanged")
            End Get
            Set(ByVal Value As ClientEvent)
                SetValue("BeforeColorChanged", Value)
            End Set
        End Property

        <System.Web.UI.PersistenceMode(System.Web.UI.PersistenceMode.InnerProperty), System.ComponentModel.DefaultValue(""), System.ComponentModel.NotifyParentProperty(True)> _
         Public Property ColorChanged() As ClientEvent
            Get
                Return GetValue("ColorChanged")
            End Get
            Set(ByVal Value As ClientEvent)
                SetValue("ColorChanged", Value)
            End Set
        End Property

        ''' <summary>
        ''' Init is stored under "Init", apart from "Load", so the two hooks keep separate handlers.
        ''' </summary>
        <System.Web.UI.PersistenceMode(System.Web.UI.PersistenceMode.InnerProperty), System.ComponentModel.NotifyParentProperty(True), System.ComponentModel.DefaultValue("")> _
         Public Property Init() As ClientEvent
            Get
                Return GetValue("Init")
            End Get
            Set(ByVal Value As ClientEvent)
                SetValue("Init", Value)
            End Set
        End Property
    End Class
#End Region
End Namespace
