Imports System
Imports System.IO 'StringReader
Imports System.Text 'StringBuilder

Namespace Mail.Imap
	''' <summary>
	''' Holds the fields of one IMAP body structure part. The fields are Friend, so code in the same
	''' assembly fills them, and outside callers only read them through the read-only properties
	''' below. Strings start empty and numbers start at zero, so a field that is never set reads as
	''' "" or 0 instead of Nothing.
	''' </summary>
	Public Class BodyStructurePart
		Public Sub New()
		End Sub
		''' <summary>
		''' Friend and writable inside the assembly, so a parser can assign these directly while the
		''' public surface stays read-only.
		''' </summary>
		Friend bodyLines_ As Integer = 0
		Friend bodySize_ As Integer = 0
		Friend boundary_ As String = ""
		Friend contentDescription_ As String = ""
		Friend contentDisposition_ As String = ""
		''' <summary>
		''' Each instance creates its own collection once and never replaces it. The property
		''' returns this same object, so callers can change its contents even though the property is
		''' read-only.
		''' </summary>
		Private contentDispValuePairs_ As New ValuePairCollection()
		Friend contentID_ As String = ""
		Friend contentLanguage_ As String = ""
		Friend contentSubType_ As String = ""
		Friend contentTransEncoding_ As String = ""
		Friend contentType_ As String = ""
		Private contentTypeValuePairs_ As New ValuePairCollection()
		Friend md5_ As String = ""
		''' <summary>
		''' Stays False unless assembly code sets it; nothing in this class sets it from other
		''' fields.
		''' </summary>
		Friend multiPartGroup_ As Boolean = False
		''' <summary>
		''' Created empty per instance and exposed as a live reference through Nodes, so added items
		''' stay attached to this part.
		''' </summary>
		Private nodes_ As New BodyStructurePartCollection()
		Friend partID_ As String = ""

		Public ReadOnly Property BodyLines() As Integer
			Get
				Return bodyLines_
			End Get
		End Property

		Public ReadOnly Property BodySize() As Integer
			Get
				Return bodySize_
			End Get
		End Property

		Public ReadOnly Property Boundary() As String
			Get
				Return boundary_
			End Get
		End Property

		Public ReadOnly Property ContentDescription() As String
			Get
				Return contentDescription_
			End Get
		End Property

		Public ReadOnly Property ContentDisposition() As String
			Get
				Return contentDisposition_
			End Get
		End Property

		Public ReadOnly Property ContentDispValuePairs() As ValuePairCollection
			Get
				Return contentDispValuePairs_
			End Get
		End Property

		Public ReadOnly Property ContentID() As String
			Get
				Return contentID_
			End Get
		End Property

		Public ReadOnly Property ContentLanguage() As String
			Get
				Return contentLanguage_
			End Get
		End Property

		Public ReadOnly Property ContentSubType() As String
			Get
				Return contentSubType_
			End Get
		End Property

		Public ReadOnly Property ContentTransEncoding() As String
			Get
				Return contentTransEncoding_
			End Get
		End Property

		Public ReadOnly Property ContentType() As String
			Get
				Return contentType_
			End Get
		End Property

		Public ReadOnly Property ContentTypeValuePairs() As ValuePairCollection
			Get
				Return contentTypeValuePairs_
			End Get
		End Property

		Public ReadOnly Property MD5() As String
			Get
				Return md5_
			End Get
		End Property

		Public ReadOnly Property MultiPartGroup() As Boolean
			Get
				Return multiPartGroup_
			End Get
		End Property

		Public ReadOnly Property Nodes() As BodyStructurePartCollection
			Get
				Return nodes_
			End Get
		End Property

		Public ReadOnly Property PartID() As String
			Get
				Return partID_
			End Get
		End Property
	End Class

End Namespace
