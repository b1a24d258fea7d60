' Converts data between DataRows and DataTables, model objects matched by public property name,
' and Hashtable, SortedList and Dictionary collections, and calls methods by name through
' reflection. Most methods that fill a model share one pattern: read the model's property
' descriptors through TypeDescriptor, resolve each matching PropertyInfo by name, convert the
' source value with Convert.ChangeType to the property's type, and if that fails try to set
' Nothing, otherwise skip the property. The methods that fill a model from a DataRow first turn
' the row into a Hashtable keyed by column name through DataRowConvertHashtable. Overloads taking
' an assembly path or an Assembly create the named class themselves with its parameterless
' constructor. Every member is Shared and the class holds no fields, so calls need no set-up and
' may come in any order.
Imports System.Reflection
Imports System.ComponentModel


Namespace Common
''' <summary>
''' 对象数据关系映射类(Object Data Relational Mapping)
''' </summary>
''' <remarks></remarks>
Public Class ODRM

#Region "!*DataSet To DataTable*!"
    ''' <summary>
    ''' Returns a DataTable passed as Source unchanged, picks one table out of a DataSet, and for
    ''' any other Source, Nothing included, returns a new empty DataTable, since TypeOf Nothing is
    ''' False for both tests.
    ''' </summary>
    <Obsolete("use DataSetConvertDataTable instead")> _
    Public Shared Function ConvertDataTable(ByVal Source As Object, ByVal DataMember As String) As DataTable
        Dim convertedTable As New DataTable()
        If (TypeOf Source Is DataTable) Then
            convertedTable = DirectCast(Source, DataTable)
        ElseIf (TypeOf Source Is DataSet) Then
            Dim sourceSet As DataSet = DirectCast(Source, DataSet)
            ' A DataSet with two or more tables needs a DataMember; with exactly one table the
            ' DataMember may be left empty.
            If (sourceSet.Tables.Count > 1) Then
                If ((DataMember Is Nothing) OrElse (DataMember = String.Empty)) Then
                    Throw New Exception("If there is more than one table in your dataset, you must define the DataMember property to specify which table to use.")
                End If
            End If
            ' Tested after the multi-table rule, so a DataSet with no tables throws whatever
            ' DataMember holds.
            If (sourceSet.Tables.Count < 1) Then
                Throw New Exception("There are no tables in the datasource.")
            End If
            ' The DataTableCollection indexer returns Nothing for an unknown name, so DataMember
            ' "Orders" on a set that holds only "Customers" gives Nothing instead of an exception.
            If ((DataMember IsNot Nothing) AndAlso (DataMember <> String.Empty)) Then
                convertedTable = sourceSet.Tables(DataMember)
            Else
                ' Reached only with an empty DataMember, and by the checks above then only when
                ' the set holds exactly one table.
                convertedTable = sourceSet.Tables(0)
            End If
        End If
        Return convertedTable
    End Function

    ''' <summary>
    ''' DataSet to DataTable
    ''' </summary>
    ''' <param name="Source">data source</param>
    ''' <param name="DataMember">datamember</param>
    ''' <returns>DataTable</returns>
    ''' <remarks>data convert</remarks>
    Public Shared Function DataSetConvertDataTable(ByVal Source As Object, ByVal DataMember As String) As DataTable
        '' Try to return the requested table out of the data source
        Dim convertedTable As New DataTable()
        ' A DataTable argument is returned as the same instance, so changes the caller makes to
        ' the result also change the table it passed in.
        If (TypeOf Source Is DataTable) Then
            convertedTable = DirectCast(Source, DataTable)
        ElseIf (TypeOf Source Is DataSet) Then
            Dim sourceSet As DataSet = DirectCast(Source, DataSet)
            '' If the data source is a Dataset with more than one table,
            '' the Datamember must be set.
            If (sourceSet.Tables.Count > 1) Then
                If ((DataMember Is Nothing) OrElse (DataMember = String.Empty)) Then
                    Throw New Exception("If there is more than one table in your dataset, you must define the DataMember property to specify which table to use.")
                End If
            End If
            '' If no Datatable is specified, the first table of the
            '' dataset is returned
            If (sourceSet.Tables.Count < 1) Then
                ' With one table and no DataMember this is not reached; the code goes on and
                ' returns Tables(0).
                Throw New Exception("There are no tables in the datasource.")
            End If
            If ((DataMember IsNot Nothing) AndAlso (DataMember <> String.Empty)) Then
                ' An unknown table name makes the collection indexer return Nothing, and that
                ' Nothing is what the method returns.
                convertedTable = sourceSet.Tables(DataMember)
            Else
                convertedTable = sourceSet.Tables(0)
            End If
        End If
        '' No data or the Datasource is in an invalid format.
        Return convertedTable
    End Function
#End Region

