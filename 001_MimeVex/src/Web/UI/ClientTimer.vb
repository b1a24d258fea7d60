Imports System.ComponentModel
Imports System.Web.UI

Namespace Web.UI
''' <summary>
''' SignalTime carries the postback argument, which OnPreRender sets to the interval in
''' milliseconds.
''' </summary>
Public Class ElapsedEventArgs
    Inherits EventArgs


    ' 获取引发Timer.Elapsed事件的时间。
    ''' <summary>
    ''' recent signalTime
    ''' </summary>
    ''' <remarks></remarks>
    Public SignalTime As Integer

    ' 初始化ElapsedEventArgs类的新实例。
    Public Sub New()
    End Sub
End Class

''' <summary>
'''   This control can raise a specific event (Elapsed) from the client.
'''   This works without Ajax; the client uses JavaScript to
'''   perform the postback (__doPostBack(..)).
'''   When enabled, the control registers a startup script on the client
'''   that calls window.setTimeout() with the Interval.
'''   Enabled is stored in ViewState; the postback raises the event Elapsed.
''' </summary>
<System.Drawing.ToolboxBitmap(GetType(ClientTimer), "Ico.ClientTimer.bmp") _
, System.Web.UI.ToolboxData("<{0}:ClientTimer runat=server></{0}:ClientTimer>") _
, System.ComponentModel.DefaultPropertyAttribute("Enabled")> _
Public Class ClientTimer
    Inherits System.Web.UI.Control
    Implements IPostBackEventHandler

    Private signalTime As Integer = 0
    ''' <summary>
    ''' A plain field, not ViewState, so it resets to 0 on every request and must be assigned each
    ''' time. 0 means unset.
    ''' </summary>
    Private _interval As Integer = 0

    ''' <summary>
    ''' ClientElapsedEventHandler
    ''' </summary>
    ''' <param name="sender">ClientTimer</param>
    ''' <param name="e">ElapsedEventArgs</param>
    ''' <remarks></remarks>
    Public Delegate Sub ElapsedEventHandler(ByVal sender As System.Object, ByVal e As ElapsedEventArgs)

    ''' <summary>
    ''' Define ElapsedEventHandler
    ''' </summary>
    ''' <remarks></remarks>
    Public Event Elapsed As ElapsedEventHandler

    Public Sub New()
        ' Stored in ViewState so Enabled survives postbacks. The default is False.
        ViewState("TimerEnabled") = False
    End Sub

    ''' <summary>
    '''  This method is support to postback for internal control.
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Overridable Sub OnElapsed(ByVal e As ElapsedEventArgs)
        RaiseEvent Elapsed(Me, e)

    End Sub ' OnElapsed 

#Region " Public Members "

    ''' <summary>
    ''' Get or Set Time(ms)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Description("Get or Set Time(ms)")> _
    Public Property Interval() As Integer
        Get
            Return _interval
        End Get
        Set(ByVal value As Integer)
            ' Only positive values are accepted, which keeps 0 free as the "not set" marker
            ' checked in OnPreRender.
            If value <= 0 Then
                Throw New System.ArgumentException("Interval time could not <=0")
            Else
                _interval = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Enabled or Disabled Timer
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Description("Enabled or Disabled Timer")> _
    Public Property Enabled() As Boolean
        Get
            Dim o As Object = ViewState("TimerEnabled")
            ' A missing ViewState entry reads as False.
            Return (o IsNot Nothing) AndAlso CBool(o)
        End Get
        Set(ByVal value As Boolean)
            ViewState("TimerEnabled") = value
        End Set
    End Property

    ''' <summary>
    ''' Stop Timer
    ''' </summary>
    ''' <remarks></remarks>
    <Description("Stop Timer")> _
    Public Sub [Stop]()
        ' Takes effect at the next render. If called before OnPreRender, no script is registered
        ' for this response.
        Me.Enabled = False
    End Sub
#End Region

    ''' <summary>
    '''  Register Startup Script on Client.
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
        MyBase.OnPreRender(e)
        If Enabled Then
            ' Enabled with no Interval fails at render rather than emitting a zero delay.
            If _interval = 0 Then
                Throw New System.ArgumentException("Timer Enabled，but Interval not set!")
            Else

                ' Both names derive from UniqueID, so several timers on one page get distinct
                ' script keys and function names.
                Dim key As String = UniqueID & "_js"
                Dim uniqueEventHanleName As String = UniqueID & "_OnElapsed"
                ' The same value is the setTimeout delay and the postback argument. For example,
                ' Interval 5000 fires after 5 seconds and posts back "5000".
                Me.signalTime = Convert.ToInt32(_interval)

                ' build a client script with timer 
                Dim sbTemp As String
                ' The timer fires once per page load. It re-arms only because each postback
                ' re-renders while Enabled stays True.
                sbTemp = "<script language='javascript'>" + _
                                             "window.setTimeout( " + uniqueEventHanleName + " , " + signalTime.ToString + " );" + _
                                             "function " + uniqueEventHanleName + "(){" + _
                                             Page.GetPostBackEventReference(Me, signalTime.ToString) + _
                                            ";}</script> "

                ' Register Script to Client
                Page.RegisterStartupScript(key, sbTemp)
            End If
        End If
    End Sub

    Public Sub RaisePostBackEvent(ByVal eventArgument As String) Implements IPostBackEventHandler.RaisePostBackEvent
        ' A Nothing argument passes this check, and Convert.ToInt32 turns it into 0.
        If String.Equals(eventArgument, "") Then
            Throw New System.Exception("eventArgument is null！")
        End If
        ' A non-numeric argument throws FormatException here, before Elapsed is raised.
        Me.signalTime = Convert.ToInt32(eventArgument)

        Dim ec As New ElapsedEventArgs
        ec.SignalTime = Me.signalTime
        OnElapsed(ec)
    End Sub
End Class
End Namespace
