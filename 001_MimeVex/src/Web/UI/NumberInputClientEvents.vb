' Declares the ValueChanged client handler of a number input as a designer-persisted inner
' property. It reads and writes the inherited value store under the key "ValueChanged".
Imports System.ComponentModel
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Web.UI
	<TypeConverter(GetType(ClientEventsConverter))> _
	Public Class NumberInputClientEvents
		Inherits BaseInputClientEvents
		
		<DefaultValue(CStr(Nothing)), NotifyParentProperty(true), PersistenceMode(PersistenceMode.InnerProperty), Description("This event fires when the NumberInput's Value property changes.")> _
		Public Property ValueChanged As ClientEvent
			Get
				Return Me.GetValue("ValueChanged")
			End Get
			Set
				Me.SetValue("ValueChanged", value)
			End Set
		End Property
		
	End Class
End Namespace