#Region "!*DataRow TO Object*!"
    ''' <summary>
    ''' data row convert object
    ''' </summary>
    ''' <param name="row">must DataRow</param>
    ''' <param name="objModel">model object</param>
    ''' <returns>object</returns>
    ''' <remarks></remarks>
    <Obsolete("use DataRowConvertObject instead")> _
    Public Shared Function DataTableConvertObject(ByVal row As DataRow, ByVal objModel As Object) As Object
        '获得obj的描述属性集合
        Dim propCollection As PropertyDescriptorCollection = TypeDescriptor.GetProperties(objModel)

        ' The row is turned into a map of column name to cell value; DBNull cells are stored as
        ' DBNull.Value, so only a column absent from the row reads back as Nothing.
        Dim dic As New Hashtable
        dic = DataRowConvertHashtable(row)
        '获取modelobj类型,用于反射
        Dim objType As Type = Type.GetType(objModel.GetType().AssemblyQualifiedName)
        '遍历所有属性
        For Each prop As PropertyDescriptor In propCollection
            Dim p As PropertyInfo = Nothing
            '获取modelobj实例下的属性
            Try
                ' GetProperty throws AmbiguousMatchException when more than one public property
                ' has this name, as with overloaded indexers; such a property is skipped.
                p = objType.GetProperty(prop.Name)
            Catch
                Continue For
            End Try
            '如果DataRow中存在具有相同名称的列
            Try
                ' A missing column gives Nothing from the Hashtable and leaves the property as it
                ' was, while a DBNull cell is not Nothing and still goes through ChangeType.
                If dic(prop.Name) IsNot Nothing Then
                    ' Example: a cell "42" with an Integer property becomes 42; a cell "abc"
                    ' throws FormatException and ends in the catch below.
                    Dim targetType As Object = Convert.ChangeType(dic(prop.Name), p.PropertyType)
                    '设置modelobj中当前列属性的值
                    p.SetValue(objModel, targetType, Nothing)
                End If
            Catch
                Try
                    ' Setting Nothing through reflection gives a value-type property its zero
                    ' value and a reference property Nothing; a property without a setter throws
                    ' again and is skipped.
                    p.SetValue(objModel, Nothing, Nothing)
                Catch
                    Continue For
                End Try
            End Try
        Next
        ' The instance passed in is filled in place and returned.
        Return objModel
    End Function

    ''' <summary>
    ''' data row convert object
    ''' </summary>
    ''' <param name="row">must DataRow</param>
    ''' <param name="className">model class name</param>
    ''' <param name="AssemblyPath">assembly path</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Obsolete("use DataRowConvertObject instead")> _
    Public Shared Function DataTableConvertObject(ByVal row As DataRow, ByVal AssemblyPath As String, ByVal className As String) As Object
        ' The assembly is loaded from the file path, and className must be the full type name,
        ' namespace included, for GetType and CreateInstance to find it.
        Dim BaseAssembly As Assembly = Assembly.LoadFrom(AssemblyPath)
        Dim objType As Type = BaseAssembly.GetType(className)
        ' The model is built with the parameterless constructor, so properties with no matching
        ' column keep the values that constructor gave them.
        Dim objModel As Object = BaseAssembly.CreateInstance(className)

        '获得obj的描述属性集合
        Dim propCollection As PropertyDescriptorCollection = TypeDescriptor.GetProperties(objModel)

        Dim dic As New Hashtable
        dic = DataRowConvertHashtable(row)

        '遍历所有属性
        For Each prop As PropertyDescriptor In propCollection
            Dim p As PropertyInfo = Nothing
            '获取modelobj实例下的属性
            Try
                p = objType.GetProperty(prop.Name)
            Catch
                Continue For
            End Try
            '如果DataRow中存在具有相同名称的列
            Try
                ' As in the other overloads, a DBNull cell passes this test and is handed to
                ' ChangeType; a failed conversion drops into the fallback that sets Nothing.
                If dic(prop.Name) IsNot Nothing Then
                    Dim targetType As Object = Convert.ChangeType(dic(prop.Name), p.PropertyType)
                    '设置modelobj中当前列属性的值
                    p.SetValue(objModel, targetType, Nothing)
                End If
            Catch
                Try
                    ' A failed conversion resets the property, so an Integer property read from a
                    ' "n/a" cell ends up 0, not its constructor value.
                    p.SetValue(objModel, Nothing, Nothing)
                Catch
                    Continue For
                End Try
            End Try
        Next
        Return objModel
    End Function

    ''' <summary>
    ''' data row convert object
    ''' </summary>
    ''' <param name="row">must DataRow</param>
    ''' <param name="className">model class name</param>
    ''' <param name="baseAssembly">current assembly</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Obsolete("use DataRowConvertObject instead")> _
    Public Shared Function DataTableConvertObject(ByVal row As DataRow, ByVal baseAssembly As Assembly, ByVal className As String) As Object
        ' The Assembly is used as given, with no loading step; className must be the full type
        ' name.
        Dim objType As Type = baseAssembly.GetType(className)
        Dim objModel As Object = baseAssembly.CreateInstance(className)

        '获得obj的描述属性集合
        Dim propCollection As PropertyDescriptorCollection = TypeDescriptor.GetProperties(objModel)

        Dim dic As New Hashtable
        dic = DataRowConvertHashtable(row)

        '遍历所有属性
        For Each prop As PropertyDescriptor In propCollection
            Dim p As PropertyInfo = Nothing
            '获取modelobj实例下的属性
            Try
                p = objType.GetProperty(prop.Name)
            Catch
                Continue For
            End Try
            '如果DataRow中存在具有相同名称的列
            Try
                If dic(prop.Name) IsNot Nothing Then
                    ' The cell value is converted to the declared property type, for example a
                    ' Decimal cell 3.0 to an Integer property as 3.
                    Dim targetType As Object = Convert.ChangeType(dic(prop.Name), p.PropertyType)
                    '设置modelobj中当前列属性的值
                    p.SetValue(objModel, targetType, Nothing)
                End If
            Catch
                Try
                    ' Fallback after a failed conversion or write; a second failure leaves the
                    ' property untouched.
                    p.SetValue(objModel, Nothing, Nothing)
                Catch
                    Continue For
                End Try
            End Try
        Next
        Return objModel
    End Function

    ''' <summary>
    ''' data row convert object
    ''' </summary>
    ''' <param name="row">must DataRow</param>
    ''' <param name="objModel">model object</param>
    ''' <returns>object</returns>
    ''' <remarks></remarks>
    Public Shared Function DataRowConvertObject(ByVal row As DataRow, ByVal objModel As Object) As Object
        '获得obj的描述属性集合
        Dim propCollection As PropertyDescriptorCollection = TypeDescriptor.GetProperties(objModel)

        Dim dic As New Hashtable
        dic = DataRowConvertHashtable(row)
        '获取modelobj类型,用于反射
        Dim objType As Type = Type.GetType(objModel.GetType().AssemblyQualifiedName)
        '遍历所有属性
        For Each prop As PropertyDescriptor In propCollection
            Dim p As PropertyInfo = Nothing
            '获取modelobj实例下的属性
            Try
                ' Properties that TypeDescriptor lists but GetProperty cannot resolve alone, such
                ' as overloaded indexers, are skipped here.
                p = objType.GetProperty(prop.Name)
            Catch
                Continue For
            End Try
            '如果DataRow中存在具有相同名称的列
            Try
                ' Unlike the older overloads, the test is whether the column exists, so a present
                ' column is always converted whatever it holds, while a property with no column
                ' keeps its value.
                If dic.ContainsKey(prop.Name) Then
                    ' Example: a column "Price" holding "12.5" fills a Double property Price with
                    ' 12.5; a DBNull cell fails most conversions and drops to the catch.
                    Dim targetType As Object = Convert.ChangeType(dic(prop.Name), p.PropertyType)
                    '设置modelobj中当前列属性的值
                    If TypeOf objModel Is ValueType Then p.SetValue(CType(objModel, ValueType), targetType, Nothing) Else p.SetValue(objModel, targetType, Nothing)
                End If
            Catch
                Try
                    ' The same value-type branch is kept for the fallback write of Nothing, so a
                    ' structure's field is reset inside the same box.
                    If TypeOf objModel Is ValueType Then p.SetValue(CType(objModel, ValueType), Nothing, Nothing) Else p.SetValue(objModel, Nothing, Nothing)
                Catch
                    Continue For
                End Try
            End Try
        Next
        ' Callers with a structure model must use this return value, since it carries the writes.
        Return objModel
    End Function

    ''' <summary>
    ''' data row convert object
    ''' </summary>
    ''' <param name="model">model object</param>
    ''' <param name="row">must DataRow</param>
    ''' <returns>object</returns>
    ''' <remarks></remarks>
    Public Shared Function DataRowConvertObject(Of T)(ByVal row As DataRow, ByVal model As T) As Object
        '获得obj的描述属性集合
        Dim propCollection As PropertyDescriptorCollection = TypeDescriptor.GetProperties(model)

        Dim dic As New Hashtable
        ' Same column map as the non-generic overload; the generic form only changes how a
        ' Structure model is handled.
        dic = DataRowConvertHashtable(row)
        '获取modelobj类型,用于反射
        Dim objType As Type = Type.GetType(model.GetType().AssemblyQualifiedName)
        ' Boxing once here matters for a Structure T: passing model straight to SetValue would box
        ' a fresh copy on every call and each write would be lost; for a class T this is the same
        ' reference as model.
        Dim boxedModel As Object = model
        '遍历所有属性
        For Each prop As PropertyDescriptor In propCollection
            Dim p As PropertyInfo = Nothing
            '获取modelobj实例下的属性
            Try
                p = objType.GetProperty(prop.Name)
            Catch
                Continue For
            End Try
            '如果DataRow中存在具有相同名称的列
            Try
                ' Only columns present in the row are applied; properties without a column keep
                ' their value in the returned object.
                If dic.ContainsKey(prop.Name) Then
                    ' Example: an Int64 cell 7 with an Integer property is converted to Integer 7
                    ' before being set.
                    Dim targetType As Object = Convert.ChangeType(dic(prop.Name), p.PropertyType)
                    '设置modelobj中当前列属性的值
                    If TypeOf boxedModel Is ValueType Then p.SetValue(CType(boxedModel, ValueType), targetType, Nothing) Else p.SetValue(boxedModel, targetType, Nothing)
                End If
            Catch
                Try
                    If TypeOf boxedModel Is ValueType Then p.SetValue(CType(boxedModel, ValueType), Nothing, Nothing) Else p.SetValue(boxedModel, Nothing, Nothing)
                Catch
                    Continue For
                End Try
            End Try
        Next
        ' When T is a Structure, each SetValue above acted on one boxed copy of model, and that
        ' copy is returned here.
        Return boxedModel
    End Function

    ''' <summary>
    ''' data row convert object
    ''' </summary>
    ''' <param name="row">must DataRow</param>
    ''' <param name="className">model class name</param>
    ''' <param name="AssemblyPath">assembly path</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function DataRowConvertObject(ByVal row As DataRow, ByVal AssemblyPath As String, ByVal className As String) As Object
        ' Each call loads the assembly from the path and creates a fresh model, so nothing is
        ' shared between calls.
        Dim BaseAssembly As Assembly = Assembly.LoadFrom(AssemblyPath)
        Dim objType As Type = BaseAssembly.GetType(className)
        ' CreateInstance uses the parameterless constructor; those values remain for properties
        ' whose column is missing.
        Dim objModel As Object = BaseAssembly.CreateInstance(className)

        '获得obj的描述属性集合
        Dim propCollection As PropertyDescriptorCollection = TypeDescriptor.GetProperties(objModel)

        Dim dic As New Hashtable
        dic = DataRowConvertHashtable(row)

        '遍历所有属性
        For Each prop As PropertyDescriptor In propCollection
            Dim p As PropertyInfo = Nothing
            '获取modelobj实例下的属性
            Try
                p = objType.GetProperty(prop.Name)
            Catch
                Continue For
            End Try
            '如果DataRow中存在具有相同名称的列
            Try
                ' Presence of the column is what counts, so a DBNull cell is still converted and,
                ' on failure, the property is reset to Nothing or zero.
                If dic.ContainsKey(prop.Name) Then
                    Dim targetType As Object = Convert.ChangeType(dic(prop.Name), p.PropertyType)
                    '设置modelobj中当前列属性的值
                    p.SetValue(objModel, targetType, Nothing)
                End If
            Catch
                Try
                    ' A property without a setter throws again here and is skipped.
                    p.SetValue(objModel, Nothing, Nothing)
                Catch
                    Continue For
                End Try
            End Try
        Next
        Return objModel
    End Function

    ''' <summary>
    ''' data row convert object
    ''' </summary>
    ''' <param name="row">must DataRow</param>
    ''' <param name="className">model class name</param>
    ''' <param name="baseAssembly">current assembly</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function DataRowConvertObject(ByVal row As DataRow, ByVal baseAssembly As Assembly, ByVal className As String) As Object
        Dim objType As Type = baseAssembly.GetType(className)
        ' The model is created from the given Assembly with its parameterless constructor;
        ' className must include the namespace.
        Dim objModel As Object = baseAssembly.CreateInstance(className)

        '获得obj的描述属性集合
        Dim propCollection As PropertyDescriptorCollection = TypeDescriptor.GetProperties(objModel)

        Dim dic As New Hashtable
        dic = DataRowConvertHashtable(row)

        '遍历所有属性
        For Each prop As PropertyDescriptor In propCollection
            Dim p As PropertyInfo = Nothing
            '获取modelobj实例下的属性
            Try
                p = objType.GetProperty(prop.Name)
            Catch
                Continue For
            End Try
            '如果DataRow中存在具有相同名称的列
            Try
                ' Columns missing from the row leave the property at its constructor value.
                If dic.ContainsKey(prop.Name) Then
                    ' Example: a String cell "True" with a Boolean property becomes True; "yes"
                    ' fails and the property is reset.
                    Dim targetType As Object = Convert.ChangeType(dic(prop.Name), p.PropertyType)
                    '设置modelobj中当前列属性的值
                    p.SetValue(objModel, targetType, Nothing)
                End If
            Catch
                Try
                    p.SetValue(objModel, Nothing, Nothing)
                Catch
                    Continue For
                End Try
            End Try
        Next
        Return objModel
    End Function
#End Region

#Region "!*Object To Object*!"
    ''' <summary>
    ''' object convert object
    ''' </summary>
    ''' <param name="objFrom">from object</param>
    ''' <param name="objTo">to object</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ObjectConvertObject(Of T, K)(ByVal objFrom As T, ByVal objTo As K) As K
        ' Property descriptors come from the runtime objects, so properties of a derived class are
        ' included even when T or K is a base type.
        Dim fromPropCollection As PropertyDescriptorCollection = TypeDescriptor.GetProperties(objFrom)
        Dim toPropCollection As PropertyDescriptorCollection = TypeDescriptor.GetProperties(objTo)

        ' Both runtime types are resolved by assembly-qualified name and used for the PropertyInfo
        ' lookups.
        Dim fromType As Type = Type.GetType(objFrom.GetType().AssemblyQualifiedName)
        Dim toType As Type = Type.GetType(objTo.GetType().AssemblyQualifiedName)

        For Each prop As PropertyDescriptor In fromPropCollection
            Dim fromProp As PropertyInfo = Nothing
            Try
                ' A source name that GetProperty cannot resolve alone, such as an overloaded
                ' indexer, is skipped with all its targets.
                fromProp = fromType.GetProperty(prop.Name)
            Catch
                Continue For
            End Try
            ' Every target descriptor is scanned for each source property, so the work is source
            ' count times target count lookups, and the name test below is the only link between
            ' the two objects.
            For Each prop1 As PropertyDescriptor In toPropCollection
                Dim toProp As PropertyInfo = Nothing
                Try
                    toProp = toType.GetProperty(prop1.Name)
                    ' Only equal names are copied; a property present on just one side is ignored.
                    ' Example: source Age = 5 as Integer and target Age as String give "5".
                    If fromProp.Name = toProp.Name Then
                        Dim fromValue As Object = fromProp.GetValue(objFrom, Nothing)
                        ' A value that already fits the target property is copied as it is; any
                        ' other value is converted to the target property's type. A value that is
                        ' not IConvertible, such as a List(Of T) for a String property, makes
                        ' ChangeType throw, and that property is skipped.
                        Dim targetValue As Object = If(fromValue Is Nothing OrElse toProp.PropertyType.IsInstanceOfType(fromValue), fromValue, Convert.ChangeType(fromValue, toProp.PropertyType))
                        Try
                            ' A value the target rejects, such as on a property without a setter,
                            ' falls back to setting Nothing; if that fails too, the inner loop
                            ' moves to the next target descriptor.
                            toProp.SetValue(objTo, targetValue, Nothing)
                        Catch
                            Try
                                toProp.SetValue(objTo, Nothing, Nothing)
                            Catch
                                Continue For
                            End Try
                        End Try
                    End If
                Catch
                End Try
            Next
        Next
        ' objTo itself is returned, with the matched properties written into it.
        Return objTo
    End Function
