' Gathers the TabStripTab objects passed to AddTab in a TabStripTabCollection and exposes them
' through Tabs as an ArrayList made by the inherited NodesToArray, for a tab strip web service
' reply.
Imports System.Collections 
Imports System.ComponentModel
Imports System.Web
Imports System.Web.Script.Serialization 
Imports System.Web.UI 

Namespace Web.UI 
	Public Class TabStripWebServiceResponse 
		Inherits BaseNavigatorWebServiceResponse 

		Private _tabs As TabStripTabCollection

		Public ReadOnly Property Tabs As ArrayList 
			Get 
				Return NodesToArray(_tabs) 
			End Get 
		End Property

		Public Sub New 
			_tabs = New TabStripTabCollection(Nothing, Nothing)
		End Sub

		Public Sub AddTab(oTab As TabStripTab) 
			_tabs.Add(oTab) 
		End Sub
	End Class 'TabStripWebServiceResponse 
End NameSpace
