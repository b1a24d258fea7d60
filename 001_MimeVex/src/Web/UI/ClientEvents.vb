Imports System.ComponentModel
Imports System.Globalization

Namespace Web.UI
    ''' <summary>
    ''' Base of the *ClientEvents classes: each client-side handler is kept in a table under the
    ''' name of its property.
    ''' </summary>
    <TypeConverter(GetType(ClientEventsConverter))> _
    Public Class ClientEvents
        Private _events As New Hashtable

        ''' <summary>
        ''' Nothing when no handler was set under the key.
        ''' </summary>
        Protected Function GetValue(ByVal key As String) As ClientEvent
            Return CType(_events(key), ClientEvent)
        End Function

        Protected Sub SetValue(ByVal key As String, ByVal value As ClientEvent)
            _events(key) = value
        End Sub

        <NotifyParentProperty(True), DefaultValue(CStr(Nothing)), System.Web.UI.PersistenceMode(System.Web.UI.PersistenceMode.InnerProperty)> _
        Public Property Load() As ClientEvent
            Get
                Return GetValue("Load")
            End Get
            Set(ByVal Value As ClientEvent)
                SetValue("Load", Value)
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Base of the input controls' client events; it adds nothing.
    ''' </summary>
    <TypeConverter(GetType(ClientEventsConverter))> _
    Public Class BaseInputClientEvents
        Inherits ClientEvents
    End Class

    ''' <summary>
    ''' Shows a ClientEvents object as an expandable node with no text of its own.
    ''' </summary>
    Public Class ClientEventsConverter
        Inherits ExpandableObjectConverter

        Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object
            If destinationType Is GetType(String) Then Return ""
            Return MyBase.ConvertTo(context, culture, value, destinationType)
        End Function
    End Class

    ''' <summary>
    ''' Converts between a ClientEvent and the name of its script handler.
    ''' </summary>
    Public Class ClientEventConverter
        Inherits TypeConverter

        Public Overrides Function CanConvertFrom(ByVal context As ITypeDescriptorContext, ByVal sourceType As Type) As Boolean
            If sourceType Is GetType(String) Then Return True
            Return MyBase.CanConvertFrom(context, sourceType)
        End Function

        Public Overrides Function CanConvertTo(ByVal context As ITypeDescriptorContext, ByVal destinationType As Type) As Boolean
            If destinationType Is GetType(String) Then Return True
            Return MyBase.CanConvertTo(context, destinationType)
        End Function

        Public Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object) As Object
            If TypeOf value Is String Then Return New ClientEvent(CStr(value))
            Return MyBase.ConvertFrom(context, culture, value)
        End Function

        Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object
            If destinationType Is GetType(String) Then
                If value Is Nothing Then Return ""
                Return CType(value, ClientEvent).EventHandler
            End If
            Return MyBase.ConvertTo(context, culture, value, destinationType)
        End Function
    End Class
End Namespace