#End Region

#Region "!*Object TO DataTable*!"
    ''' <summary>
    ''' object convert DataTable
    ''' </summary>
    ''' <param name="objModel">model object</param>
    ''' <returns>DataTable</returns>
    ''' <remarks></remarks>
    Public Shared Function ObjectConvertDataTableWidthRow(ByVal objModel As Object) As DataTable
        ' Passes an empty name, so the table gets no TableName.
        Return ObjectConvertDataTableWidthRow(objModel, "")
    End Function

    ''' <summary>
    ''' object convert DataTable
    ''' </summary>
    ''' <param name="objModel">model object</param>
    ''' <param name="DataMember">DataTable.TableName</param>
    ''' <returns>DataTable</returns>
    ''' <remarks></remarks>
    Public Shared Function ObjectConvertDataTableWidthRow(ByVal objModel As Object, ByVal DataMember As String) As DataTable
        '获得obj的描述属性集合
        Dim propCollection As PropertyDescriptorCollection = TypeDescriptor.GetProperties(objModel)
        '获取modelobj类型,用于反射
        Dim objType As Type = Type.GetType(objModel.GetType().AssemblyQualifiedName)

        Dim dt As New DataTable
        ' VB compares Nothing equal to "", so a Nothing DataMember also leaves the table unnamed.
        If DataMember <> "" Then
            dt = New DataTable(DataMember)
        End If
        dt.Columns.Clear()

        '遍历所有属性
        For Each prop As PropertyDescriptor In propCollection
            Dim p As PropertyInfo = Nothing
            '获取modelobj实例下的属性
            Try
                ' A property skipped here gets no column; the row loop below skips it the same
                ' way.
                p = objType.GetProperty(prop.Name)
            Catch
                Continue For
            End Try
            ' Each column takes the property's declared type. DataSet columns cannot be typed
            ' Nullable(Of T), so a Nullable property gets a column of its underlying type.
            dt.Columns.Add(New DataColumn(prop.Name, If(Nullable.GetUnderlyingType(p.PropertyType), p.PropertyType)))
        Next
        '新建Table的一行数据
        Dim dr As DataRow = dt.NewRow
        '遍历所有属性
        For Each prop As PropertyDescriptor In propCollection
            ' Each cell write is guarded on its own: a value that does not fit its column is
            ' dropped, and that cell keeps the column default, DBNull.
            Try
                Dim p As PropertyInfo = Nothing
                '获取modelobj实例下的属性
                Try
                    p = objType.GetProperty(prop.Name)
                Catch
                    Continue For
                End Try
                ' Example: an object with Id = 3 and Name = "Ann" gives columns Id as Int32 and
                ' Name as String, and one row holding 3 and "Ann".
                dr(prop.Name) = p.GetValue(objModel, Nothing)
            Catch
            End Try
        Next
        '插入新数据行
        dt.Rows.Add(dr)
        ' The result always holds exactly one row.
        Return dt
    End Function

    ''' <summary>
    ''' objects convert DataTable
    ''' </summary>
    ''' <param name="objModel">model object</param>
    ''' <returns>DataTable</returns>
    ''' <remarks></remarks>
    Public Shared Function ObjectConvertDataTableWidthRows(ByVal objModel() As Object) As DataTable
        ' Passes an empty name, so the table gets no TableName.
        Return ObjectConvertDataTableWidthRows(objModel, "")
    End Function

    ''' <summary>
    ''' objects convert DataTable
    ''' </summary>
    ''' <param name="objModel">model object</param>
    ''' <param name="DataMember">DataTable.TableName</param>
    ''' <returns>DataTable</returns>
    ''' <remarks></remarks>
    Public Shared Function ObjectConvertDataTableWidthRows(ByVal objModel() As Object, ByVal DataMember As String) As DataTable
        Dim dt As New DataTable
        ' An empty array returns before DataMember is applied, so the result has no name and no
        ' columns even when a DataMember is given.
        If objModel.Length = 0 Then
            Return dt
        End If
        If DataMember <> "" Then
            dt = New DataTable(DataMember)
        End If
        dt.Columns.Clear()
        '获得obj的描述属性集合
        Dim propCollection As PropertyDescriptorCollection = TypeDescriptor.GetProperties(objModel(0))

        '遍历所有属性
        For Each prop As PropertyDescriptor In propCollection
            '获取modelobj类型,用于反射
            Dim objType As Type = Type.GetType(objModel(0).GetType().AssemblyQualifiedName)
            Dim p As PropertyInfo = Nothing
            '获取modelobj实例下的属性
            Try
                p = objType.GetProperty(prop.Name)
            Catch
                Continue For
            End Try
            ' Same column rule as the single-object method: declared property type, with
            ' Nullable(Of T) replaced by its underlying type.
            dt.Columns.Add(New DataColumn(prop.Name, If(Nullable.GetUnderlyingType(p.PropertyType), p.PropertyType)))
        Next
        '遍历所有行
        For row1 As Integer = 0 To objModel.Length - 1
            '新建Table的一行数据
            Dim dr As DataRow = dt.NewRow
            ' Each element's own descriptors are read, so elements of different classes can share
            ' the table where names match.
            Dim propCollection1 As PropertyDescriptorCollection = TypeDescriptor.GetProperties(objModel(row1))
            '遍历所有属性
            For Each prop1 As PropertyDescriptor In propCollection1
                Try
                    '获取modelobj类型,用于反射
                    Dim objType1 As Type = Type.GetType(objModel(row1).GetType().AssemblyQualifiedName)
                    Dim p1 As PropertyInfo = Nothing
                    '获取modelobj实例下的属性
                    Try
                        p1 = objType1.GetProperty(prop1.Name)
                    Catch
                        Continue For
                    End Try
                    ' A property not in the first element's schema makes the column lookup throw,
                    ' and the catch drops that value while the rest of the row is kept. Example:
                    ' for elements A with Id and B with Id and Extra, B's Extra is dropped.
                    dr(prop1.Name) = p1.GetValue(objModel(row1), Nothing)
                Catch
                End Try
            Next
            '插入新数据行
            dt.Rows.Add(dr)
        Next
        Return dt
    End Function
#End Region

#Region "!*Object Equal Object*!"
    ''' <summary>
    ''' compare two datamodel values equal
    ''' </summary>
    ''' <param name="Fristobj">object for compare</param>
    ''' <param name="Equalobj">object to compare</param>
    ''' <param name="errMethod">error methodname</param>
    ''' <returns>bool:result</returns>
    ''' <remarks>data compare</remarks>
    Public Shared Function ObjectDataEqual(ByVal Fristobj As Object, ByVal Equalobj As Object, ByRef errMethod As String) As Boolean
        '获得obj的描述属性集合
        Dim fristpropCollection As PropertyDescriptorCollection = TypeDescriptor.GetProperties(Fristobj)
        ' Both property sets are read, but only the first object's properties drive the comparison
        ' below.
        Dim equalpropCollection As PropertyDescriptorCollection = TypeDescriptor.GetProperties(Equalobj)
        '获取modelobj类型,用于反射
        Dim fristType As Type = Type.GetType(Fristobj.GetType().AssemblyQualifiedName)
        Dim equalType As Type = Type.GetType(Equalobj.GetType().AssemblyQualifiedName)
        '判断对象类型
        If Not fristType.Equals(equalType) Then
            errMethod = "object class not equal!"
            Return False
        End If
        '遍历所有属性
        For Each prop As PropertyDescriptor In fristpropCollection
            ' Since the types are equal, fp and ep describe the same property; ep is used only for
            ' its name in errMethod.
            Dim fp As PropertyInfo = fristType.GetProperty(prop.Name)
            Dim ep As PropertyInfo = equalType.GetProperty(prop.Name)
            Try
                Dim fristvalue As Object = fp.GetValue(Fristobj, Nothing)
                Dim equalvalue As Object = ep.GetValue(Equalobj, Nothing)
                ' Two Nothing values count as equal; one Nothing against a value is a difference
                ' named in errMethod.
                If fristvalue Is Nothing AndAlso equalvalue Is Nothing Then
                    Continue For
                ElseIf fristvalue Is Nothing AndAlso equalvalue IsNot Nothing Then
                    errMethod = ep.Name
                    Return False
                ElseIf fristvalue IsNot Nothing AndAlso equalvalue Is Nothing Then
                    errMethod = ep.Name
                    Return False
                ElseIf Not fristvalue.Equals(equalvalue) Then
                    errMethod = ep.Name
                    Return False
                End If
            Catch ex As Exception
                ' On any exception the result is False and errMethod keeps whatever value the
                ' caller passed in.
                Dim msg As String = ex.Message
                Return False
            End Try
        Next
        ' errMethod is cleared only when every property matched.
        errMethod = ""
        Return True
    End Function
