' Holds grid rows as XML under one node through CollectionSerializer, and fills that node from a
' bound DataTable or DataSet. DataBind picks a DataView (the table's own, or a DataSet table
' chosen by DataMember) and takes a pipe-separated list of its column names. IEnumerableToXml then
' writes each row as an ntb:e element inside a root element. GetCompressedXml runs that XML
' through the embedded CompressToAttributes stylesheet. The inner XML of the result's first child
' replaces this node's content. Source, and DataMember for a multi-table DataSet, must be set
' before DataBind is called.
Option Strict On
Option Explicit On
Imports MimeVex.Web.UI.XGrid
Imports MimeVex.Web.UI.XGrid.Foundation
Imports System.ComponentModel
Imports System.Collections
Imports System.Data
Imports System.Xml
Imports System.IO

Namespace Web.UI.XGrid.Components.Model
	Public Class Rows
		Inherits CollectionSerializer
		Public Sub New(ByVal Node As XmlNode)
			MyBase.New(Node, ComponentModelFactory.GetInstance)
		End Sub
		Friend Sub DataBind()
            ' TypeOf is False for Nothing, so a null source throws here, as does any source that
            ' does not implement IListSource.
            If TypeOf Source Is IListSource = False Then
                Throw New Exception("Cannot call databind when data source is null or unsupported. Check the documentation for what types of data objects to bind to.")
            End If

            If Source Is Nothing Then
                Throw New NullReferenceException("Cannot call databind when the datasource is null.")
            End If

            Dim hsu As System.Web.HttpServerUtility = Nothing
            Dim ddf As XmlDocument = Nothing

            If TypeOf Source Is DataTable Then
                Dim dt As DataTable = CType(Source, DataTable)
                ' make sure we are getting the precompressed field info from the current DataView's table
                Dim compressedFields As String = Me.GetDataViewCompressedFieldInfo(dt.DefaultView)


                ddf = New XmlDocument
                ddf.LoadXml(Me.GetCompressedXml(IEnumerableToXml(CType(Source, DataTable).DefaultView, compressedFields, Nothing, "en", hsu)))
            End If

            If TypeOf Source Is DataSet Then
                Dim ds As DataSet = CType(Source, DataSet)
                Dim dt As DataTable
                ' A non-empty DataMember selects the table by name; otherwise the first table is
                ' used.
                If Not DataMember Is Nothing AndAlso Not DataMember = "" Then
                    dt = ds.Tables(DataMember)
                Else
                    dt = ds.Tables(0)
                End If
                ' With two or more tables and no DataMember, binding stops here rather than using
                ' the first table.
                If ds.Tables.Count > 1 Then
                    If DataMember Is Nothing OrElse "" = DataMember Then
                        Throw New Exception("If there is more than one table in your dataset, you must define the DataMember property to specify which table to use.")
                    End If
                End If
                If ds.Tables.Count < 1 Then
                    Throw New Exception("There are no tables in the datasource.")
                End If

                Dim compressedFields As String = Me.GetDataViewCompressedFieldInfo(dt.DefaultView, Nothing)
                ddf = New XmlDocument
                ddf.LoadXml(Me.GetCompressedXml(IEnumerableToXml(dt.DefaultView, compressedFields, Nothing, "en", hsu)))
            End If
            ' Only the children of the transformed root are copied, so the wrapper element itself
            ' never becomes part of this node.
            Me.XmlNode.InnerXml = ddf.FirstChild.InnerXml
            Me.UpdateCapacity()
        End Sub
		''' <summary>
		''' An empty input returns an empty string without loading the stylesheet. Otherwise the
		''' stylesheet is read from the assembly's resources on every call, and the output is
		''' written to a memory stream and read back as text.
		''' </summary>
		Private Function GetCompressedXml(ByVal sXml As String) As String
			Try
				If sXml.CompareTo("") = 0 Then
					Return ""
				End If
				Dim trans As New Xsl.XslTransform
				Dim reader As New XmlTextReader(New StringReader(GetResourceContents("xsl.CompressToAttributes.xsl")))
				trans.Load(reader, Nothing, New Security.Policy.Evidence)

				Dim args As New Xsl.XsltArgumentList
				' Registers this instance under the urn:HttpServer namespace, so the stylesheet
				' can call its public methods as extension functions.
				args.AddExtensionObject("urn:HttpServer", Me)

				Using ms As New MemoryStream
					Dim output As TextWriter = New StreamWriter(ms)
					Dim tw As New XmlTextWriter(output)
					Dim xp As New XPath.XPathDocument(New StringReader(sXml))
					trans.Transform(xp, args, tw, Nothing)
					' The stream must be rewound after writing, or ReadToEnd would start at the
					' end and return nothing.
					ms.Position = 0
					Dim r As TextReader = New StreamReader(ms)
					Dim result As String = CType(r.ReadToEnd(), String)
					r.Close()
					Return result
				End Using
			Catch aEX As ArgumentNullException
				Throw aEX
			Catch xEX As XmlException
				Throw xEX
			Catch ioEx As IOException
				Throw ioEx
			Catch oex As OutOfMemoryException
				Throw oex
			End Try
		End Function

		''' <summary>
		''' Joins the column names with "|" and removes the trailing separator; columns Id and Name
		''' give "Id|Name". A table with no columns makes Remove receive index -1 and throw.
		''' </summary>
		Private Function GetDataViewCompressedFieldInfo(ByVal dv As DataView) As String
			Dim results As String = String.Empty
			Dim col As DataColumn
			For Each col In dv.Table.Columns
				results &= col.ColumnName & "|"
			Next
			Return results.Remove(results.Length - 1, 1)
		End Function
		''' <summary>
		''' Gives the same result as the one-argument overload; LocaleConverter is not read.
		''' </summary>
		Private Function GetDataViewCompressedFieldInfo(ByVal dv As DataView, ByVal LocaleConverter As Object) As String
			Dim results As String = String.Empty
			Dim col As DataColumn
			For Each col In dv.Table.Columns
				results &= col.ColumnName & "|"
			Next
			Return results.Remove(results.Length - 1, 1)
		End Function
		''' <summary>
		''' Looks the resource up under the root namespace, e.g. "xsl.CompressToAttributes.xsl"
		''' becomes "MimeVex.Web.UI.XGrid.xsl.CompressToAttributes.xsl". A missing resource throws.
		''' An IOException while reading returns an empty string.
		''' </summary>
		Friend Shared Function GetResourceContents(ByVal resourceName As String) As String
			Dim retval As String = String.Empty

			'Get the current assembly
			Dim prefix As String = "MimeVex.Web.UI.XGrid"
			'Load resource from embedded resource file - make sure the resource file name is fully qualified (including namespace)
			Dim s As Stream = System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream(prefix & "." & resourceName)
			If s Is Nothing Then
				Throw New Exception(resourceName & " could not be loaded from the DLL correctly.")
			End If
			Dim sr As New StreamReader(s)
			Try
				retval = sr.ReadToEnd()
			Catch IOEX As IO.IOException
				'If we have problem reading the text we still want to close the sr
			Finally
				sr.Close()
			End Try
			Return retval
		End Function

		''' <summary>
		''' A null sequence returns an empty string. Otherwise the root element carries the field
		''' list, the language and the grid namespace declaration, and each item becomes one ntb:e
		''' element.
		''' </summary>
		Private Shared Function IEnumerableToXml(ByVal rows As IEnumerable, ByVal preCompressedFieldTag As String, ByVal LocaleConverter As Object, ByVal DataLanguage As String, ByVal hsu As System.Web.HttpServerUtility) As String
			If rows Is Nothing Then
				Return ""
			End If
			Dim results As New StringWriter
			Dim writer As New System.Web.UI.HtmlTextWriter(results)

			writer.WriteBeginTag("root")
			writer.WriteAttribute("fields", preCompressedFieldTag)
			writer.WriteAttribute("xml:lang", DataLanguage)
			writer.WriteAttribute("xmlns:" & XmlNamespace.Prefix, XmlNamespace.Uri)

			writer.Write(">")

			Dim e As IEnumerator = rows.GetEnumerator

			'Since a datareader is unable to move back only forward we 
			'need a special check to see if it has rows
			If TypeOf rows Is IDataReader OrElse e.MoveNext Then

				'Datareader throws not implemented exception
				Try : e.Reset()
				Catch nex As NotSupportedException
				End Try

				' The loop ends at the first Nothing item, so any later items are not written.
				While e.MoveNext AndAlso Not e.Current Is Nothing

					writer.WriteFullBeginTag("ntb:e")

					Dim instance As ICustomTypeDescriptor
					Dim entry As DictionaryEntry

					' DataRowView items take this branch, and each column becomes its own element.
					' EncodeLocalName makes a display name like "Unit Price" a valid tag,
					' "Unit_x0020_Price".
					If TypeOf (e.Current) Is ICustomTypeDescriptor Then
						instance = CType(e.Current, ICustomTypeDescriptor)
						For Each prop As PropertyDescriptor In instance.GetProperties()
							writer.WriteFullBeginTag(XmlConvert.EncodeLocalName(prop.DisplayName))
							writer.Write(XmlEncode((prop.GetValue(instance).ToString)))
							writer.WriteEndTag(XmlConvert.EncodeLocalName(prop.DisplayName))
						Next

					ElseIf TypeOf (e.Current) Is DictionaryEntry Then

						'Hashtable support
						entry = CType(e.Current, DictionaryEntry)
						writer.WriteFullBeginTag("Key")
						writer.Write(XmlEncode((entry.Key.ToString)))
						writer.WriteEndTag("Key")

						writer.WriteFullBeginTag("Value")
						writer.Write(XmlEncode((entry.Value.ToString)))
						writer.WriteEndTag("Value")

					Else
						' Any other item is written as a single Value element holding its ToString
						' text.
						writer.WriteFullBeginTag("Value")
						writer.Write(XmlEncode(e.Current.ToString))
						writer.WriteEndTag("Value")
					End If

					writer.WriteEndTag("ntb:e")
				End While
			End If

			writer.WriteEndTag("root")

			Return results.ToString
		End Function
		''' <summary>
		''' "&amp;" is replaced first so that the entities added by the later replacements are not
		''' escaped again; "a&lt;b" becomes "a&amp;lt;b", not "a&amp;amp;lt;b". Whitespace becomes
		''' character references so it survives parsing; "a b" becomes "a&amp;#32;b".
		''' </summary>
		Friend Shared Function XmlEncode(ByVal [String] As String) As String
			'get encoded reserved xml characters
			[String] = [String].Replace("&", "&amp;")
			[String] = [String].Replace("'", "&apos;")
			[String] = [String].Replace(Chr(34), "&quot;")
			[String] = [String].Replace("<", "&lt;")
			[String] = [String].Replace(">", "&gt;")

			'encode carriage returns, as the parser sees them as white space
			[String] = [String].Replace(Chr(13), "&#13;")

			'encode line feeds, as the parser sees them as white space
			[String] = [String].Replace(Chr(10), "&#10;")

			'encode tabs, as the parser sees them as white space
			[String] = [String].Replace(Chr(9), "&#9;")

			'encode spaces, as the parser sees them as white space
			[String] = [String].Replace(Chr(32), "&#32;")

			Return [String]
		End Function

		<Testing.Test("value")> _
		Friend Property DataMember() As String
			Get
				Return m_DataMember
			End Get
			Set(ByVal Value As String)
				m_DataMember = Value
			End Set
		End Property
		''' <summary>
		''' The name of the DataSet table that DataBind uses; it is ignored for a DataTable source.
		''' </summary>
		Private m_DataMember As String
		''' <summary>
		''' The stored item is cast to Row, so an item of any other type raises an
		''' InvalidCastException.
		''' </summary>
		Default Public ReadOnly Property Item(ByVal index As Integer) As Row
			Get
				Return CType(getItem(index), Model.Row)

			End Get

		End Property

		''' <summary>
		''' Can hold any object, but DataBind only converts a DataTable or a DataSet.
		''' </summary>
		Private m_DataSource As Object
		Friend Property Source() As Object
			Set(ByVal value As Object)
				m_DataSource = value
			End Set
			Get
				Return m_DataSource
			End Get
		End Property


	End Class

End Namespace
