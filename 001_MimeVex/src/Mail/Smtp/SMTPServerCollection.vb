' Holds SMTP server entries in the base collection's pArray. The Add overloads build an SMTPServer
' from the given values, using port 25 and a timeout of 30000 for any value not supplied.
Namespace Mail.Smtp
''' <summary>
''' SMTP server setting
''' </summary>
Public Class SMTPServerCollection
    Inherits MimeVex.Mail.Common.Collection

    Public Sub Add(ByVal SMTPServerObj As SMTPServer)
        pArray.Add(SMTPServerObj)
    End Sub

    Public Sub Add(ByVal Name As String)
        pArray.Add(New SMTPServer(Name, 25, 30000))
    End Sub

    Public Sub Add(ByVal Name As String, ByVal Port As Integer)
        pArray.Add(New SMTPServer(Name, Port, 30000))
    End Sub
    Public Sub Add(ByVal Name As String, ByVal Port As Integer, ByVal Timeout As Integer)
        pArray.Add(New SMTPServer(Name, Port, Timeout))
    End Sub
    ''' <summary>
    ''' Only this overload passes authentication mode and credentials to the SMTPServer constructor.
    ''' </summary>
    Public Sub Add(ByVal Name As String, ByVal Port As Integer, ByVal Timeout As Integer, ByVal AuthMode As SMTPAuthMode, ByVal Account As String, ByVal Password As String)
        pArray.Add(New SMTPServer(Name, Port, Timeout, AuthMode, Account, Password))
    End Sub
    Default Public ReadOnly Property Item(ByVal i As Integer) As SMTPServer
        Get
            ' The stored element is cast to SMTPServer on every read.
            Return CType(pArray.Item(i), SMTPServer)
        End Get
    End Property
End Class
End Namespace