#End Region

#Region "!*Collection Convert Collection*!"
#Region "**SortedList Convert**"
    ''' <summary>
    ''' sortedlist to Hashtable
    ''' </summary>
    ''' <param name="list">list</param>
    ''' <returns>Hashtable</returns>
    ''' <remarks></remarks>
    Public Shared Function SortedListConvertHashtable(ByVal list As SortedList) As Hashtable
        ' Entries are copied one at a time; each value is the same reference as in the SortedList,
        ' and the Hashtable does not keep the sorted order.
        Dim table As New Hashtable
        For Each key As Object In list.Keys
            table.Add(key, list(key))
        Next
        Return table
    End Function

    ''' <summary>
    ''' sortedlist to dictionary
    ''' </summary>
    ''' <param name="list">list</param>
    ''' <returns>dictionary</returns>
    ''' <remarks></remarks>
    Public Shared Function SortedListConvertDictionary(ByVal list As SortedList) As Dictionary(Of Object, Object)
        ' The Dictionary uses default key equality, so keys equal in the SortedList stay distinct
        ' here only if their Equals says so.
        Dim dictionary As New Dictionary(Of Object, Object)
        For Each key As Object In list.Keys
            dictionary.Add(key, list(key))
        Next
        Return dictionary
    End Function
#End Region

#Region "**Hashtable Convert**"
    ''' <summary>
    ''' Hashtable to SortedList
    ''' </summary>
    ''' <param name="table">table</param>
    ''' <returns>SortedList</returns>
    ''' <remarks></remarks>
    Public Shared Function HashtableConvertSortedList(ByVal table As Hashtable) As SortedList
        ' SortedList sorts keys with the default comparer as they are added, so all keys must be
        ' comparable with each other: Integer and String keys together make Add throw. Keys "b"
        ' and "a" come out as "a", "b".
        Dim list As New SortedList
        For Each key As Object In table.Keys
            list.Add(key, table(key))
        Next
        Return list
    End Function

    ''' <summary>
    ''' Hashtable to Dictionary
    ''' </summary>
    ''' <param name="table">table</param>
    ''' <returns>dictionary</returns>
    ''' <remarks></remarks>
    Public Shared Function HashtableConvertDictionary(ByVal table As Hashtable) As Dictionary(Of Object, Object)
        ' Order follows the Hashtable's enumeration, which is not defined; values are the same
        ' references.
        Dim dictionary As New Dictionary(Of Object, Object)
        For Each key As Object In table.Keys
            dictionary.Add(key, table(key))
        Next
        Return dictionary
    End Function
#End Region

#Region "**Dictionary Convert**"
    ''' <summary>
    ''' dictionary to Hashtable
    ''' </summary>
    ''' <param name="dictionary">dictionary</param>
    ''' <returns>Hashtable</returns>
    ''' <remarks></remarks>
    Public Shared Function DictionaryConvertHashtable(ByVal dictionary As Dictionary(Of Object, Object)) As Hashtable
        ' Hashtable accepts Nothing values, so every Dictionary entry can be copied as it is.
        Dim hTable As New Hashtable
        For Each key As Object In dictionary.Keys
            hTable.Add(key, dictionary(key))
        Next
        Return hTable
    End Function

    ''' <summary>
    ''' dictionary to SortedList
    ''' </summary>
    ''' <param name="dictionary">dictionary</param>
    ''' <returns>SortedList</returns>
    ''' <remarks></remarks>
    Public Shared Function DictionaryConvertSortedList(ByVal dictionary As Dictionary(Of Object, Object)) As SortedList
        ' Same comparer rule as the Hashtable version: keys of mixed types that cannot be compared
        ' make Add throw.
        Dim list As New SortedList
        For Each key As Object In dictionary.Keys
            list.Add(key, dictionary(key))
        Next
        Return list
    End Function
#End Region
#End Region

#Region "!*DataRow to Collection*!"


