' Event data pairing an appointment's state before and after a change with the scheduler command
' involved, all three stored as public fields by the constructor.
Namespace Web.UI
Public Class SchedulerAppointmentModifiedEventArgs
    Inherits System.EventArgs

    Public AppointmentBefore As SchedulerAppointment

    Public AppointmentAfter As SchedulerAppointment

    Public Command As SchedulerCommand

    Public Sub New(ByVal appointmentBefore As SchedulerAppointment, ByVal appointmentAfter As SchedulerAppointment, ByVal command As SchedulerCommand)
        Me.AppointmentBefore = appointmentBefore
        Me.AppointmentAfter = appointmentAfter
        Me.Command = command
    End Sub
End Class
End Namespace
