' Serves an HTTP request by passing its request and response to BarcodeWeb.Render.
Imports System
Imports System.Web

Namespace Web.UI.Barcodes
Public Class BarcodeHandler
    Implements System.Web.IHttpHandler

    Public Sub ProcessRequest(ByVal context As System.Web.HttpContext) Implements System.Web.IHttpHandler.ProcessRequest
        BarcodeWeb.Render(context.Request, context.Response)
    End Sub
	
	''' <summary>
	''' True lets ASP.NET reuse one instance for many requests; the handler keeps no fields.
	''' </summary>
	Public ReadOnly Property IsReusable As Boolean Implements System.Web.IHttpHandler.IsReusable
		Get
			Return True
		End Get
	End Property
	
	Public Sub New()
		
	End Sub
End Class
End Namespace
