' Stores event tag values in a list and pairs them with a parallel array of field names, so a tag
' can be read by position or by name. The three constructors fill it from a JSON object, a JSON
' array or an '&'-joined encoded string. Name lookup scans the field array for the matching index
' and then reads the list at that position.
Imports System.Collections
Imports MimeVex.Web.UI.DayPilot.Utils
Imports MimeVex.Web.UI.DayPilot.Json

Namespace Web.UI.DayPilot.Events

    ''' <summary>
    ''' Holds event tags. 
    ''' </summary>
    Public Class TagCollection

        Inherits CollectionBase

        Private fields() As String

        ''' <summary>
        ''' Names come from the object's keys and values from the same keys in the same order, so
        ''' the field array and the list stay aligned.
        ''' </summary>
        Friend Sub New(ByVal data As JsonData)
            If data.IsNull Then
                Return
            End If
            Dim keyList As List(Of String) = New List(Of String)
            For Each key As String In data.Keys
                keyList.Add(key)
                List.Add(CStr(data(key)))
            Next
            fields = keyList.ToArray
        End Sub

        ''' <summary>
        ''' Array form: element i belongs to fields(i); a null array leaves the list empty but keeps
        ''' the names.
        ''' </summary>
        Friend Sub New(ByVal fields() As String, ByVal data As JsonData)
            Me.fields = fields
            If data.IsNull Then
                Return
            End If
            For i As Integer = 0 To data.Count - 1
                List.Add(CStr(data(i)))
            Next
        End Sub

        Friend Sub New(ByVal fields() As String, ByVal tag As String)
            Me.fields = fields
            If String.IsNullOrEmpty(tag) Then
                Return
            End If

            ' For example, "a%20b&c" gives two items, "a b" and "c".
            Dim tags() As String = tag.Split("&"c)

            For i As Integer = 0 To tags.Length - 1
                List.Add(Encoder.UrlDecode(tags(i)))
            Next i
        End Sub

        ''' <summary>
        ''' Linear, case-sensitive search; the first matching name wins, and -1 means not found.
        ''' </summary>
        Private Function getIndex(ByVal [field] As String) As Integer
            For i As Integer = 0 To fields.Length - 1
                If [field] = fields(i) Then
                    Return i
                End If
            Next i
            Return - 1
        End Function

        Public Default ReadOnly Property Item(ByVal [field] As String) As String
            Get
                Dim index As Integer = getIndex([field])
                If index = - 1 Then
                    Throw New ArgumentOutOfRangeException("No field with name '" & [field] & "' was found.")
                End If
                Return Me(index)
            End Get
        End Property

        Public Default ReadOnly Property Item(ByVal index As Integer) As String
            Get
                Return CStr(List(index))
            End Get
        End Property
    End Class
End Namespace
