' Event data holding the added appointment and the scheduler command involved, both set through
' the constructor as public fields.
Namespace Web.UI
Public Class SchedulerAppointmentAddedEventArgs
    Inherits System.EventArgs

    Public Appointment As SchedulerAppointment

    Public Command As SchedulerCommand

    Public Sub New(ByVal appointment As SchedulerAppointment, ByVal command As SchedulerCommand)
        Me.Appointment = appointment
        Me.Command = command
    End Sub
End Class
End Namespace
