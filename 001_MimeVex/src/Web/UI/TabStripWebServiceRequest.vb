' Holds one caller-supplied string, CustomParameter, for a tab strip web service request.
Imports System 
Imports System.Web
Imports System.Web.Script.Serialization 
Imports System.Web.UI 

Namespace Web.UI 
	Public Class TabStripWebServiceRequest
		Public CustomParameter As String 
	End Class 'TabStripWebServiceRequest
End NameSpace
