' Event argument types for a hierarchical grid. One carries a DataRow with a writable template
' file name, and the other a DataRelation with a writable template data mode. In each, the data
' item is fixed at construction and only the template setting can change, so a value assigned
' during handling is seen by whoever holds the same instance.
Imports System.Data
Namespace Web.UI
    Public Class HierarGridTemplateSelectionEventArgs
        Inherits EventArgs

        Private _row As DataRow
        Private _templateFilename As String

        Public ReadOnly Property Row() As DataRow
            Get
                Return _row
            End Get
        End Property

        ''' <summary>
        ''' Writable; the one-argument constructor leaves it as an empty string.
        ''' </summary>
        Public Property TemplateFilename() As String
            Get
                Return _templateFilename
            End Get
            Set(ByVal value As String)
                _templateFilename = value
            End Set
        End Property

        Public Sub New(ByVal row As DataRow)
            Me.New(row, String.Empty)
        End Sub
        Public Sub New(ByVal row As DataRow, ByVal templateFilename As String)
            _row = row
            _templateFilename = templateFilename
        End Sub
    End Class

    Public Class HierarGridTemplateDataModeSelectionEventArgs
        Inherits EventArgs

        Private _relation As DataRelation
        Private _templateDataMode As TemplateDataModes

        Public ReadOnly Property Relation() As DataRelation
            Get
                Return _relation
            End Get
        End Property

        ''' <summary>
        ''' Writable; the one-argument constructor sets RunTime.
        ''' </summary>
        Public Property TemplateDataMode() As TemplateDataModes
            Get
                Return _templateDataMode
            End Get
            Set(ByVal value As TemplateDataModes)
                _templateDataMode = value
            End Set
        End Property

        Public Sub New(ByVal relation As DataRelation)
            Me.New(relation, TemplateDataModes.RunTime)
        End Sub
        Public Sub New(ByVal relation As DataRelation, ByVal templateDataMode As TemplateDataModes)
            _relation = relation
            _templateDataMode = templateDataMode
        End Sub
    End Class

End Namespace
