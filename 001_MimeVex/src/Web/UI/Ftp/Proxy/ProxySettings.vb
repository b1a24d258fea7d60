' Holds the settings for reaching an FTP server through a proxy: address, port, proxy kind and
' optional credentials. Each value is a plain get/set property with no validation. Until they are
' assigned, the strings are Nothing, the port is 0 and the type is ProxyType.None.
Namespace Web.UI.Ftp.Proxy

    Public Class ProxySettings
        Private _password As String
        Private _proxyAddress As String
        Private _proxyPort As Integer
        ''' <summary>
        ''' A new instance reports ProxyType.None until a caller assigns another type.
        ''' </summary>
        Private _proxyType As ProxyType = ProxyType.None
        Private _userName As String

        Public Property Password() As String
            Get
                Return _password
            End Get
            Set(ByVal value As String)
                _password = value
            End Set
        End Property

        Public Property ProxyAddress() As String
            Get
                Return _proxyAddress
            End Get
            Set(ByVal value As String)
                _proxyAddress = value
            End Set
        End Property

        ''' <summary>
        ''' The port is not range-checked, so any Integer, including 0 or a negative value, is
        ''' stored as given.
        ''' </summary>
        Public Property ProxyPort() As Integer
            Get
                Return _proxyPort
            End Get
            Set(ByVal value As Integer)
                _proxyPort = value
            End Set
        End Property

        Public Property ProxyType() As ProxyType
            Get
                Return _proxyType
            End Get
            Set(ByVal value As ProxyType)
                _proxyType = value
            End Set
        End Property

        Public Property UserName() As String
            Get
                Return _userName
            End Get
            Set(ByVal value As String)
                _userName = value
            End Set
        End Property
    End Class
End Namespace
