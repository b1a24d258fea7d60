' Validates a license for this type through LicenseManager on construction, and disposes any
' license returned.
Imports System.ComponentModel

Namespace GoWeb.Instruments
	Public Class GoInstruments
		Public Sub New()
			MyBase.New()
			Dim license As License = LicenseManager.Validate(GetType(GoInstruments), Me)
			If (license IsNot Nothing) Then
				license.Dispose()
			End If
		End Sub
	End Class
End Namespace
