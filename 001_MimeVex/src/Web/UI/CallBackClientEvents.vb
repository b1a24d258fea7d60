' Exposes four client-side event hooks for a callback-driven control, storing each as a named
' ClientEvent through the base GetValue and SetValue. The attributes let a page persist each hook
' as an inner element and notify the owning control when one changes, while ClientEventsConverter
' handles conversion of the whole set.
Namespace Web.UI
#Region " CallBackClientEvents class "
    <System.ComponentModel.TypeConverter(GetType(ClientEventsConverter))> _
    Public Class CallBackClientEvents
        Inherits ClientEvents

#Region " Properties "
        <System.ComponentModel.NotifyParentProperty(True), System.ComponentModel.DefaultValue(CType(Nothing, String)), System.Web.UI.PersistenceMode(System.Web.UI.PersistenceMode.InnerProperty)> _
        Public Property BeforeCallback() As ClientEvent
            Get
                ' Getter and setter share the key "BeforeCallback", so both strings must change
                ' together or reads miss the stored value.
                Return GetValue("BeforeCallback")
            End Get
            Set(ByVal Value As ClientEvent)
                SetValue("BeforeCallback", Value)
            End Set
        End Property

        ''' <summary>
        ''' DefaultValue Nothing means the designer persists this hook only when one has been
        ''' assigned.
        ''' </summary>
        <System.Web.UI.PersistenceMode(System.Web.UI.PersistenceMode.InnerProperty), System.ComponentModel.DefaultValue(CType(Nothing, String)), System.ComponentModel.NotifyParentProperty(True)> _
         Public Property CallbackComplete() As ClientEvent
            Get
                Return GetValue("CallbackComplete")
            End Get
            Set(ByVal Value As ClientEvent)
                SetValue("CallbackComplete", Value)
            End Set
        End Property

        <System.Web.UI.PersistenceMode(System.Web.UI.PersistenceMode.InnerProperty), System.ComponentModel.DefaultValue(CType(Nothing, String)), System.ComponentModel.NotifyParentProperty(True)> _
         Public Property CallbackError() As ClientEvent
            Get
                Return GetValue("CallbackError")
            End Get
            Set(ByVal Value As ClientEvent)
                SetValue("CallbackError", Value)
            End Set
        End Property

        ''' <summary>
        ''' Overloads redeclares the inherited Load here with this class's attributes, and the value
        ''' is kept under the "Load" key.
        ''' </summary>
        <System.Web.UI.PersistenceMode(System.Web.UI.PersistenceMode.InnerProperty), System.ComponentModel.NotifyParentProperty(True), System.ComponentModel.DefaultValue(CType(Nothing, String))> _
        Public Overloads Property Load() As ClientEvent
            Get
                Return GetValue("Load")
            End Get
            Set(ByVal Value As ClientEvent)
                SetValue("Load", Value)
            End Set
        End Property
#End Region

    End Class
#End Region

End Namespace