#Region "**Hashtable Convert**"
    ''' <summary>
    ''' dataRow convert Hashtable
    ''' </summary>
    ''' <param name="SourceRow">source row</param>
    ''' <returns>hashtable</returns>
    ''' <remarks></remarks>
    Public Shared Function DataRowConvertHashtable(ByVal SourceRow As DataRow) As Hashtable
        Dim hTable As New Hashtable
        Dim Previews As IList = SourceRow.ItemArray
        ' column(i) ends up holding the name of the column at position i; IndexOf gives back i
        ' because names are unique in a table, so the array lines up with ItemArray.
        Dim column() As Object = New Object(SourceRow.Table.Columns.Count - 1) {}
        For i As Integer = 0 To SourceRow.Table.Columns.Count - 1
            Dim c As DataColumn = SourceRow.Table.Columns(i)
            column(SourceRow.Table.Columns.IndexOf(c.ColumnName)) = c.ColumnName
        Next
        ' Example: a row with Id = 7 and Name = "Ann" gives {"Id": 7, "Name": "Ann"}; a null cell
        ' is stored as DBNull.Value, not Nothing.
        For i As Integer = 0 To Previews.Count - 1
            ' A repeated key overwrites the earlier value instead of making Add throw.
            If hTable.ContainsKey(column(i).ToString) Then
                hTable(column(i).ToString) = Previews(i)
            Else
                hTable.Add(column(i).ToString, Previews(i))
            End If
        Next
        Return hTable
    End Function

    ''' <summary>
    ''' object convert Hashtable
    ''' </summary>
    ''' <param name="objModel">model object</param>
    ''' <returns>Hashtable</returns>
    ''' <remarks></remarks>
    Public Shared Function ObjectConvertHashtable(ByVal objModel As Object) As Hashtable
        '获得obj的描述属性集合
        Dim propCollection As PropertyDescriptorCollection = TypeDescriptor.GetProperties(objModel)
        ' Keys are property names and values are the current property values, Nothing included.
        Dim table As New Hashtable
        '获取modelobj类型,用于反射
        Dim objType As Type = Type.GetType(objModel.GetType().AssemblyQualifiedName)
        '遍历所有属性
        For Each prop As PropertyDescriptor In propCollection
            Try
                Dim p As PropertyInfo = Nothing
                '获取modelobj实例下的属性
                Try
                    p = objType.GetProperty(prop.Name)
                Catch
                    Continue For
                End Try
                ' Add throws on a repeated name and the catch keeps the first value; an indexed
                ' property throws in GetValue, as it needs arguments, and is left out.
                table.Add(prop.Name, p.GetValue(objModel, Nothing))
            Catch

            End Try
        Next
        Return table
    End Function

    ''' <summary>
    ''' Hashtable to object
    ''' </summary>
    ''' <param name="hTable">collection</param>
    ''' <param name="objModel">model object</param>
    ''' <returns>object</returns>
    ''' <remarks></remarks>
    Public Shared Function HashtableConvertObject(ByVal hTable As Hashtable, ByVal objModel As Object) As Object
        '获得obj的描述属性集合
        Dim propCollection As PropertyDescriptorCollection = TypeDescriptor.GetProperties(objModel)
        '获取modelobj类型,用于反射
        Dim objType As Type = Type.GetType(objModel.GetType().AssemblyQualifiedName)
        '遍历所有属性
        For Each prop As PropertyDescriptor In propCollection
            Dim p As PropertyInfo = Nothing
            '获取modelobj实例下的属性
            Try
                p = objType.GetProperty(prop.Name)
            Catch
                Continue For
            End Try
            '如果hash中存在具有相同名称的列
            Try
                ' The Hashtable returns Nothing for a missing key, so both absent keys and Nothing
                ' values leave the property as it was.
                If hTable(prop.Name) IsNot Nothing Then
                    ' Example: {"Age": "42"} fills an Integer Age with 42; {"Age": "abc"} throws
                    ' and the catch resets Age to 0.
                    Dim targetType As Object = Convert.ChangeType(hTable(prop.Name), p.PropertyType)
                    '设置modelobj中当前列属性的值
                    p.SetValue(objModel, targetType, Nothing)
                End If
            Catch
                Try
                    ' A property without a setter fails here too and is skipped.
                    p.SetValue(objModel, Nothing, Nothing)
                Catch
                    Continue For
                End Try
            End Try
        Next
        ' The instance passed in is filled in place and returned.
        Return objModel
    End Function

    ''' <summary>
    ''' Hashtable to object
    ''' </summary>
    ''' <param name="hTable">collection</param>
    ''' <param name="className">model class name</param>
    ''' <param name="AssemblyPath">assembly path</param>
    ''' <returns>object</returns>
    ''' <remarks></remarks>
    Public Shared Function HashtableConvertObject(ByVal hTable As Hashtable, ByVal AssemblyPath As String, ByVal className As String) As Object
        ' Loads the assembly from the path on each call and creates a fresh instance of the full
        ' type name.
        Dim BaseAssembly As Assembly = Assembly.LoadFrom(AssemblyPath)
        Dim objType As Type = BaseAssembly.GetType(className)
        Dim objModel As Object = BaseAssembly.CreateInstance(className)

        '获得obj的描述属性集合
        Dim propCollection As PropertyDescriptorCollection = TypeDescriptor.GetProperties(objModel)

        '遍历所有属性
        For Each prop As PropertyDescriptor In propCollection
            Dim p As PropertyInfo = Nothing
            '获取modelobj实例下的属性
            Try
                p = objType.GetProperty(prop.Name)
            Catch
                Continue For
            End Try
            '如果hash中存在具有相同名称的列
            Try
                ' Keys absent from the table leave the property at its constructor value.
                If hTable(prop.Name) IsNot Nothing Then
                    Dim targetType As Object = Convert.ChangeType(hTable(prop.Name), p.PropertyType)
                    '设置modelobj中当前列属性的值
                    p.SetValue(objModel, targetType, Nothing)
                End If
            Catch
                Try
                    ' After a failed conversion, a value-type property becomes its zero value and
                    ' a reference property Nothing.
                    p.SetValue(objModel, Nothing, Nothing)
                Catch
                    Continue For
                End Try
            End Try
        Next
        Return objModel
    End Function

    ''' <summary>
    ''' Hashtable to object
    ''' </summary>
    ''' <param name="hTable">collection</param>
    ''' <param name="className">model class name</param>
    ''' <param name="baseAssembly">current assembly</param>
    ''' <returns>object</returns>
    ''' <remarks></remarks>
    Public Shared Function HashtableConvertObject(ByVal hTable As Hashtable, ByVal baseAssembly As Assembly, ByVal className As String) As Object
        Dim objType As Type = baseAssembly.GetType(className)
        ' The model comes from the given Assembly's parameterless constructor.
        Dim objModel As Object = baseAssembly.CreateInstance(className)

        '获得obj的描述属性集合
        Dim propCollection As PropertyDescriptorCollection = TypeDescriptor.GetProperties(objModel)

        '遍历所有属性
        For Each prop As PropertyDescriptor In propCollection
            Dim p As PropertyInfo = Nothing
            '获取modelobj实例下的属性
            Try
                p = objType.GetProperty(prop.Name)
            Catch
                Continue For
            End Try
            '如果hash中存在具有相同名称的列
            Try
                If hTable(prop.Name) IsNot Nothing Then
                    ' Example: a Double 2.7 converted to an Integer property gives 3, since
                    ' Convert rounds to the nearest even number.
                    Dim targetType As Object = Convert.ChangeType(hTable(prop.Name), p.PropertyType)
                    '设置modelobj中当前列属性的值
                    p.SetValue(objModel, targetType, Nothing)
                End If
            Catch
                Try
                    p.SetValue(objModel, Nothing, Nothing)
                Catch
                    Continue For
                End Try
            End Try
        Next
        Return objModel
    End Function

    ''' <summary>
    ''' Hashtable convert DataTable
    ''' </summary>
    ''' <param name="hTable">collection</param>
    ''' <returns>DataTable</returns>
    ''' <remarks></remarks>
    Public Shared Function HashtableConvertDataTableWidthRow(ByVal hTable As Hashtable) As DataTable
        ' Passes an empty name, so the table gets no TableName.
        Return HashtableConvertDataTableWidthRow(hTable, "")
    End Function

    ''' <summary>
    ''' Hashtable to DataTable
    ''' </summary>
    ''' <param name="hTable">collection</param>
    ''' <param name="DataMember">DataTable.TableName</param>
    ''' <returns>DataTable</returns>
    ''' <remarks></remarks>
    Public Shared Function HashtableConvertDataTableWidthRow(ByVal hTable As Hashtable, ByVal DataMember As String) As DataTable
        Dim dt As New DataTable
        If DataMember <> "" Then
            dt = New DataTable(DataMember)
        End If
        dt.Columns.Clear()
        ' Each key becomes one column typed by its value's runtime type, so every value must be
        ' non-Nothing, since GetType is called on it; two keys with the same ToString text make
        ' Columns.Add throw.
        For Each prop As Object In hTable.Keys
            ' DBNull's base type is Object, so a DBNull value gets an Object column instead of a
            ' DBNull one. Example: {"Id": 1, "Note": DBNull.Value} gives Id as Int32 and Note as
            ' Object.
            If hTable(prop).GetType.ToString = "System.DBNull" Then
                dt.Columns.Add(New DataColumn(prop.ToString, hTable(prop).GetType.BaseType))
            Else
                dt.Columns.Add(New DataColumn(prop.ToString, hTable(prop).GetType))
            End If
        Next
        ' 新建Table的一行数据
        Dim dr As DataRow = dt.NewRow
        Dim propname As String
        ' 遍历所有键
        For Each prop As Object In hTable.Keys
            propname = prop.ToString
            ' 设置当前列的值
            dr(propname) = hTable(prop)
        Next
        ' 插入新数据行
        dt.Rows.Add(dr)
        ' The result always holds one row; column order follows the Hashtable's enumeration.
        Return dt
    End Function

    ''' <summary>
    ''' dataequal
    ''' </summary>
    ''' <param name="Fristobj">object for compare</param>
    ''' <param name="Equalobj">object to compare</param>
    ''' <param name="errMethod">error methodname</param>
    ''' <returns>bool:result</returns>
    ''' <remarks>data compare</remarks>
    Public Shared Function HashtableDataEqual(ByVal Fristobj As Hashtable, ByVal Equalobj As Hashtable, ByRef errMethod As String) As Boolean
        ' Only the keys of Fristobj are walked, so entries found only in Equalobj are not
        ' reported: {a=1} compared with {a=1, b=2} returns True.
        For Each Key As Object In Fristobj.Keys
            ' Fristobj cannot be Nothing while its keys are being walked, so this test passes and,
            ' of the branches below, only a Nothing Equalobj or unequal values return False.
            If Not Fristobj Is Nothing OrElse Not Equalobj Is Nothing Then
                If Fristobj Is Nothing AndAlso Not Equalobj Is Nothing Then
                    errMethod = Key.ToString
                    Return False
                ElseIf Not Fristobj Is Nothing AndAlso Equalobj Is Nothing Then
                    errMethod = Key.ToString
                    Return False
                ElseIf Not Object.Equals(Fristobj(Key), Equalobj(Key)) Then
                    errMethod = Key.ToString
                    Return False
                End If
            End If
        Next
        ' errMethod is cleared only after every key matched; on failure it holds the key's text.
        errMethod = ""
        Return True
    End Function
#End Region

