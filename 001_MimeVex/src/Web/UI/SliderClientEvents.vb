' Declares the four client-side events a slider exposes: Load, Init, BeforeValueChanged and
' ValueChanged. Each property reads and writes its ClientEvent through the base ClientEvents
' store, keyed by the event's name string. The attributes make each event persist as an inner
' property of the markup and tell the designer to refresh the parent when it changes.
Imports System.ComponentModel

Namespace Web.UI

''' <summary>
''' Designers and the property grid use ClientEventsConverter whenever they convert this object.
''' </summary>
<TypeConverter(GetType(ClientEventsConverter))> _
Public Class SliderClientEvents
    Inherits ClientEvents


#Region "Events"
    ''' <summary>
    ''' The getter and setter must use the same key string. If they differ, the value is written
    ''' under one entry and read from another.
    ''' </summary>
    <System.ComponentModel.DefaultValue(""), System.ComponentModel.NotifyParentProperty(True), System.Web.UI.PersistenceMode(System.Web.UI.PersistenceMode.InnerProperty)> Public Overloads Property Load() As ClientEvent
        Get
            ' The MyBase qualifier makes no difference here, because this class does not override
            ' GetValue or SetValue.
            Return MyBase.GetValue("Load")
        End Get
        Set(ByVal Value As ClientEvent)
            MyBase.SetValue("Load", Value)
        End Set
    End Property

    <System.ComponentModel.DefaultValue(""), System.Web.UI.PersistenceMode(System.Web.UI.PersistenceMode.InnerProperty), System.ComponentModel.NotifyParentProperty(True)> _
    Public Overloads Property Init() As ClientEvent
        Get
            Return GetValue("Init")
        End Get
        Set(ByVal Value As ClientEvent)
            SetValue("Init", Value)
        End Set
    End Property

    <System.ComponentModel.DefaultValue(""), System.Web.UI.PersistenceMode(System.Web.UI.PersistenceMode.InnerProperty), System.ComponentModel.NotifyParentProperty(True)> _
    Public Overloads Property BeforeValueChanged() As ClientEvent
        Get
            Return GetValue("BeforeValueChanged")
        End Get
        Set(ByVal Value As ClientEvent)
            SetValue("BeforeValueChanged", Value)
        End Set
    End Property

    <System.ComponentModel.DefaultValue(""), System.Web.UI.PersistenceMode(System.Web.UI.PersistenceMode.InnerProperty), System.ComponentModel.NotifyParentProperty(True)> _
    Public Overloads Property ValueChanged() As ClientEvent
        Get
            Return GetValue("ValueChanged")
        End Get
        Set(ByVal Value As ClientEvent)
            SetValue("ValueChanged", Value)
        End Set
    End Property
#End Region

End Class
End Namespace
