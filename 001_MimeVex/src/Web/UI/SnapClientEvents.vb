' Extends the base client event set with three snap-related events. Each property reads and writes
' through the inherited GetValue and SetValue, using a key equal to its own name.
Imports System.ComponentModel
Imports System.Web.UI

Namespace Web.UI
<TypeConverter(GetType(ClientEventsConverter))> _
Public Class SnapClientEvents
	Inherits ClientEvents

	''' <summary>
	''' Inner-property persistence writes the event as a nested element of the control's markup.
	''' NotifyParentProperty makes designer edits to it mark the parent as changed.
	''' </summary>
	<PersistenceMode(PersistenceMode.InnerProperty), _
	NotifyParentProperty(True), _
	DefaultValue(CStr(Nothing))> _
	Public Property SnapCollapse() As ClientEvent
		Get
			Return GetValue("SnapCollapse")
		End Get
		Set(ByVal value As ClientEvent)
			SetValue("SnapCollapse", value)
		End Set
	End Property

	<PersistenceMode(PersistenceMode.InnerProperty), _
	NotifyParentProperty(True), _
	DefaultValue(CStr(Nothing))> _
	Public Property SnapDock() As ClientEvent
		Get
			Return GetValue("SnapDock")
		End Get
		Set(ByVal value As ClientEvent)
			SetValue("SnapDock", value)
		End Set
	End Property

	<NotifyParentProperty(True), _
	PersistenceMode(PersistenceMode.InnerProperty), _
	DefaultValue(CStr(Nothing))> _
	Public Property SnapExpand() As ClientEvent
		Get
			Return GetValue("SnapExpand")
		End Get
		Set(ByVal value As ClientEvent)
			SetValue("SnapExpand", value)
		End Set
	End Property

End Class
End Namespace
