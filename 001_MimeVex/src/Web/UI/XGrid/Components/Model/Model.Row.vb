' Holds one grid row as an XML element whose cell values are attributes named by lowercase base-26
' letter codes. Index 0 maps to "a", 25 to "z" and 26 to "ba". Item converts an index to its
' letter code and reads or writes that attribute. Count goes the other way: it turns the short
' attribute names back into numbers and reports the highest index plus one. EditAction keeps a
' row-level update action in the "xac" attribute as a string from DataComponent.UpdateActionList.
Option Strict Off
Option Explicit On
Imports System.Xml
Imports System.Text


Namespace Web.UI.XGrid.Components.Model

    Public Class Row
        Inherits Foundation.CollectionSerializerItem
#Region " Private Constants and Functions "
        ''' <summary>
        ''' Short attribute name that holds the row's edit action; Count also lists it as a reserved
        ''' name.
        ''' </summary>
        Protected Shared ReadOnly EDITACTION_NAME As String = "xac"

        Protected Sub New(ByVal xml As String)
            MyBase.New(Nothing, ComponentModelRegistry.Registrants(GetType(Row)), "_default", Nothing)
        End Sub
#Region " Constructors "
        Public Sub New(ByVal Node As System.Xml.XmlNode)
            MyBase.New(Node, Components.Model.ComponentModelFactory.GetInstance())
        End Sub

#End Region
        Protected Shared Function GetColumnIndexLetter(ByVal ColumnIndex As Integer) As String
            Dim r As String
            ' A first letter is added only past index 25, taken from the whole-number quotient.
            ' For example, 27 gives Floor(27/26) = 1, which becomes "b", then 27 Mod 26 = 1, which
            ' becomes "b", so the result is "bb".
            r = If(ColumnIndex > 25, ChrW(CInt(Math.Floor(ColumnIndex / 26)) + AscW("a"c)), "")
            r &= ChrW(ColumnIndex Mod 26 + AscW("a"c))
            Return r
        End Function
        Protected Shared Function GetColumnIndexNumber(ByVal ColumnIndex As String) As Integer
            Dim r As Integer
            ' Reverses GetColumnIndexLetter for one or two letters by using ASCII offsets from
            ' "a". For example, "ba" gives 1 for the first letter, then 1 * 26 + 0 = 26.
            r = ASCIIEncoding.ASCII.GetBytes(ColumnIndex.ToCharArray())(0) - ASCIIEncoding.ASCII.GetBytes("a")(0)
            If ColumnIndex.Length > 1 Then
                r = r * 26 + (ASCIIEncoding.ASCII.GetBytes(ColumnIndex.ToCharArray())(1) - ASCIIEncoding.ASCII.GetBytes("a")(0))
            End If
            Return r
        End Function
#End Region
        Public Property EditAction() As UpdateAction
            Get
                ' The getter returns the position of the stored string in UpdateActionList, and
                ' the setter indexes that array by the enum's integer value. Both therefore rely
                ' on the enum and the array keeping the same order.
                Return Array.IndexOf([DataComponent].UpdateActionList, GetAttribute(EDITACTION_NAME))
            End Get
            Set(ByVal value As UpdateAction)
                SetAttribute(EDITACTION_NAME, [DataComponent].UpdateActionList(CInt(value)))
            End Set
        End Property
        Public ReadOnly Property Count() As Integer
            Get
                Dim result As Integer = 0
                ' Loop through attributes
                ' for each attribute that is not a reserved name 
                ' e.g. _, m, p1,p2.p3,xac,etc.
                ' check its column index # that is created from its 
                ' base-26 column letter(s) in the row attribute
                ' note: the reserved names will be minimum two letters.
                Dim reservedNames() As String = New String() {EDITACTION_NAME, ComponentModelRegistry.Registrants(GetType(Row)).IdField, "xid", "xmlns:ntb"}
                Dim attName As String
                Dim ii, i As Integer
                Dim reservedName As Boolean
                For i = 0 To XmlNode.Attributes.Count - 1
                    reservedName = False
                    attName = XmlNode.Attributes.Item(i).Name
                    If attName.Length > 2 Then
                        reservedName = True
                    Else
                        For ii = 0 To reservedNames.Length - 1
                            If attName.CompareTo(reservedNames(ii)) = 0 Then
                                reservedName = True
                            End If
                        Next
                    End If
                    If Not reservedName Then
                        ' Count tracks the highest column index rather than the number of cells. A
                        ' row with only "a" and "bb" set therefore reports 27 + 1 = 28.
                        result = Math.Max(GetColumnIndexNumber(XmlNode.Attributes(i).Name), result)
                    End If
                Next
                Return result + 1
            End Get
        End Property

        Default Public Property Item(ByVal index As Integer) As String
            Get
                ' Cells are addressed by letter code, so reading an index whose attribute was
                ' never set goes through GetAttribute, which returns Nothing.
                Return GetAttribute(GetColumnIndexLetter(index))
            End Get
            Set(ByVal value As String)
                SetAttribute(GetColumnIndexLetter(index), value)
            End Set
        End Property
    End Class

End Namespace