#Region "**SortedList Convert**"
    ''' <summary>
    ''' dataRow convert SortedList
    ''' </summary>
    ''' <param name="SourceRow">source row</param>
    ''' <returns>SortedList</returns>
    ''' <remarks></remarks>
    Public Shared Function DataRowConvertSortedList(ByVal SourceRow As DataRow) As SortedList
        ' The result is sorted by column name, not kept in column order.
        Dim list As New SortedList
        Dim Previews As IList = SourceRow.ItemArray
        Dim column() As Object = New Object(SourceRow.Table.Columns.Count - 1) {}
        ' Builds the position-to-name array the same way as DataRowConvertHashtable.
        For i As Integer = 0 To SourceRow.Table.Columns.Count - 1
            column(SourceRow.Table.Columns.IndexOf(SourceRow.Table.Columns(i).ColumnName)) = SourceRow.Table.Columns(i).ColumnName
        Next
        For i As Integer = 0 To Previews.Count - 1
            ' Example: columns Name then Id give the list Id, Name; DBNull cells stay
            ' DBNull.Value.
            list.Add(column(i).ToString, Previews(i))
        Next
        Return list
    End Function

    ''' <summary>
    ''' object convert SortedList
    ''' </summary>
    ''' <param name="objModel">model object</param>
    ''' <returns>SortedList</returns>
    ''' <remarks></remarks>
    Public Shared Function ObjectConvertSortedList(ByVal objModel As Object) As SortedList
        '获得obj的描述属性集合
        Dim propCollection As PropertyDescriptorCollection = TypeDescriptor.GetProperties(objModel)
        ' Keys are sorted property names; values may be Nothing.
        Dim list As New SortedList
        '获取modelobj类型,用于反射
        Dim objType As Type = Type.GetType(objModel.GetType().AssemblyQualifiedName)
        '遍历所有属性
        For Each prop As PropertyDescriptor In propCollection
            Try
                Dim p As PropertyInfo = Nothing
                '获取modelobj实例下的属性
                Try
                    p = objType.GetProperty(prop.Name)
                Catch
                    Continue For
                End Try
                ' Add throws on a repeated name, and the catch keeps the first; an indexed
                ' property fails in GetValue and is left out.
                list.Add(prop.Name, p.GetValue(objModel, Nothing))
            Catch

            End Try
        Next
        Return list
    End Function

    ''' <summary>
    ''' SortedList to object
    ''' </summary>
    ''' <param name="hTable">collection</param>
    ''' <param name="objModel">model object</param>
    ''' <returns>object</returns>
    ''' <remarks></remarks>
    Public Shared Function SortedListConvertObject(ByVal hTable As SortedList, ByVal objModel As Object) As Object
        '获得obj的描述属性集合
        Dim propCollection As PropertyDescriptorCollection = TypeDescriptor.GetProperties(objModel)
        '获取modelobj类型,用于反射
        Dim objType As Type = Type.GetType(objModel.GetType().AssemblyQualifiedName)
        '遍历所有属性
        For Each prop As PropertyDescriptor In propCollection
            Dim p As PropertyInfo = Nothing
            '获取modelobj实例下的属性
            Try
                p = objType.GetProperty(prop.Name)
            Catch
                Continue For
            End Try
            '如果hash中存在具有相同名称的列
            Try
                ' The SortedList indexer returns Nothing for a missing key, so absent keys and
                ' Nothing values leave the property as it was.
                If hTable(prop.Name) IsNot Nothing Then
                    ' Example: {"Count": "5"} fills an Integer Count with 5.
                    Dim targetType As Object = Convert.ChangeType(hTable(prop.Name), p.PropertyType)
                    '设置modelobj中当前列属性的值
                    p.SetValue(objModel, targetType, Nothing)
                End If
            Catch
                Try
                    ' A failed conversion resets the property; a property without a setter is then
                    ' skipped.
                    p.SetValue(objModel, Nothing, Nothing)
                Catch
                    Continue For
                End Try
            End Try
        Next
        Return objModel
    End Function

    ''' <summary>
    ''' SortedList to object
    ''' </summary>
    ''' <param name="hTable">collection</param>
    ''' <param name="className">model class name</param>
    ''' <param name="AssemblyPath">assembly path</param>
    ''' <returns>object</returns>
    ''' <remarks></remarks>
    Public Shared Function SortedListConvertObject(ByVal hTable As SortedList, ByVal AssemblyPath As String, ByVal className As String) As Object
        ' The assembly is loaded from the path and a fresh instance is made on every call.
        Dim BaseAssembly As Assembly = Assembly.LoadFrom(AssemblyPath)
        Dim objType As Type = BaseAssembly.GetType(className)
        Dim objModel As Object = BaseAssembly.CreateInstance(className)

        '获得obj的描述属性集合
        Dim propCollection As PropertyDescriptorCollection = TypeDescriptor.GetProperties(objModel)

        '遍历所有属性
        For Each prop As PropertyDescriptor In propCollection
            Dim p As PropertyInfo = Nothing
            '获取modelobj实例下的属性
            Try
                p = objType.GetProperty(prop.Name)
            Catch
                Continue For
            End Try
            '如果hash中存在具有相同名称的列
            Try
                ' Properties with no key keep their constructor values.
                If hTable(prop.Name) IsNot Nothing Then
                    Dim targetType As Object = Convert.ChangeType(hTable(prop.Name), p.PropertyType)
                    '设置modelobj中当前列属性的值
                    p.SetValue(objModel, targetType, Nothing)
                End If
            Catch
                Try
                    p.SetValue(objModel, Nothing, Nothing)
                Catch
                    Continue For
                End Try
            End Try
        Next
        Return objModel
    End Function

    ''' <summary>
    ''' SortedList to object
    ''' </summary>
    ''' <param name="hTable">collection</param>
    ''' <param name="className">model class name</param>
    ''' <param name="baseAssembly">current assembly</param>
    ''' <returns>object</returns>
    ''' <remarks></remarks>
    Public Shared Function SortedListConvertObject(ByVal hTable As SortedList, ByVal baseAssembly As Assembly, ByVal className As String) As Object
        Dim objType As Type = baseAssembly.GetType(className)
        ' Created from the given Assembly; className must include the namespace.
        Dim objModel As Object = baseAssembly.CreateInstance(className)

        '获得obj的描述属性集合
        Dim propCollection As PropertyDescriptorCollection = TypeDescriptor.GetProperties(objModel)

        '遍历所有属性
        For Each prop As PropertyDescriptor In propCollection
            Dim p As PropertyInfo = Nothing
            '获取modelobj实例下的属性
            Try
                p = objType.GetProperty(prop.Name)
            Catch
                Continue For
            End Try
            '如果hash中存在具有相同名称的列
            Try
                ' A Nothing value and a missing key are treated alike and skip the property.
                If hTable(prop.Name) IsNot Nothing Then
                    Dim targetType As Object = Convert.ChangeType(hTable(prop.Name), p.PropertyType)
                    '设置modelobj中当前列属性的值
                    p.SetValue(objModel, targetType, Nothing)
                End If
            Catch
                Try
                    p.SetValue(objModel, Nothing, Nothing)
                Catch
                    Continue For
                End Try
            End Try
        Next
        Return objModel
    End Function

    ''' <summary>
    ''' SortedList convert DataTable
    ''' </summary>
    ''' <param name="hTable">SortedList</param>
    ''' <returns>DataTable</returns>
    ''' <remarks></remarks>
    Public Shared Function SortedListConvertDataTableWidthRow(ByVal hTable As SortedList) As DataTable
        ' Passes an empty name, so the table gets no TableName.
        Return SortedListConvertDataTableWidthRow(hTable, "")
    End Function

    ''' <summary>
    ''' SortedList to DataTable
    ''' </summary>
    ''' <param name="hTable">SortedList</param>
    ''' <param name="DataMember">DataTable.TableName</param>
    ''' <returns>DataTable</returns>
    ''' <remarks></remarks>
    Public Shared Function SortedListConvertDataTableWidthRow(ByVal hTable As SortedList, ByVal DataMember As String) As DataTable
        Dim dt As New DataTable
        If DataMember <> "" Then
            dt = New DataTable(DataMember)
        End If
        dt.Columns.Clear()
        ' Keys come in sorted order, so columns do too: keys Name and Id give columns Id, Name.
        ' Values must be non-Nothing, since each one's type names its column.
        For Each prop As Object In hTable.Keys
            ' A DBNull value gets an Object column.
            If hTable(prop).GetType.ToString = "System.DBNull" Then
                dt.Columns.Add(New DataColumn(prop.ToString, hTable(prop).GetType.BaseType))
            Else
                dt.Columns.Add(New DataColumn(prop.ToString, hTable(prop).GetType))
            End If
        Next
        ' 新建Table的一行数据
        Dim dr As DataRow = dt.NewRow
        Dim propname As String
        ' 遍历所有键
        For Each prop As Object In hTable.Keys
            propname = prop.ToString
            ' 设置当前列的值
            dr(propname) = hTable(prop)
        Next
        ' 插入新数据行
        dt.Rows.Add(dr)
        ' The result always holds a single row.
        Return dt
    End Function

    ''' <summary>
    ''' dataequal
    ''' </summary>
    ''' <param name="Fristobj">object for compare</param>
    ''' <param name="Equalobj">object to compare</param>
    ''' <param name="errMethod">error methodname</param>
    ''' <returns>bool:result</returns>
    ''' <remarks>data compare</remarks>
    Public Shared Function SortedListDataEqual(ByVal Fristobj As SortedList, ByVal Equalobj As SortedList, ByRef errMethod As String) As Boolean
        For Each Key As Object In Fristobj.Keys
            ' Fristobj is not Nothing while it is being walked, so only a Nothing Equalobj or
            ' unequal values lead to False.
            If Not Fristobj Is Nothing OrElse Not Equalobj Is Nothing Then
                If Fristobj Is Nothing AndAlso Not Equalobj Is Nothing Then
                    errMethod = Key.ToString
                    Return False
                ElseIf Not Fristobj Is Nothing AndAlso Equalobj Is Nothing Then
                    errMethod = Key.ToString
                    Return False
                ElseIf Not Object.Equals(Fristobj(Key), Equalobj(Key)) Then
                    errMethod = Key.ToString
                    Return False
                End If
            End If
        Next
        ' errMethod is cleared only when all keys of Fristobj matched.
        errMethod = ""
        Return True
    End Function
#End Region

