' Holds one combo box entry's settings in a per-instance Hashtable, with each typed property
' reading and writing a fixed key. Missing string keys read back as "", and Enabled is kept as a
' string that is parsed on every read. Selection is not kept in the table: it is read from and
' written to the owning ComboBox's SelectedItem, so an item with no parent always reports
' unselected. The default Item indexer reaches the same table, so a key such as "Text" set there
' is what the Text property returns.
Imports System.ComponentModel

Namespace Web.UI

    Public Class ComboBoxItem
        ''' <summary>
        ''' Backing store for every property except Selected, shared with the Item indexer.
        ''' </summary>
        Friend Properties As Hashtable
        ''' <summary>
        ''' When this is Nothing, Selected always reads False and any assignment to it is ignored.
        ''' </summary>
        Friend ParentComboBox As ComboBox

#Region "Contruction"
        Public Sub New()
            Me.Properties = New Hashtable
        End Sub

        ''' <summary>
        ''' Goes through the Text setter, so the string is stored under the "Text" key.
        ''' </summary>
        Public Sub New(ByVal sText As String)
            Me.Properties = New Hashtable
            Me.Text = sText
        End Sub

#End Region
#Region "Public Properties"
        <DefaultValue("")> _
        Public Property ClientTemplateId() As String
            Get
                ' A key that was never set yields Nothing, which is mapped to "" to match the
                ' declared default.
                Dim actualValue As String = CType(Me.Properties("ClientTemplateId"), String)
                If (actualValue Is Nothing) Then
                    Return ""
                End If
                Return actualValue
            End Get
            Set(ByVal Value As String)
                Me.Properties("ClientTemplateId") = Value
            End Set
        End Property

        <DefaultValue("")> _
        Public Property CssClass() As String
            Get
                Dim actualValue As String = CType(Me.Properties("CssClass"), String)
                If (actualValue Is Nothing) Then
                    Return ""
                End If
                Return actualValue
            End Get
            Set(ByVal Value As String)
                Me.Properties("CssClass") = Value
            End Set
        End Property

        <DefaultValue(True)> _
        Public Property Enabled() As Boolean
            Get
                ' The value is stored as text, so Utils.ParseBool is called on each read, with
                ' True passed alongside the stored string.
                Return Utils.ParseBool(CType(Me.Properties("Enabled"), String), True)
            End Get
            Set(ByVal Value As Boolean)
                ' Boolean.ToString stores "True" or "False" rather than the Boolean itself.
                Me.Properties("Enabled") = Value.ToString()
            End Set
        End Property

        <DefaultValue("")> _
        Public Property Id() As String
            Get
                Dim actualValue As String = CType(Me.Properties("Id"), String)
                If (actualValue Is Nothing) Then
                    Return ""
                End If
                Return actualValue
            End Get
            Set(ByVal Value As String)
                Me.Properties("Id") = Value
            End Set
        End Property

        <System.ComponentModel.Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property Selected() As Boolean
            Get
                If Not (Me.ParentComboBox Is Nothing) Then
                    ' Reference comparison, so only this exact instance counts as selected.
                    If (Me.ParentComboBox.SelectedItem Is Me) Then
                        Return True
                    End If
                End If
                Return False
            End Get
            Set(ByVal Value As Boolean)
                If Not (Me.ParentComboBox Is Nothing) Then
                    If Value Then
                        ' Setting True replaces whatever item the parent had selected before.
                        Me.ParentComboBox.SelectedItem = Me
                    Else
                        ' Clears the parent's selection only when this item holds it, so setting
                        ' False on an unselected item leaves another item's selection in place.
                        If (Me.ParentComboBox.SelectedItem Is Me) Then
                            Me.ParentComboBox.SelectedItem = Nothing
                        End If
                    End If
                End If
            End Set
        End Property

        <DefaultValue("")> _
        Public Property Text() As String
            Get
                Dim actualValue As String = CType(Me.Properties("Text"), String)
                If (actualValue Is Nothing) Then
                    Return ""
                End If
                Return actualValue
            End Get
            Set(ByVal Value As String)
                Me.Properties("Text") = Value
            End Set
        End Property

        <DefaultValue("")> _
        Public Property Value() As String
            Get
                Dim actualValue As String = CType(Me.Properties("Value"), String)
                If (actualValue Is Nothing) Then
                    Return ""
                End If
                Return actualValue
            End Get
            Set(ByVal Value As String)
                ' The setter's parameter is also named Value; it is the assigned string, stored
                ' under the "Value" key.
                Me.Properties("Value") = Value
            End Set
        End Property

        'Arbitrary Property
        Default Public Property Item(ByVal sKey As String) As Object
            Get
                ' Hashtable returns Nothing for an absent key.
                Return Me.Properties(sKey)
            End Get
            Set(ByVal value As Object)
                Me.Properties(sKey) = value
            End Set
        End Property
#End Region
    End Class
End Namespace
