' Records the column names and primary-key column names of a bound DataSet or DataTable as two
' list attributes on the wrapped XML node. DataBind resolves a DataSet to one of its tables, then
' copies that table's columns into FieldNames and its primary key into Keys. GetKeyIndex reads
' positions from the Keys list that DataBind last filled. Each property read builds a new list
' wrapper over the same stored attribute.
Imports System.ComponentModel
Imports System.Web.UI

Namespace Web.UI.XGrid.Components.Model

    <ParseChildren(True), TypeConverter(GetType(ExpandableObjectConverter)), PersistChildren(False)> _
    Public Class DatasourceStructure
        Inherits Foundation.Serializer
        ''' <summary>
        ''' Attribute names under which the two lists are stored on the node; they are assigned once
        ''' in the shared constructor.
        ''' </summary>
        Private Shared ReadOnly FIELDS, KEYS_NAME As String
        Shared Sub New()
            KEYS_NAME = "keys"
            FIELDS = "fieldnames"
        End Sub

#Region " Constructors "
        Public Sub New(ByVal Node As System.Xml.XmlNode)
            MyBase.New(Node, Components.Model.ComponentModelFactory.GetInstance())
        End Sub
#End Region
        ''' <summary>
        ''' Only a DataSet or DataTable fills the lists; any other source leaves FieldNames empty.
        ''' Both lists are cleared first.
        ''' </summary>
        Friend Sub DataBind(ByVal ds As DataSource)
            ' Each property read builds a new wrapper, so one wrapper per list is fetched here and
            ' reused for both the clear and the fills.
            Dim FieldNames As IList = Me.FieldNames
            Dim Keys As IList = Me.Keys
            FieldNames.Clear()
            Keys.Clear()
            Dim dataSource As Object = ds.Source
            If TypeOf (dataSource) Is DataSet Then
                Dim tempDS As DataSet = CType(dataSource, DataSet)
                Dim tbl As DataTable
                ' A named member that is not in the DataSet makes Tables(name) return Nothing,
                ' which fails the DataTable test below and leaves both lists empty.
                If ds.DataMember IsNot Nothing AndAlso ds.DataMember <> "" Then
                    tbl = tempDS.Tables(ds.DataMember)
                Else
                    tbl = tempDS.Tables(0)
                End If
                ' Replacing the source with the chosen table lets the DataTable branch below serve
                ' both DataSet and DataTable sources.
                dataSource = tbl
            End If
            If TypeOf (dataSource) Is DataTable Then
                Dim tbl As DataTable = CType(dataSource, DataTable)
                ' Fill fields collection...
                For Each col As DataColumn In tbl.Columns
                    FieldNames.Add(col.ColumnName)
                Next
                ' Keys follow the PrimaryKey column order, so a table without a primary key leaves
                ' Keys empty.
                For Each col As DataColumn In tbl.PrimaryKey
                    Keys.Add(col.ColumnName)
                Next
            End If

        End Sub
#Region " Column Collection Properties "
        Public Function GetKeyIndex(ByVal KeyName As String) As Integer
            Return Keys.IndexOf(KeyName)
        End Function
        <Editor(GetType(Designer.StringCollectionEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        Public ReadOnly Property FieldNames() As IList
            Get
                Return [GetArrayListAttribute](FIELDS)
            End Get
        End Property
        <Editor(GetType(Designer.StringCollectionEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        Public ReadOnly Property Keys() As IList
            Get
                Return [GetArrayListAttribute](KEYS_NAME)
            End Get
        End Property
#End Region
    End Class

End Namespace
