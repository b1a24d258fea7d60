' Friend enum of script targets: Ie (value 0), Mozilla or Konqueror.
Imports System
Imports System.Web

Namespace Web.UI.Util
	Friend Enum ResourceJavaScript
        Ie
        Mozilla
        Konqueror
    End Enum
End Namespace