#Region "**Dictionary Convert**"
    ''' <summary>
    ''' dataRow convert Dictionary
    ''' </summary>
    ''' <param name="SourceRow">source row</param>
    ''' <returns>Dictionary</returns>
    ''' <remarks></remarks>
    Public Shared Function DataRowConvertDictionary(ByVal SourceRow As DataRow) As Dictionary(Of Object, Object)
        ' Keys are column names and values the cell contents, DBNull included.
        Dim dictionary As New Dictionary(Of Object, Object)
        Dim Previews As IList = SourceRow.ItemArray
        Dim column() As Object = New Object(SourceRow.Table.Columns.Count - 1) {}
        For i As Integer = 0 To SourceRow.Table.Columns.Count - 1
            column(SourceRow.Table.Columns.IndexOf(SourceRow.Table.Columns(i).ColumnName)) = SourceRow.Table.Columns(i).ColumnName
        Next
        For i As Integer = 0 To Previews.Count - 1
            ' Add throws on a repeated key; column names in a DataTable are unique, so one entry
            ' is made per column.
            dictionary.Add(column(i).ToString, Previews(i))
        Next
        Return dictionary
    End Function

    ''' <summary>
    ''' object convert Dictionary
    ''' </summary>
    ''' <param name="objModel">model object</param>
    ''' <returns>Dictionary</returns>
    ''' <remarks></remarks>
    Public Shared Function ObjectConvertDictionary(ByVal objModel As Object) As Dictionary(Of Object, Object)
        '获得obj的描述属性集合
        Dim propCollection As PropertyDescriptorCollection = TypeDescriptor.GetProperties(objModel)
        ' Keys are property names and values the current property values.
        Dim dictionary As New Dictionary(Of Object, Object)
        '获取modelobj类型,用于反射
        Dim objType As Type = Type.GetType(objModel.GetType().AssemblyQualifiedName)
        '遍历所有属性
        For Each prop As PropertyDescriptor In propCollection
            Try
                Dim p As PropertyInfo = Nothing
                '获取modelobj实例下的属性
                Try
                    p = objType.GetProperty(prop.Name)
                Catch
                    Continue For
                End Try
                ' A repeated name or an indexed property throws and is left out by the catch.
                dictionary.Add(prop.Name, p.GetValue(objModel, Nothing))
            Catch

            End Try
        Next
        Return dictionary
    End Function

    ''' <summary>
    ''' dictionary to object
    ''' </summary>
    ''' <param name="hTable">collection</param>
    ''' <param name="objModel">model object</param>
    ''' <returns>object</returns>
    ''' <remarks></remarks>
    Public Shared Function DictionaryConvertObject(ByVal hTable As Dictionary(Of Object, Object), ByVal objModel As Object) As Object
        '获得obj的描述属性集合
        Dim propCollection As PropertyDescriptorCollection = TypeDescriptor.GetProperties(objModel)
        '获取modelobj类型,用于反射
        Dim objType As Type = Type.GetType(objModel.GetType().AssemblyQualifiedName)
        '遍历所有属性
        For Each prop As PropertyDescriptor In propCollection
            Dim p As PropertyInfo = Nothing
            '获取modelobj实例下的属性
            Try
                p = objType.GetProperty(prop.Name)
            Catch
                Continue For
            End Try
            '如果hash中存在具有相同名称的列
            Try
                ' Unlike the Hashtable and SortedList versions, the Dictionary indexer throws
                ' KeyNotFoundException for a missing key, so the key is tested first and
                ' properties absent from the dictionary keep their current value.
                If hTable.ContainsKey(prop.Name) AndAlso hTable(prop.Name) IsNot Nothing Then
                    ' Example: {"Name": 12} fills a String Name with "12".
                    Dim targetType As Object = Convert.ChangeType(hTable(prop.Name), p.PropertyType)
                    '设置modelobj中当前列属性的值
                    p.SetValue(objModel, targetType, Nothing)
                End If
            Catch
                Try
                    ' A conversion or write failure resets the property; a property without a
                    ' setter is skipped.
                    p.SetValue(objModel, Nothing, Nothing)
                Catch
                    Continue For
                End Try
            End Try
        Next
        Return objModel
    End Function

    ''' <summary>
    ''' dictionary to object
    ''' </summary>
    ''' <param name="hTable">collection</param>
    ''' <param name="className">model class name</param>
    ''' <param name="AssemblyPath">assembly path</param>
    ''' <returns>object</returns>
    ''' <remarks></remarks>
    Public Shared Function DictionaryConvertObject(ByVal hTable As Dictionary(Of Object, Object), ByVal AssemblyPath As String, ByVal className As String) As Object
        Dim BaseAssembly As Assembly = Assembly.LoadFrom(AssemblyPath)
        Dim objType As Type = BaseAssembly.GetType(className)
        Dim objModel As Object = BaseAssembly.CreateInstance(className)

        '获得obj的描述属性集合
        Dim propCollection As PropertyDescriptorCollection = TypeDescriptor.GetProperties(objModel)

        '遍历所有属性
        For Each prop As PropertyDescriptor In propCollection
            Dim p As PropertyInfo = Nothing
            '获取modelobj实例下的属性
            Try
                p = objType.GetProperty(prop.Name)
            Catch
                Continue For
            End Try
            '如果hash中存在具有相同名称的列
            Try
                ' Here the key is not tested, so a property with no key throws in the Dictionary
                ' indexer and goes to the catch, which sets it to Nothing, or zero for a value
                ' type.
                If hTable(prop.Name) IsNot Nothing Then
                    Dim targetType As Object = Convert.ChangeType(hTable(prop.Name), p.PropertyType)
                    '设置modelobj中当前列属性的值
                    p.SetValue(objModel, targetType, Nothing)
                End If
            Catch
                Try
                    ' Also reached for every property missing from the dictionary, as noted above.
                    p.SetValue(objModel, Nothing, Nothing)
                Catch
                    Continue For
                End Try
            End Try
        Next
        Return objModel
    End Function

    ''' <summary>
    ''' dictionary to object
    ''' </summary>
    ''' <param name="hTable">collection</param>
    ''' <param name="className">model class name</param>
    ''' <param name="baseAssembly">current assembly</param>
    ''' <returns>object</returns>
    ''' <remarks></remarks>
    Public Shared Function DictionaryConvertObject(ByVal hTable As Dictionary(Of Object, Object), ByVal baseAssembly As Assembly, ByVal className As String) As Object
        Dim objType As Type = baseAssembly.GetType(className)
        ' Created from the given Assembly with the parameterless constructor.
        Dim objModel As Object = baseAssembly.CreateInstance(className)

        '获得obj的描述属性集合
        Dim propCollection As PropertyDescriptorCollection = TypeDescriptor.GetProperties(objModel)

        '遍历所有属性
        For Each prop As PropertyDescriptor In propCollection
            Dim p As PropertyInfo = Nothing
            '获取modelobj实例下的属性
            Try
                p = objType.GetProperty(prop.Name)
            Catch
                Continue For
            End Try
            '如果hash中存在具有相同名称的列
            Try
                ' A missing key is skipped, so properties with no key keep their constructor
                ' values.
                If hTable.ContainsKey(prop.Name) AndAlso hTable(prop.Name) IsNot Nothing Then
                    ' Example: {"Active": "False"} fills a Boolean Active with False.
                    Dim targetType As Object = Convert.ChangeType(hTable(prop.Name), p.PropertyType)
                    '设置modelobj中当前列属性的值
                    p.SetValue(objModel, targetType, Nothing)
                End If
            Catch
                Try
                    p.SetValue(objModel, Nothing, Nothing)
                Catch
                    Continue For
                End Try
            End Try
        Next
        Return objModel
    End Function

    ''' <summary>
    ''' dictionary convert DataTable
    ''' </summary>
    ''' <param name="hTable">dictionary</param>
    ''' <returns>DataTable</returns>
    ''' <remarks></remarks>
    Public Shared Function DictionaryConvertDataTableWidthRow(ByVal hTable As Dictionary(Of Object, Object)) As DataTable
        ' Passes an empty name, so the table gets no TableName.
        Return DictionaryConvertDataTableWidthRow(hTable, "")
    End Function

    ''' <summary>
    ''' dictionary to DataTable
    ''' </summary>
    ''' <param name="hTable">dictionary</param>
    ''' <param name="DataMember">DataTable.TableName</param>
    ''' <returns>DataTable</returns>
    ''' <remarks></remarks>
    Public Shared Function DictionaryConvertDataTableWidthRow(ByVal hTable As Dictionary(Of Object, Object), ByVal DataMember As String) As DataTable
        Dim dt As New DataTable
        If DataMember <> "" Then
            dt = New DataTable(DataMember)
        End If
        dt.Columns.Clear()
        For Each prop As Object In hTable.Keys
            ' Values must be non-Nothing, since each one's type sets its column type; DBNull
            ' values get an Object column.
            If hTable(prop).GetType.ToString = "System.DBNull" Then
                dt.Columns.Add(New DataColumn(prop.ToString, hTable(prop).GetType.BaseType))
            Else
                dt.Columns.Add(New DataColumn(prop.ToString, hTable(prop).GetType))
            End If
        Next
        ' 新建Table的一行数据
        Dim dr As DataRow = dt.NewRow
        Dim propname As String
        ' 遍历所有键
        For Each prop As Object In hTable.Keys
            propname = prop.ToString
            ' 设置当前列的值
            dr(propname) = hTable(prop)
        Next
        ' 插入新数据行
        dt.Rows.Add(dr)
        ' The result always holds one row.
        Return dt
    End Function

    ''' <summary>
    ''' dataequal
    ''' </summary>
    ''' <param name="Fristobj">object for compare</param>
    ''' <param name="Equalobj">object to compare</param>
    ''' <param name="errMethod">error methodname</param>
    ''' <returns>bool:result</returns>
    ''' <remarks>data compare</remarks>
    Public Shared Function DictionaryDataEqual(ByVal Fristobj As Dictionary(Of Object, Object), ByVal Equalobj As Dictionary(Of Object, Object), ByRef errMethod As String) As Boolean
        ' Only the keys of Fristobj are checked. A key missing from Equalobj counts as a
        ' difference.
        For Each Key As Object In Fristobj.Keys
            ' Fristobj is not Nothing inside its own enumeration, so only a Nothing Equalobj or a
            ' failed key check returns False.
            If Not Fristobj Is Nothing OrElse Not Equalobj Is Nothing Then
                If Fristobj Is Nothing AndAlso Not Equalobj Is Nothing Then
                    errMethod = Key.ToString
                    Return False
                ElseIf Not Fristobj Is Nothing AndAlso Equalobj Is Nothing Then
                    errMethod = Key.ToString
                    Return False
                ElseIf Not Equalobj.ContainsKey(Key) OrElse Not Object.Equals(Fristobj(Key), Equalobj(Key)) Then
                    errMethod = Key.ToString
                    Return False
                End If
            End If
        Next
        ' errMethod is cleared only when every key matched.
        errMethod = ""
        Return True
    End Function
#End Region
#End Region

#Region "!*Reflect Method*!"

