' Keeps a table of XML transformers keyed by Type, shared by a reader or writer subclass. Storing
' a transformer binds it to this object as Reader or Writer and sets its TransformerType to the
' key. RegisterTransformers is an empty overridable hook for subclasses to fill the table.
Imports System.Xml

Namespace GoWeb.Xml



Public MustInherit Class GoXmlReaderWriterBase



#Region " Constructor "
    Protected Sub New()
        MyBase.New()
    End Sub
#End Region


#Region " Transformers "

    Private myTransformers As New Hashtable()

    ''' <summary>
    ''' Ignores Nothing and keys by the transformer's own TransformerType, so a later one for that
    ''' type replaces the earlier.
    ''' </summary>
    Public Sub AddTransformer(ByVal g As IGoXmlTransformer)
        If Not g Is Nothing Then
            SetTransformer(g.TransformerType, g)
        End If
    End Sub

    Public Function GetTransformer(ByVal t As Type) As IGoXmlTransformer
        If t Is Nothing Then
            Return Nothing
        End If
        Return CType(myTransformers(t), IGoXmlTransformer)
    End Function

    Public Overridable Sub RegisterTransformers()
    End Sub

    ''' <summary>
    ''' Returns the transformer previously held for t, or Nothing; passing Nothing for g removes the
    ''' entry.
    ''' </summary>
    Public Function SetTransformer(ByVal t As Type, ByVal g As IGoXmlTransformer) As IGoXmlTransformer
        If t Is Nothing Then
            Throw New ArgumentNullException("t")
        End If

        Dim outGo As IGoXmlTransformer
        outGo = CType(myTransformers(t), IGoXmlTransformer)
        If g Is Nothing Then
            myTransformers.Remove(t)
            Return outGo
        End If

        If TypeOf Me Is GoXmlReader Then
            g.Reader = DirectCast(Me, GoXmlReader)
        End If

        If TypeOf Me Is GoXmlWriter Then
            g.Writer = DirectCast(Me, GoXmlWriter)
        End If

        ' Keeps the transformer's type matching its key.
        g.TransformerType = t
        myTransformers(t) = g
        Return outGo
    End Function

    Friend ReadOnly Property TransformerCount() As Integer
        Get
            Return myTransformers.Count
        End Get
    End Property

    Friend ReadOnly Property TransformerEnumerator() As IDictionaryEnumerator
        Get
            Return myTransformers.GetEnumerator
        End Get
    End Property

#End Region

End Class

End Namespace
