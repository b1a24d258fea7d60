' Receives MIME parts piecewise: BeginPart gets a part's headers, PartData gets byte ranges by
' start and length, and EndPart gets an isLast flag.
Imports System.Collections.Specialized

Namespace Common
    Friend Interface IMimePushHandler
        Sub BeginPart(ByVal headers As NameValueCollection)
        Sub EndPart(ByVal isLast As Boolean)
        Sub PartData(ByRef data As Byte(), ByVal start As Integer, ByVal length As Integer)
    End Interface
End Namespace
