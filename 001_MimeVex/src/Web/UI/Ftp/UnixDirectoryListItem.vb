Imports System.Text.RegularExpressions

Namespace Web.UI.Ftp

	''' <summary>
	''' The unix directory list item will parse the unix style 
	''' directory item response. 
	''' </summary>
	Public Class UnixDirectoryListItem
		Inherits DirectoryListItem

		' Permission prefixes and the symbolic link separator
		Private Const directoryPermission As String = "d"
		Private Const linkPermission As String = "l"
		Private Const softLinkSeparator As String = "->"

		' Member variables
		Private myGroup As String
		Private myInodes As Long
		Private myOwner As String
		Private myPermissions As String

		''' <summary>
		''' Creates a new unix directory item given the response returned from
		''' an FTP server.
		''' </summary>
		''' <param name="permissions">File permissions</param>
		''' <param name="inodes">iNode data</param>
		''' <param name="owner">Owner of the file or directory</param>
		''' <param name="group">Owner group</param>
		''' <param name="date">Date string</param>
		''' <param name="time">Time string</param>
		''' <param name="name">Full name of the file or directory.</param>
		Public Sub New( _
			ByVal permissions As String, _
			ByVal inodes As Long, _
			ByVal owner As String, _
			ByVal group As String, _
			ByVal size As Long, _
			ByVal [date] As String, _
			ByVal time As String, _
			ByVal name As String _
			)
			' The base receives the name without any link target, and the target separately.
			MyBase.New(GetName(name), _
				GetItemType(permissions), _
				[date], _
				time, _
				size, _
				GetSoftLink(name))
			Me.myPermissions = permissions
			Me.myInodes = inodes
			Me.myOwner = owner
			Me.myGroup = group
		End Sub

		''' <summary>
		''' Only the first character decides the type, in either case. For example, "drwxr-xr-x" is
		''' a Directory and "lrwxrwxrwx" is a SoftLink. Anything else counts as a File.
		''' </summary>
		Private Shared Function GetItemType(ByVal permissions As String) As DirectoryListItemType
			If permissions.ToLower().StartsWith(UnixDirectoryListItem.directoryPermission) Then
				Return DirectoryListItemType.Directory
			End If
			If permissions.ToLower().StartsWith(UnixDirectoryListItem.linkPermission) Then
				Return DirectoryListItemType.SoftLink
			End If
			Return DirectoryListItemType.File
		End Function

		''' <summary>
		''' A name such as "a -&gt; b" gives "a". A name with no "-&gt;", or with more than one, is
		''' returned unchanged.
		''' </summary>
		Private Shared Function GetName(ByVal name As String) As String
			Dim splitter As Regex = New Regex(UnixDirectoryListItem.softLinkSeparator)
			Dim splitNames As String() = splitter.Split(name)
			If splitNames.Length = 2 Then
				Return splitNames(0).Trim()
			End If
			Return name
		End Function

		''' <summary>
		''' Returns the part after "-&gt;" only when there is exactly one separator, and Nothing
		''' otherwise.
		''' </summary>
		Private Shared Function GetSoftLink(ByVal name As String) As String
			Dim splitter As Regex = New Regex(UnixDirectoryListItem.softLinkSeparator)
			Dim splitNames As String() = splitter.Split(name)
			If splitNames.Length = 2 Then
				Return splitNames(1).Trim()
			End If
			Return Nothing
		End Function

		''' <value>Returns the group of the file or directory</value>
		Public Overridable ReadOnly Property Group() As String
			Get
				Return (Me.myGroup)
			End Get
		End Property

		''' <value>Returns the inodes of the file or directory</value>
		Public Overridable ReadOnly Property Inodes() As Long
			Get
				Return (Me.myInodes)
			End Get
		End Property

		''' <value>Returns the file owner</value>
		Public Overridable ReadOnly Property Owner() As String
			Get
				Return (Me.myOwner)
			End Get
		End Property

		''' <value>Returns the file permissions</value>
		Public Overridable ReadOnly Property Permissions() As String
			Get
				Return (Me.myPermissions)
			End Get
		End Property

	End Class

End Namespace
