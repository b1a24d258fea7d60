Imports System.IO
Imports System.Net.Sockets
Imports System.Text.ASCIIEncoding

Namespace Web.UI.Ftp.Proxy.Socks5
''' <summary>
''' Socks5MethodCommand is a simple container that holds both the method types 
''' sent to a given proxy server as well as the SOCKS version, which is always 5.
''' </summary>
Friend Class Socks5MethodCommand
    ''' <summary>
    ''' Builds the SOCKS5 method-selection message: one version byte, one count byte, then one byte
    ''' per method in the order added.
    ''' </summary>
    Private Const socks5VersionNumber As Byte = 5

    Private myMethodTypes As ArrayList = New ArrayList

    ''' <summary>
    ''' Socks5MethodCommand's constructor which takes no arguments because
    ''' a SOCKS version 5 connection request always uses the same version 
    ''' number.
    ''' </summary>
    Public Sub New()
        myVersionNumber = Socks5MethodCommand.socks5VersionNumber
    End Sub

    Private myVersionNumber As Byte

    Public Sub AddMethod(ByVal method As MethodType)
        myMethodTypes.Add(method)
    End Sub

    ''' <summary>
    ''' Returns the SOCKS method command as a byte array.
    ''' </summary>
    Public Function ToByteArray() As Byte()
        Try
            Dim stream As MemoryStream = New MemoryStream

            Using binaryWriter As BinaryWriter = New BinaryWriter(stream)
                binaryWriter.Write(Me.myVersionNumber)
                ' The count must fit in a byte; over 255, CByte throws OverflowException, which
                ' surfaces as ProxyException.
                binaryWriter.Write(CByte(Me.myMethodTypes.Count))

                For Each method As MethodType In Me.myMethodTypes
                    ' Each MethodType value must fit in a byte for the same reason.
                    binaryWriter.Write(CByte(method))
                Next
            End Using

            ' ToArray is called after the writer's Using block has closed the stream; MemoryStream
            ' still returns its contents once closed.
            Return stream.ToArray
        Catch e As Exception
            Const errorMessage As String = _
                "Failed to convert the SOCK5 method command " & _
                "to a byte array."

            ' Tracing is optional, but the original exception is always kept as the inner
            ' exception.
            If Proxy.TraceEnabled Then
                Proxy.Trace(errorMessage)
                Proxy.Trace(e.ToString)
            End If

            Throw New ProxyException(errorMessage, e)
        End Try
    End Function

    Public ReadOnly Property MethodTypes() As IList
        Get
            Return myMethodTypes
        End Get
    End Property

    Public ReadOnly Property VersionNumber() As Byte
        Get
            Return myVersionNumber
        End Get
    End Property
End Class
End Namespace 'Socks5MethodCommand

#Region "ProxyException Class"
Namespace Web.UI.Ftp.Proxy
''' <summary>
''' Error type for proxy failures, always carrying a message and optionally the cause.
''' </summary>
<Serializable()> _
Friend Class ProxyException
    Inherits ApplicationException

    Friend Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

    Friend Sub New(ByVal message As String, _
                   ByVal innerException As Exception)
        MyBase.New(message, innerException)
    End Sub
End Class
End Namespace
#End Region
