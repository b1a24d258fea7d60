Imports System.Web.Script.Serialization

Namespace Web.UI
    ''' <summary>
    ''' An appointment of a scheduler: its period and free properties, sent to the client as a
    ''' JavaScript literal.
    ''' </summary>
    Public Class SchedulerAppointment
        Private _period As New Period
        Private _properties As New Hashtable

        Public Property Period() As Period
            Get
                Return _period
            End Get
            Set(ByVal value As Period)
                _period = value
            End Set
        End Property

        Public ReadOnly Property Properties() As Hashtable
            Get
                Return _properties
            End Get
        End Property

        ''' <summary>
        ''' [period, {properties}] for the client.
        ''' </summary>
        Friend Function GeneratePropertyStorage() As String
            Return "[" & _period.ToJavaScriptString() & "," & New JavaScriptSerializer().Serialize(_properties) & "]"
        End Function
    End Class

    ''' <summary>
    ''' A look (style properties) of appointments, sent to the client as a JavaScript literal.
    ''' </summary>
    Public Class SchedulerAppointmentLook
        Private _properties As New Hashtable

        Public ReadOnly Property Properties() As Hashtable
            Get
                Return _properties
            End Get
        End Property

        Friend Function GeneratePropertyStorage() As String
            Return New JavaScriptSerializer().Serialize(_properties)
        End Function
    End Class

    ''' <summary>
    ''' A slide of a slide show: holds the slide's content controls.
    ''' </summary>
    <System.ComponentModel.ToolboxItem(False)> _
    Public Class Slide
        Inherits System.Web.UI.Control
        Implements System.Web.UI.INamingContainer
    End Class
End Namespace
