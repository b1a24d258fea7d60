' Exposes a dialog's client-side event hooks for show, close, focus, drag and drop as inner
' properties the designer persists. Each one is stored and fetched through the inherited GetValue
' and SetValue under a key equal to its own name. The TypeConverter attribute lets the designer
' handle the whole set through ClientEventsConverter.
Imports System.ComponentModel
Imports System.Web.UI

Namespace Web.UI
	<System.ComponentModel.TypeConverter(GetType(ClientEventsConverter))> Public Class DialogClientEvents
		Inherits ClientEvents

		Public Sub New()

		End Sub

		''' <summary>
		''' The getter and setter of each property must use the same key string, or a value that is
		''' set is never read back.
		''' </summary>
		<NotifyParentProperty(True), DefaultValue(CType(Nothing, String)), PersistenceMode(PersistenceMode.InnerProperty)> Public Property OnShow() As ClientEvent
			Get
				Return Me.GetValue("OnShow")
			End Get
			Set(ByVal value As ClientEvent)
				Me.SetValue("OnShow", value)
			End Set
		End Property

		<NotifyParentProperty(True), DefaultValue(CType(Nothing, String)), PersistenceMode(PersistenceMode.InnerProperty)> Public Property OnClose() As ClientEvent
			Get
				Return Me.GetValue("OnClose")
			End Get
			Set(ByVal value As ClientEvent)
				Me.SetValue("OnClose", value)
			End Set
		End Property


		<NotifyParentProperty(True), DefaultValue(CType(Nothing, String)), PersistenceMode(PersistenceMode.InnerProperty)> Public Property OnFocus() As ClientEvent
			Get
				Return Me.GetValue("OnFocus")
			End Get
			Set(ByVal value As ClientEvent)
				Me.SetValue("OnFocus", value)
			End Set
		End Property

		<NotifyParentProperty(True), DefaultValue(CType(Nothing, String)), PersistenceMode(PersistenceMode.InnerProperty)> Public Property OnDrag() As ClientEvent
			Get
				Return Me.GetValue("OnDrag")
			End Get
			Set(ByVal value As ClientEvent)
				Me.SetValue("OnDrag", value)
			End Set
		End Property


		<NotifyParentProperty(True), DefaultValue(CType(Nothing, String)), PersistenceMode(PersistenceMode.InnerProperty)> Public Property OnDrop() As ClientEvent
			Get
				Return Me.GetValue("OnDrop")
			End Get
			Set(ByVal value As ClientEvent)
				Me.SetValue("OnDrop", value)
			End Set
		End Property

	End Class
End Namespace
