' Holds one client-side event handler string as a component type that design-time tools edit
' through ClientEventConverter.
Imports System.ComponentModel

Namespace Web.UI
<DefaultProperty("EventHandler"), TypeConverter(GetType(ClientEventConverter)), ToolboxItem(False)> _
Public Class ClientEvent

    Public Sub New()

    End Sub

    Public Sub New(ByVal eventHandler As String)
        Me._eventHandler = eventHandler
    End Sub

    <DefaultValue("")> _
    Public Property EventHandler() As String
        Get
            ' A handler left unset or set to Nothing reads back as an empty string, so the getter
            ' never returns Nothing.
            If Not _eventHandler Is Nothing Then
                Return _eventHandler
            Else
                Return ""
            End If
        End Get
        Set(ByVal Value As String)
            Me._eventHandler = Value
        End Set
    End Property

    Private _eventHandler As String

End Class
End Namespace
