' Describes one selectable field of a SQL WHERE builder as a serializable data holder: an
' identifier, display text, the identifier of the operator list that applies to it, and parameter
' types for generic and Oracle database parameters. It has no behavior of its own; each property
' simply stores and returns its backing field.
Imports System.Data.OracleClient


Namespace Web.UI

<Serializable()> _
Public Class SqlWhereBuilderField
    Private _id, _text, _opsListId As String
    Private _paramDataType As DbType
    Private _paramOracleDataType As OracleType
    Private _isOracle As String

    Public Property Id() As String
        Get
            Return _id
        End Get
        Set(ByVal Value As String)
            _id = Value
        End Set
    End Property

    Public Property Text() As String
        Get
            Return _text
        End Get
        Set(ByVal Value As String)
            _text = Value
        End Set
    End Property

    Public Property OperatorListId() As String
        Get
            Return _opsListId
        End Get
        Set(ByVal Value As String)
            _opsListId = Value
        End Set
    End Property

    Public Property ParameterDataType() As DbType
        Get
            Return _paramDataType
        End Get
        Set(ByVal Value As DbType)
            _paramDataType = Value
        End Set
    End Property

    Public Property ParameterOracleDataType() As OracleType
        Get
            Return _paramOracleDataType
        End Get
        Set(ByVal Value As OracleType)
            _paramOracleDataType = Value
        End Set
    End Property

    Public Property IsOracle() As String
        Get
            Return _isOracle
        End Get
        Set(ByVal Value As String)
            _isOracle = Value
        End Set
    End Property

    ''' <summary>
    ''' Leaves every field at its default, so the string properties are Nothing until assigned.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Assigns through the properties; both parameter type properties keep their default values and
    ''' must be set separately.
    ''' </summary>
    Public Sub New(ByVal id As String, ByVal text As String, ByVal opsListId As String)
        Me.Id = id
        Me.Text = text
        Me.OperatorListId = opsListId
    End Sub
End Class

End Namespace
