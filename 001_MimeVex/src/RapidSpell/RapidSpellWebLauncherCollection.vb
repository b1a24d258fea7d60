Imports System.Collections
Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Windows.Forms.Design
Imports MimeVex.Web.UI

Namespace RapidSpell

  ''' <summary>
  ''' Ordered list of control IDs whose string form joins them with commas. The attached converter
  ''' and editor let the designer edit and persist it.
  ''' </summary>
  <TypeConverter(GetType(MimeVex.RapidSpell.Design.RapidSpellWebLauncherCollectionConverter)),
  Editor("MimeVex.RapidSpell.Design.RapidSpellWebLauncherCollectionEditor", GetType(UITypeEditor))> _
  Public Class RapidSpellWebLauncherCollection


    Dim list As ArrayList


    Public Sub New()
      list = New ArrayList()
    End Sub


    ''' <summary>
    ''' Splits on commas without trimming, so "a, b" yields "a" and " b". An empty string yields one
    ''' empty entry, and Nothing yields an empty list.
    ''' </summary>
    Public Sub New(ByVal members As String)
      list = New ArrayList()
      If members Is Nothing Then
        Exit Sub
      End If
      Dim res As String() = members.Split(","c)

      For i As Integer = 0 To res.Length - 1
        list.Add(res(i))
      Next
    End Sub


    Public Function GetEnumerator() As System.Collections.IEnumerator
      Return list.GetEnumerator()
    End Function


    Public Sub Add(ByVal ID As String)
      list.Add(ID)
    End Sub


    ''' <summary>
    ''' Removes the first matching ID. An ID that is not in the list is ignored.
    ''' </summary>
    Public Sub Remove(ByVal ID As String)
      list.Remove(ID)
    End Sub

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Count() As Integer
      Get
        Return list.Count
      End Get
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Default Public Property Item(ByVal index As Integer) As Object
      Get
        ' An index outside 0 to Count-1 throws.
        Return list(index)
      End Get
      Set(ByVal Value As Object)
        list(index) = Value
      End Set
    End Property



    ''' <summary>
    ''' Depth-first search that adds the container itself first when it is a launcher or inline
    ''' control, then every matching descendant. A Nothing container gives an empty list.
    ''' </summary>
    Friend Shared Function FindAllLaunchers(ByVal container As System.Web.UI.Control) As ArrayList
      Dim collectionOfLaunchers As New ArrayList
      If container Is Nothing Then Return collectionOfLaunchers
      If TypeOf container Is RapidSpellWebLauncher OrElse TypeOf container Is RapidSpellWInline Then
        collectionOfLaunchers.Add(container)
      End If

      For Each ctrl As System.Web.UI.Control In container.Controls
        collectionOfLaunchers.AddRange(FindAllLaunchers(ctrl))
      Next
      Return collectionOfLaunchers
    End Function


    ''' <summary>
    ''' Returns True only for the listed WebControls types or their subclasses, because TypeOf also
    ''' matches subclasses. Any other control falls through to the Boolean default of False.
    ''' </summary>
    Friend Shared Function IsSupportedContainer(ByVal c As System.Web.UI.Control) As Boolean
      If c Is Nothing Then Return False
      If TypeOf c Is System.Web.UI.WebControls.DataGrid OrElse _
      TypeOf c Is System.Web.UI.WebControls.DataList OrElse _
      TypeOf c Is System.Web.UI.WebControls.Repeater OrElse _
       TypeOf c Is System.Web.UI.WebControls.Panel OrElse _
       TypeOf c Is System.Web.UI.WebControls.PlaceHolder OrElse _
       TypeOf c Is System.Web.UI.WebControls.Table Then
        Return True
      End If

    End Function

    ''' <summary>
    ''' Tries FindControl at each level and then recurses into the children, returning the first
    ''' match. It returns Nothing when nothing matches.
    ''' </summary>
    Friend Shared Function FindRecursive(ByVal container As System.Web.UI.Control, ByVal controlToBeFoundID As String) As System.Web.UI.Control
      If container Is Nothing Then Return Nothing
      Dim found As System.Web.UI.Control
      found = container.FindControl(controlToBeFoundID)
      If Not found Is Nothing Then
        Return found
      End If
      If Not container.Controls Is Nothing Then
        For Each ctrl As System.Web.UI.Control In container.Controls
          Dim output As System.Web.UI.Control = FindRecursive(ctrl, controlToBeFoundID)
          If Not output Is Nothing Then
            Return output
          End If
        Next
      End If

    End Function


    ''' <summary>
    ''' Produces the form that the string constructor reads back, for example "a,b,c". An empty list
    ''' gives "".
    ''' </summary>
    Public Overrides Function ToString() As String
      Dim output As String = ""
      Dim l As Integer = Me.Count
      For i As Integer = 0 To l - 1
        output = output & Me(i)
        If i < l - 1 Then
          output = output + ","
        End If
      Next
      Return output
    End Function

  End Class
End Namespace
