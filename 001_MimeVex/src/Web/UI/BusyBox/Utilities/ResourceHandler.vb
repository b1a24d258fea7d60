' Reads a resource embedded in this assembly, named relative to the namespace of the WebControl
' type, and returns its whole content decoded as ASCII text.
Imports System.IO
Imports System.Reflection
Imports System.Text

Namespace Web.UI.BusyBox.Utilities
Friend MustInherit Class ResourceHandler
	Friend Shared Function GetEmbeddedResource(ByVal resourceName As String) As String
		Dim s As Stream = Assembly.GetExecutingAssembly().GetManifestResourceStream(GetType(WebControl), resourceName)

		Using sr As New StreamReader(s, Encoding.ASCII)
			Return sr.ReadToEnd()
		End Using
	End Function
End Class
End Namespace
