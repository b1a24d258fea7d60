' Plain data classes that are sent to and returned from a grid web service. Requests cover select,
' update, insert, delete, grouping and configuration, and responses carry records, configuration
' and groups. They hold only public fields and no logic, and each request and each top-level
' response has a CustomParameter string. Collection fields are created empty, so a caller can add
' to them straight away.
Imports System.Collections

Namespace Web.UI

    Public Class GridWebServiceSelectRequest
#Region "Public Variables"
        Public Columns As String()
        Public PageSize As Integer
        Public CurrentPageIndex As Integer
        Public RecordOffset As Integer
        Public SortField As String
        Public SortOrder As String
        Public Filter As String
        Public CustomParameter As String
#End Region
    End Class

    Public Class GridWebServiceUpdateRequest
#Region "Public Variables"
        Public Key As Object
        Public Values As Object()
        Public CustomParameter As String
#End Region
    End Class

    Public Class GridWebServiceConfigRequest
#Region "Public Variables"
        Public CustomParameter As String
#End Region
    End Class

    Public Class GridWebServiceGroupRequest
#Region "Public Variables"
        Public Column As String
        Public CurrentPageIndex As Integer
        Public Descending As Boolean
        Public PageSize As Integer
        Public CustomParameter As String
#End Region
    End Class

    Public Class GridWebServiceInsertRequest
#Region "Public Variables"
        Public Values As Object()
        Public CustomParameter As String
#End Region
    End Class

    Public Class GridWebServiceDeleteRequest
#Region "Public Variables"
        Public Values As Object()
        Public CustomParameter As String
#End Region
    End Class

    Public Class GridWebServiceSelectResponse
#Region "Public Variables"
        ''' <summary>
        ''' Nothing ties RecordCount to Items.Count, so each must be filled in separately.
        ''' </summary>
        Public RecordCount As Integer
        Public Items As IList
        Public CustomParameter As String
#End Region
    End Class

    Public Class GridWebServiceConfigResponse
#Region "Public Variables"
        ''' <summary>
        ''' Properties and Levels are untyped collections, so nothing here fixes what goes into
        ''' them.
        ''' </summary>
        Public Properties As New Hashtable
        Public Levels As New ArrayList
        Public CustomParameter As String
#End Region
    End Class

    Public Class GridWebServiceLevelInfo
#Region "Public Variables"
        Public Properties As New Hashtable
        Public Columns As New ArrayList
#End Region
    End Class

    Public Class GridWebServiceColumnInfo
#Region "Public Variables"
        Public Properties As New Hashtable
#End Region
    End Class

    Public Class GridWebServiceGroupInfo
#Region "Public Variables"
        Public Column As String
        Public GroupValue As Object
        ''' <summary>
        ''' Groups and Items are two separate lists, and both start empty.
        ''' </summary>
        Public Groups As New ArrayList
        Public Items As New ArrayList
        Public Expanded As Boolean
#End Region
    End Class

    Public Class GridWebServiceGroupResponse
#Region "Public Variables"
        Public Groups As New ArrayList
        ''' <summary>
        ''' GroupCount is set independently of Groups.Count.
        ''' </summary>
        Public GroupCount As Integer
        Public CustomParameter As String
#End Region
    End Class


End Namespace
