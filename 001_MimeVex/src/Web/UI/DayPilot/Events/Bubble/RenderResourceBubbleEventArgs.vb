' Builds bubble-render arguments from a two-element string array, URL-decoding the source control
' id and the resource id before exposing the id read-only.
Imports MimeVex.Web.UI.DayPilot

Namespace Web.UI.DayPilot.Events.Bubble
Public Class RenderResourceBubbleEventArgs
    Inherits RenderEventArgs
    Friend resourceId_Renamed As String

    Friend Sub New(ByVal arguments As String())
        ' Any other count throws, so callers must send the source id first and the resource id
        ' second.
        If arguments.Length <> 2 Then
            Throw New ArgumentException("Expected 2 parameters (supplied " & arguments.Length & ").")
        End If
        Me.sourceUniqueID = Utils.Encoder.UrlDecode(arguments(0))
        resourceId_Renamed = Utils.Encoder.UrlDecode(arguments(1))
    End Sub

    Public ReadOnly Property ResourceId() As String
        Get
            Return resourceId_Renamed
        End Get
    End Property
End Class
End Namespace
