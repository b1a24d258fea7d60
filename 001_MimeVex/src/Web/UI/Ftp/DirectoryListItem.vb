' Holds one entry of a directory listing. Its name, kind, date and time text, size and link target
' are fixed at construction and exposed read-only. Sort passes a private comparer to Array.Sort,
' which orders entries by kind first and then by name within a kind. DateTime is not stored; it is
' worked out on each read from the raw date and time strings. Subclasses supply all fields through
' the single constructor.
Namespace Web.UI.Ftp
    Public MustInherit Class DirectoryListItem
        ''' <summary>
        ''' The softLink argument may be Nothing; the MS-DOS entry always passes Nothing.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal itemType As DirectoryListItemType, ByVal [date] As String, ByVal time As String, ByVal size As Long, ByVal softLink As String)
            Me.m_name = name
            Me.m_itemType = itemType
            Me.m_date = [date]
            Me.m_time = time
            Me.m_size = size
            Me.m_softLink = softLink
        End Sub

        Private Class DirectoryListItemComparer
            Implements Collections.IComparer
            ''' <summary>
            ''' Entries of the same kind compare by Name, so files "b" and "a" give a positive
            ''' result and "a" sorts first. Entries of different kinds ignore the name: a file
            ''' "a.txt" against a directory "z" returns 1, so the directory goes first.
            ''' </summary>
            Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements Collections.IComparer.Compare
                Dim first As DirectoryListItem = CType(x, DirectoryListItem)
                Dim second As DirectoryListItem = CType(y, DirectoryListItem)
                If first.ItemType = second.ItemType Then
                    Return first.Name.CompareTo(second.Name)
                Else
                    Select Case first.ItemType
                        Case DirectoryListItemType.Directory
                            Return -1
                        Case DirectoryListItemType.File
                            Return 1
                        ' Reached only when the first entry is neither a directory nor a file. It
                        ' goes after a directory and before any other kind.
                        Case Else
                            If second.ItemType = DirectoryListItemType.Directory Then
                                Return 1
                            Else
                                Return -1
                            End If
                    End Select
                End If
            End Function

        End Class

        ''' <summary>
        ''' Sorts the caller's array in place and returns nothing. Array.Sort throws if the array is
        ''' Nothing.
        ''' </summary>
        Public Shared Sub Sort(ByVal directoryListItems As DirectoryListItem())
            Array.Sort(directoryListItems, New DirectoryListItemComparer())
        End Sub

        Public Overridable ReadOnly Property [Date]() As String
            Get
                Return Me.m_date
            End Get
        End Property

        ''' <summary>
        ''' Recomputed on every read by passing the stored date and time strings to DateHelper.
        ''' </summary>
        Public Overridable ReadOnly Property DateTime() As Date
            Get
                Return DateHelper.ToDateTime(Me.m_date, Me.m_time)
            End Get
        End Property

        Public Overridable ReadOnly Property ItemType() As DirectoryListItemType
            Get
                Return Me.m_itemType
            End Get
        End Property

        Public Overridable ReadOnly Property Name() As String
            Get
                Return Me.m_name
            End Get
        End Property

        Public Overridable ReadOnly Property Size() As Long
            Get
                Return Me.m_size
            End Get
        End Property

        Public Overridable ReadOnly Property SoftLink() As String
            Get
                Return Me.m_softLink
            End Get
        End Property

        Public Overridable ReadOnly Property Time() As String
            Get
                Return Me.m_time
            End Get
        End Property

        Private m_date As String
        Private m_itemType As DirectoryListItemType
        Private m_name As String
        Private m_size As Long
        Private m_softLink As String
        Private m_time As String
    End Class
End Namespace
