' Provides a design-time collection editor and a list of ValuePair items that is stored as a
' string attribute. FromString uses a regex to parse the stored text into ValuePair objects, and
' ToString rebuilds it as bracketed, comma-separated text. The indexer's setter writes the whole
' collection back through ao.SetAttribute under attName, so every indexed assignment stores the
' list again.
Namespace Web.UI.XGrid.Collections
    Public Class ValuePairsEditor : Inherits ComponentModel.Design.CollectionEditor
        Public Sub New(ByVal type As Type)
            MyBase.New(type)
        End Sub


        ''' <summary>
        ''' Limits the editor to a single item type, so new entries are always ValuePair.
        ''' </summary>
        Protected Overrides Function CreateNewItemTypes() As System.Type()
            Dim t(0) As System.Type
            t(0) = GetType(ValuePair)
            Return t
        End Function
    End Class

    Public Class ValuePairs
        Inherits MimeVex.Web.UI.XGrid.Foundation.ArrayListSerializerBase
        Public Sub New(ByVal Serializer As MimeVex.Web.UI.XGrid.Foundation.Serializer, ByVal AttributeName As String)
            MyBase.New(Serializer, AttributeName)
        End Sub


        Public Overrides Function FromString(ByVal val As String) As System.Collections.ArrayList
            If Not val Is Nothing Then
                ' The lazy pattern matches brace spans that contain a colon. For example,
                ' "{a:1},{b:2}" yields "{a:1}" then "{b:2}", and the comma between them is
                ' skipped.
                Dim cols = System.Text.RegularExpressions.Regex.Match(val, "({.*?:.*?})")
                Dim lst As New System.Collections.ArrayList

                Do While cols.Success
                    lst.Add(New ValuePair(cols.Value))
                    cols = cols.NextMatch()
                Loop

                Return lst

            Else
                ' A Nothing input gives an empty list rather than Nothing.
                Return New System.Collections.ArrayList
            End If
        End Function

        Public Overrides Function ToArray() As Object()
            ' When Count is 0 this declares lst(-1), an empty array, which is what gets returned.
            Dim lst(Me.Count - 1) As ValuePair
            If Me.Count > 0 Then Return CType(list.ToArray(GetType(ValuePair)), ValuePair())
            Return lst
        End Function


        Public Overrides Function ToString() As String
            ' An empty collection becomes "" rather than "[]". Otherwise items are joined with
            ' commas inside brackets, e.g. "[x,y]".
            If Me.Count <= 0 Then Return ""
            Dim sR = "["
            Dim c = ""
            For Each item As ValuePair In Me
                sR &= c & item.ToString
                c = ","
            Next
            Return sR & "]"
        End Function

        <ComponentModel.NotifyParentProperty(True)> _
            <System.ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Content)> _
        <ComponentModel.TypeConverterAttribute(GetType(System.ComponentModel.ExpandableObjectConverter))> _
        Default Public Property Item(ByVal index As Integer) As ValuePair
            Get
                Return CType(list(index), ValuePair)
            End Get
            Set(ByVal value As ValuePair)
                list(index) = value
                ' Passing Me stores the whole collection again after each replacement.
                ao.SetAttribute(attName, Me)
            End Set
        End Property

    End Class
End Namespace
