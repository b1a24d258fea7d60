' Provides typed lists of scheduler appointment looks and appointments, plus the Period time range
' they use. Each list serializes its items into a bracketed, comma-separated string by joining
' each item's own storage text, and the appointment list can filter itself down to the
' appointments overlapping a Period. Period stores a start and a duration, so its end is always
' derived from them.
Imports MimeVex.Web.UI
Imports System.Text
Namespace Web.UI


Public Class SchedulerAppointmentLookCollection
    Inherits CollectionBase

    Default Public Property Item(ByVal index As Integer) As SchedulerAppointmentLook
        Get
            Return CType(List.Item(index), SchedulerAppointmentLook)
        End Get
        Set(ByVal Value As SchedulerAppointmentLook)
            List.Item(index) = Value
        End Set
    End Property

    Public Function Add(ByVal look As SchedulerAppointmentLook) As Integer
        Return List.Add(look)
    End Function

    ''' <summary>
    ''' Worked cases: an empty list sizes the array as (-1), an empty array, giving "[]"; two items
    ''' whose storage text is a and b give "[a,b]".
    ''' </summary>
    Friend Function GeneratePropertyStorage() As String
        Dim looks(Me.Count - 1) As String

        For i As Integer = 0 To Me.Count - 1
            looks(i) = Me.Item(i).GeneratePropertyStorage()
        Next

        Return "[" & String.Join(",", looks) & "]"
    End Function

End Class

Public Class SchedulerAppointmentCollection
    Inherits CollectionBase

    Default Public Property Item(ByVal index As Integer) As SchedulerAppointment
        Get
            Return CType(List.Item(index), SchedulerAppointment)
        End Get
        Set(ByVal Value As SchedulerAppointment)
            List.Item(index) = Value
        End Set
    End Property

    Public Function Add(ByVal appointment As SchedulerAppointment) As Integer
        Return List.Add(appointment)
    End Function

    ''' <summary>
    ''' Returns a new collection holding the same appointment objects in their original order, empty
    ''' when none overlap; the source list is left unchanged.
    ''' </summary>
    Public Overloads Function GetAppointmentsForPeriod(ByVal period As Period) As SchedulerAppointmentCollection
        Dim result As New SchedulerAppointmentCollection
        For Each appointment As SchedulerAppointment In List
            If appointment.Period.Overlaps(period) Then
                result.Add(appointment)
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Same format as the look list, so an empty list gives "[]".
    ''' </summary>
    Friend Function GeneratePropertyStorage() As String
        Dim appointments(Me.Count - 1) As String

        For i As Integer = 0 To Me.Count - 1
            appointments(i) = Me.Item(i).GeneratePropertyStorage()
        Next

        Return "[" & String.Join(",", appointments) & "]"
    End Function

End Class


Public Class Period

    Private _startDateTime As System.DateTime
    Private _duration As System.TimeSpan

    ''' <summary>
    ''' Defaults to the current local time with zero length, so start and end are equal.
    ''' </summary>
    Public Sub New()
        _startDateTime = Date.Now
        _duration = TimeSpan.Zero
    End Sub

    ''' <summary>
    ''' An end earlier than the start produces a negative duration; it is not rejected.
    ''' </summary>
    Public Sub New(ByVal startDateTime As Date, ByVal endDateTime As Date)
        _startDateTime = startDateTime
        _duration = endDateTime - startDateTime
    End Sub

    Public Sub New(ByVal startDateTime As Date, ByVal duration As TimeSpan)
        _startDateTime = startDateTime
        _duration = duration
    End Sub

    Public Property StartDateTime() As Date
        Get
            Return _startDateTime
        End Get
        Set(ByVal Value As Date)
            _startDateTime = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting the end keeps the start and recomputes the duration, while setting the start later
    ''' keeps the duration and moves the end, so set the start before the end. Example: start 9:00
    ''' with end set to 11:00 gives 2 hours; then setting start to 10:00 makes the end 12:00.
    ''' </summary>
    Public Property EndDateTime() As Date
        Get
            Return _startDateTime + _duration
        End Get
        Set(ByVal Value As Date)
            _duration = Value - _startDateTime
        End Set
    End Property

    Public Overloads Property Duration() As TimeSpan
        Get
            Return _duration
        End Get
        Set(ByVal Value As TimeSpan)
            _duration = Value
        End Set
    End Property

    ''' <summary>
    ''' Uses strict comparisons, so periods that only touch do not overlap: 9:00-10:00 and
    ''' 10:00-11:00 give 10:00 &gt; 10:00, which is false. A zero-length period at 10:00 against
    ''' 9:00-11:00 gives 11:00 &gt; 10:00 and 10:00 &gt; 9:00, so it overlaps.
    ''' </summary>
    Public Shared Function PeriodsOverlap(ByVal period1 As Period, ByVal period2 As Period) As Boolean
        'These dates exclude each other only if this one starts after other one ends,
        'or if this one ends before the other one starts.
        'In all other cases they overlap.
        Return period1.EndDateTime > period2.StartDateTime AndAlso period2.EndDateTime > period1.StartDateTime
    End Function

    Public Overloads Function Overlaps(ByVal period As Period) As Boolean
        Return PeriodsOverlap(Me, period)
    End Function

    ''' <summary>
    ''' Builds a client-side constructor call from the converted start date and the duration in
    ''' milliseconds; a 90-minute period passes 5400000.
    ''' </summary>
    Public Function ToJavaScriptString() As String
        Dim result As New StringBuilder
        result.Append("new MimeVex_Period(")
        result.Append(Utils.ConvertDateTimeToJsDate(StartDateTime))
        result.Append(",")
        result.Append(Duration.TotalMilliseconds)
        result.Append(")")
        Return result.ToString()
    End Function

End Class
End Namespace