#Region "**Set list**"
    Public Shared Function EvalMethod(ByVal objModel As Object, ByVal methodName As String, ByVal list As SortedList, ByRef returnobj As Object) As Object()
        Dim args As Object()
        ' An empty list gives a zero-length array, which suits a method with no parameters.
        ReDim args(list.Keys.Count - 1)
        For k As Integer = 0 To list.Count - 1
            ' Arguments are taken by index, that is in sorted key order, not insertion order.
            ' Example: string keys "10" and "9" sort "10" first, so that value is the first
            ' argument.
            args(k) = list.GetByIndex(k)
        Next
        Try
            Dim objType As Type = Type.GetType(objModel.GetType().AssemblyQualifiedName)
            ' Looked up by name alone: GetMethod throws AmbiguousMatchException for an overloaded
            ' name, and a name with no public method gives Nothing, which makes Invoke throw.
            Dim aMethod As MethodInfo = objType.GetMethod(methodName)
            ' returnobj receives the method's return value, Nothing for a Sub; an exception inside
            ' the method arrives wrapped in TargetInvocationException.
            returnobj = aMethod.Invoke(objModel, args)
        Catch ex As Exception
            Throw ex
        End Try
        ' Invoke writes ByRef parameters back into args, so the returned array carries their new
        ' values.
        Return args
    End Function

    Public Shared Function EvalMethodWithTypes(ByVal objModel As Object, ByVal methodName As String, ByVal list As SortedList, ByRef returnobj As Object) As Object()
        Dim args As Object()
        ReDim args(list.Keys.Count - 1)
        Dim types() As Type
        ReDim types(list.Keys.Count - 1)
        For k As Integer = 0 To list.Count - 1
            args(k) = list.GetByIndex(k)
            ' Parameter types are taken from each value's runtime type, so every value must be
            ' non-Nothing, since GetType is called on it.
            types(k) = list.GetByIndex(k).GetType
        Next
        Try
            Dim objType As Type = Type.GetType(objModel.GetType().AssemblyQualifiedName)
            ' Matching by types picks one overload. Example: values 1 and "x" select a method
            ' taking Integer and String.
            Dim aMethod As MethodInfo = objType.GetMethod(methodName, types)
            returnobj = aMethod.Invoke(objModel, args)
        Catch ex As Exception
            Throw ex
        End Try
        ' Returns args, holding any ByRef results written back by Invoke.
        Return args
    End Function

    Public Shared Function EvalMethodWithTypes(ByVal objModel As Object, ByVal methodName As String, ByVal list As SortedList, ByRef returnobj As Object, ByVal modifers() As ParameterModifier) As Object()
        Dim types() As Type
        ReDim types(list.Keys.Count - 1)
        Dim args As Object()
        ReDim args(list.Keys.Count - 1)
        For k As Integer = 0 To list.Count - 1
            args(k) = list.GetByIndex(k)
            ' Same rule as above: Nothing values cannot supply a type.
            types(k) = list.GetByIndex(k).GetType
        Next
        Try
            Dim objType As Type = Type.GetType(objModel.GetType().AssemblyQualifiedName)
            ' The modifiers are passed straight to GetMethod along with the types.
            Dim aMethod As MethodInfo = objType.GetMethod(methodName, types, modifers)
            returnobj = aMethod.Invoke(objModel, args)
        Catch ex As Exception
            Throw ex
        End Try
        Return args
    End Function

    Public Shared Function EvalMethod(ByVal AssemblyPath As String, ByVal className As String, ByVal methodName As String, ByVal list As SortedList, ByRef returnobj As Object) As Object()
        Dim args As Object()
        ReDim args(list.Keys.Count - 1)
        For k As Integer = 0 To list.Count - 1
            args(k) = list.GetByIndex(k)
        Next
        Try
            ' Each call loads the assembly and creates a new instance, so instance state does not
            ' carry over between calls.
            Dim BaseAssembly As Assembly = Assembly.LoadFrom(AssemblyPath)
            Dim objType As Type = BaseAssembly.GetType(className)
            ' CreateInstance needs a parameterless constructor and the full type name.
            Dim objModel As Object = BaseAssembly.CreateInstance(className)
            ' Overloaded names throw AmbiguousMatchException here; the overload below takes
            ' explicit types.
            Dim aMethod As MethodInfo = objType.GetMethod(methodName)
            returnobj = aMethod.Invoke(objModel, args)
        Catch ex As Exception
            Throw ex
        End Try
        ' The array holds ByRef results written back by Invoke.
        Return args
    End Function

    Public Shared Function EvalMethod(ByVal AssemblyPath As String, ByVal className As String, ByVal methodName As String, ByVal list As SortedList, ByRef returnobj As Object, ByVal types As Type()) As Object()
        Dim args As Object()
        ReDim args(list.Keys.Count - 1)
        For k As Integer = 0 To list.Count - 1
            args(k) = list.GetByIndex(k)
        Next
        Try
            Dim BaseAssembly As Assembly = Assembly.LoadFrom(AssemblyPath)
            Dim objType As Type = BaseAssembly.GetType(className)
            Dim objModel As Object = BaseAssembly.CreateInstance(className)
            ' The caller supplies types, so values may be Nothing as long as the types select the
            ' method.
            Dim aMethod As MethodInfo = objType.GetMethod(methodName, types)
            returnobj = aMethod.Invoke(objModel, args)
        Catch ex As Exception
            Throw ex
        End Try
        Return args
    End Function

    Public Shared Function EvalMethod(ByVal baseAssembly As Assembly, ByVal className As String, ByVal methodName As String, ByVal list As SortedList, ByRef returnobj As Object) As Object()
        Dim args As Object()
        ReDim args(list.Keys.Count - 1)
        For k As Integer = 0 To list.Count - 1
            args(k) = list.GetByIndex(k)
        Next
        Try
            Dim objType As Type = baseAssembly.GetType(className)
            ' A fresh instance from the given Assembly is the target of each call.
            Dim objModel As Object = baseAssembly.CreateInstance(className)
            Dim aMethod As MethodInfo = objType.GetMethod(methodName)
            ' returnobj receives the method's result.
            returnobj = aMethod.Invoke(objModel, args)
        Catch ex As Exception
            Throw ex
        End Try
        Return args
    End Function

    Public Shared Function EvalMethod(ByVal baseAssembly As Assembly, ByVal className As String, ByVal methodName As String, ByVal list As SortedList, ByRef returnobj As Object, ByVal types As Type()) As Object()
        Dim args As Object()
        ReDim args(list.Keys.Count - 1)
        For k As Integer = 0 To list.Count - 1
            args(k) = list.GetByIndex(k)
        Next
        Try
            Dim objType As Type = baseAssembly.GetType(className)
            Dim objModel As Object = baseAssembly.CreateInstance(className)
            ' Explicit types select among overloads of methodName.
            Dim aMethod As MethodInfo = objType.GetMethod(methodName, types)
            returnobj = aMethod.Invoke(objModel, args)
        Catch ex As Exception
            Throw ex
        End Try
        Return args
    End Function
#End Region

#Region "**Set Hashtable**"
    <Obsolete()> _
    Public Shared Function EvalMethod(ByVal objModel As Object, ByVal methodName As String, ByVal table As Hashtable, ByRef returnobj As Object) As Object()
        Dim list As New SortedList
        ' The Hashtable is turned into a SortedList first, so arguments follow sorted key order;
        ' keys of mixed types that cannot be compared make that step throw.
        list = HashtableConvertSortedList(table)
        Dim args() As Object
        ReDim args(list.Keys.Count - 1)
        For k As Integer = 0 To list.Count - 1
            args(k) = list.GetByIndex(k)
        Next
        Try
            Dim objType As Type = Type.GetType(objModel.GetType().AssemblyQualifiedName)
            Dim aMethod As MethodInfo = objType.GetMethod(methodName)
            ' Looked up by name only; an overloaded name throws AmbiguousMatchException.
            returnobj = aMethod.Invoke(objModel, args)
        Catch ex As Exception
            Throw ex
        End Try
        Return args
    End Function

    <Obsolete()> _
    Public Shared Function EvalMethod(ByVal objModel As Object, ByVal methodName As String, ByVal table As Hashtable, ByRef returnobj As Object, ByVal types As Type()) As Object()
        Dim list As New SortedList
        ' Arguments follow sorted key order, as in the overload above.
        list = HashtableConvertSortedList(table)
        Dim args() As Object
        ReDim args(list.Keys.Count - 1)
        For k As Integer = 0 To list.Count - 1
            args(k) = list.GetByIndex(k)
        Next
        Try
            Dim objType As Type = Type.GetType(objModel.GetType().AssemblyQualifiedName)
            ' The given types decide which overload is called.
            Dim aMethod As MethodInfo = objType.GetMethod(methodName, types)
            returnobj = aMethod.Invoke(objModel, args)
        Catch ex As Exception
            Throw ex
        End Try
        Return args
    End Function

    <Obsolete()> _
    Public Shared Function EvalMethod(ByVal AssemblyPath As String, ByVal className As String, ByVal methodName As String, ByVal table As Hashtable, ByRef returnobj As Object) As Object()
        Dim list As New SortedList
        ' Keys are sorted before they become arguments; insertion order is not used.
        list = HashtableConvertSortedList(table)
        Dim args() As Object
        ReDim args(list.Keys.Count - 1)
        For k As Integer = 0 To list.Count - 1
            args(k) = list.GetByIndex(k)
        Next
        Try
            Dim BaseAssembly As Assembly = Assembly.LoadFrom(AssemblyPath)
            Dim objType As Type = BaseAssembly.GetType(className)
            ' A new instance is created from the loaded assembly on every call.
            Dim objModel As Object = BaseAssembly.CreateInstance(className)
            Dim aMethod As MethodInfo = objType.GetMethod(methodName)
            returnobj = aMethod.Invoke(objModel, args)
        Catch ex As Exception
            Throw ex
        End Try
        Return args
    End Function

    <Obsolete()> _
    Public Shared Function EvalMethod(ByVal AssemblyPath As String, ByVal className As String, ByVal methodName As String, ByVal table As Hashtable, ByRef returnobj As Object, ByVal types As Type()) As Object()
        Dim list As New SortedList
        ' Keys are sorted first, so argument order is key order.
        list = HashtableConvertSortedList(table)
        Dim args() As Object
        ReDim args(list.Keys.Count - 1)
        For k As Integer = 0 To list.Count - 1
            args(k) = list.GetByIndex(k)
        Next
        Try
            Dim BaseAssembly As Assembly = Assembly.LoadFrom(AssemblyPath)
            Dim objType As Type = BaseAssembly.GetType(className)
            Dim objModel As Object = BaseAssembly.CreateInstance(className)
            ' Explicit types select the overload.
            Dim aMethod As MethodInfo = objType.GetMethod(methodName, types)
            returnobj = aMethod.Invoke(objModel, args)
        Catch ex As Exception
            Throw ex
        End Try
        Return args
    End Function

    <Obsolete()> _
    Public Shared Function EvalMethod(ByVal baseAssembly As Assembly, ByVal className As String, ByVal methodName As String, ByVal table As Hashtable, ByRef returnobj As Object) As Object()
        Dim list As New SortedList
        ' Argument order is sorted key order.
        list = HashtableConvertSortedList(table)
        Dim args() As Object
        ReDim args(list.Keys.Count - 1)
        For k As Integer = 0 To list.Count - 1
            args(k) = list.GetByIndex(k)
        Next
        Try
            Dim objType As Type = baseAssembly.GetType(className)
            ' A new instance from the given Assembly receives the call.
            Dim objModel As Object = baseAssembly.CreateInstance(className)
            Dim aMethod As MethodInfo = objType.GetMethod(methodName)
            returnobj = aMethod.Invoke(objModel, args)
        Catch ex As Exception
            Throw ex
        End Try
        Return args
    End Function

    <Obsolete()> _
    Public Shared Function EvalMethod(ByVal baseAssembly As Assembly, ByVal className As String, ByVal methodName As String, ByVal table As Hashtable, ByRef returnobj As Object, ByVal types As Type()) As Object()
        Dim list As New SortedList
        ' Keys are sorted before becoming arguments.
        list = HashtableConvertSortedList(table)
        Dim args() As Object
        ReDim args(list.Keys.Count - 1)
        For k As Integer = 0 To list.Count - 1
            args(k) = list.GetByIndex(k)
        Next
        Try
            Dim objType As Type = baseAssembly.GetType(className)
            Dim objModel As Object = baseAssembly.CreateInstance(className)
            ' The given types select which overload is invoked.
            Dim aMethod As MethodInfo = objType.GetMethod(methodName, types)
            returnobj = aMethod.Invoke(objModel, args)
        Catch ex As Exception
            Throw ex
        End Try
        ' Returns the argument array, holding any ByRef results.
        Return args
    End Function
#End Region

#End Region

End Class
End Namespace
