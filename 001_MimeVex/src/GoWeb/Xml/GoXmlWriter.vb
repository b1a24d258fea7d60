Imports System.Xml

Namespace GoWeb.Xml

    Public Interface IGoXmlTransformer
        Property TransformerType() As Type
        Property Writer() As GoXmlWriter
        Property Reader() As GoXmlReader
    End Interface

    ''' <summary>
    ''' Writes objects of one type as XML. Each base method first hands the call to the
    ''' transformer registered for the nearest base type; at the root it does its default.
    ''' </summary>
    Public Class GoXmlTransformer
        Implements IGoXmlTransformer

        Public Sub New()
        End Sub

        Public Property TransformerType() As Type Implements IGoXmlTransformer.TransformerType
            Get
                Return myType
            End Get
            Set(ByVal value As Type)
                myType = value
            End Set
        End Property

        Public Property Writer() As GoXmlWriter Implements IGoXmlTransformer.Writer
            Get
                Return myWriter
            End Get
            Set(ByVal value As GoXmlWriter)
                myWriter = value
            End Set
        End Property

        Public Property Reader() As GoXmlReader Implements IGoXmlTransformer.Reader
            Get
                Return myReader
            End Get
            Set(ByVal value As GoXmlReader)
                myReader = value
            End Set
        End Property

        ''' <summary>The transformer registered for the nearest base type of TransformerType.</summary>
        Private Function BaseTransformer() As GoXmlTransformer
            ' With no writer to ask or no type to start from, there is no chain to climb.
            If myWriter Is Nothing OrElse myType Is Nothing Then Return Nothing
            ' The walk starts at the base type, so it never returns the transformer for myType
            ' itself. This lets each Generate method defer upward one level at a time.
            Dim t As Type = myType.BaseType
            While t IsNot Nothing
                ' The writer is asked for each ancestor type in turn, nearest first. The first
                ' transformer that is a GoXmlTransformer ends the search.
                Dim found As GoXmlTransformer = TryCast(myWriter.GetTransformer(t), GoXmlTransformer)
                If found IsNot Nothing Then Return found
                t = t.BaseType
            End While
            Return Nothing
        End Function

        Public Overridable Sub GenerateDefinitions(ByVal obj As Object)
            Dim b As GoXmlTransformer = BaseTransformer()
            If b IsNot Nothing Then b.GenerateDefinitions(obj)
        End Sub

        Public Overridable Function GenerateElement(ByVal obj As Object) As Boolean
            Dim b As GoXmlTransformer = BaseTransformer()
            ' At the root of the chain no element is written by default, so GenerateObject then
            ' emits only the body.
            If b IsNot Nothing Then Return b.GenerateElement(obj)
            Return False
        End Function

        Public Overridable Sub GenerateAttributes(ByVal obj As Object)
            Dim b As GoXmlTransformer = BaseTransformer()
            If b IsNot Nothing Then b.GenerateAttributes(obj)
        End Sub

        Public Overridable Sub GenerateBody(ByVal obj As Object)
            Dim b As GoXmlTransformer = BaseTransformer()
            If b IsNot Nothing Then b.GenerateBody(obj)
        End Sub

        Public Overridable Sub GenerateElementFinish(ByVal obj As Object)
            Dim b As GoXmlTransformer = BaseTransformer()
            If b IsNot Nothing Then
                b.GenerateElementFinish(obj)
            Else
                ' Only the root of the chain closes the element. A subclass that writes a start
                ' tag and returns True from GenerateElement can rely on this default to write the
                ' matching end tag.
                WriteEndElement()
            End If
        End Sub

        Public Overridable Function SkipGeneration(ByVal obj As Object) As Boolean
            Dim b As GoXmlTransformer = BaseTransformer()
            If b IsNot Nothing Then Return b.SkipGeneration(obj)
            ' By default nothing is skipped, so every object with a transformer is generated.
            Return False
        End Function

        Public Sub WriteStartElement(ByVal name As String)
            myWriter.XmlWriter.WriteStartElement(name)
        End Sub

        Public Sub WriteEndElement()
            myWriter.XmlWriter.WriteEndElement()
        End Sub

        ''' <summary>Writes an attribute; "xlink:href" goes out in the xlink namespace.</summary>
        Public Sub WriteAttrVal(ByVal name As String, ByVal value As String)
            ' A Nothing value writes no attribute at all.
            If value Is Nothing Then Return
            Dim colon As Integer = name.IndexOf(":"c)
            ' The prefix must be non-empty (colon > 0). For "xlink:href" the attribute is written
            ' as local name "href" in XlinkNamespace under prefix "xlink". Any other prefixed name
            ' is passed through unchanged.
            If colon > 0 AndAlso name.Substring(0, colon) = "xlink" Then
                myWriter.XmlWriter.WriteAttributeString("xlink", name.Substring(colon + 1), GoXmlWriter.XlinkNamespace, value)
            Else
                myWriter.XmlWriter.WriteAttributeString(name, value)
            End If
        End Sub

        Public Sub WriteAttrVal(ByVal name As String, ByVal value As Single)
            ' XmlConvert formats the number without regard to culture, so 1.5 is always written
            ' with a period as the decimal separator.
            WriteAttrVal(name, XmlConvert.ToString(value))
        End Sub

        Public Sub WriteTextBody(ByVal s As String)
            If s IsNot Nothing Then myWriter.XmlWriter.WriteString(s)
        End Sub

        Private myType As Type
        Private myWriter As GoXmlWriter
        Private myReader As GoXmlReader
    End Class

    ''' <summary>Writes objects through their registered transformers to an XmlWriter.</summary>
    Public Class GoXmlWriter
        Inherits GoXmlReaderWriterBase

        Public Const XlinkNamespace As String = "http://www.w3.org/1999/xlink"

        Public Sub New()
            MyBase.New()
        End Sub

        Public Property XmlWriter() As XmlWriter
            Get
                Return myXmlWriter
            End Get
            Set(ByVal value As XmlWriter)
                myXmlWriter = value
            End Set
        End Property

        ''' <summary>The transformer for obj's type or its nearest registered base type.</summary>
        Public Function FindTransformer(ByVal t As Type) As IGoXmlTransformer
            ' Climbs from t itself through its base types. A type with no transformer of its own
            ' uses the one for its nearest registered ancestor, and Nothing comes back once
            ' Object's base is passed.
            While t IsNot Nothing
                Dim found As IGoXmlTransformer = GetTransformer(t)
                If found IsNot Nothing Then Return found
                t = t.BaseType
            End While
            Return Nothing
        End Function

        Public Sub DefineObject(ByVal obj As Object)
            If obj Is Nothing Then Return
            Dim t As GoXmlTransformer = TryCast(FindTransformer(obj.GetType()), GoXmlTransformer)
            ' The definitions pass writes only what GenerateDefinitions emits. Objects with no
            ' usable transformer are passed over silently.
            If t IsNot Nothing Then t.GenerateDefinitions(obj)
        End Sub

        Public Sub GenerateObject(ByVal obj As Object)
            If obj Is Nothing Then Return
            Dim t As GoXmlTransformer = TryCast(FindTransformer(obj.GetType()), GoXmlTransformer)
            ' Objects with no transformer, or that the transformer chooses to skip, produce no
            ' output.
            If t Is Nothing OrElse t.SkipGeneration(obj) Then Return
            If t.GenerateElement(obj) Then
                ' Attributes must go out before the body, because XmlWriter accepts attributes
                ' only while the start tag is still open.
                t.GenerateAttributes(obj)
                t.GenerateBody(obj)
                t.GenerateElementFinish(obj)
            Else
                ' Without its own element, the body is written directly into the enclosing
                ' element.
                t.GenerateBody(obj)
            End If
        End Sub

        ''' <summary>
        ''' Runs the attribute step of the transformer found for t, which need not be obj's own
        ''' type. This lets a generator reuse another type's attributes.
        ''' </summary>
        Public Sub InvokeGenerateAttributes(ByVal t As Type, ByVal obj As Object)
            Dim g As GoXmlTransformer = TryCast(FindTransformer(t), GoXmlTransformer)
            If g IsNot Nothing Then g.GenerateAttributes(obj)
        End Sub

        ''' <summary>The id given to obj by MakeShared, or Nothing.</summary>
        Public Function FindShared(ByVal obj As Object) As String
            If obj Is Nothing Then Return Nothing
            ' A missing key gives Nothing from the Hashtable, which MakeShared takes to mean "no
            ' id yet".
            Return CStr(myShared(obj))
        End Function

        Public Function MakeShared(ByVal obj As Object) As String
            Dim s As String = FindShared(obj)
            If s IsNot Nothing Then Return s
            ' New ids count up from the table size, and this class only ever adds entries. The
            ' first object gets "0", the next "1", and so on, so ids stay unique. obj must not be
            ' Nothing, because the Hashtable rejects a null key.
            s = myShared.Count.ToString(Globalization.CultureInfo.InvariantCulture)
            myShared(obj) = s
            Return s
        End Function

        Private myXmlWriter As XmlWriter
        ''' <summary>
        ''' Keyed by object identity, so two distinct objects that compare Equal still get separate
        ''' ids.
        ''' </summary>
        Private myShared As New Hashtable(New IdentityComparer())

        Private Class IdentityComparer
            Implements IEqualityComparer

            Public Function Equals1(ByVal x As Object, ByVal y As Object) As Boolean Implements IEqualityComparer.Equals
                Return x Is y
            End Function

            Public Function GetHashCode1(ByVal obj As Object) As Integer Implements IEqualityComparer.GetHashCode
                ' Uses the runtime's identity hash, so an object's own GetHashCode override cannot
                ' disturb lookups.
                Return Runtime.CompilerServices.RuntimeHelpers.GetHashCode(obj)
            End Function
        End Class
    End Class

    ''' <summary>The reading side: holds the XmlReader that transformers read from.</summary>
    Public Class GoXmlReader
        Inherits GoXmlReaderWriterBase

        Public Sub New(ByVal reader As XmlReader)
            MyBase.New()
            myXmlReader = reader
        End Sub

        Public ReadOnly Property XmlReader() As XmlReader
            Get
                Return myXmlReader
            End Get
        End Property

        Private myXmlReader As XmlReader
    End Class

End Namespace

Namespace GoWeb.Svg

    ''' <summary>
    ''' Writes a view's document as an SVG document through the generators in this namespace.
    ''' </summary>
    Public Class GoSvgWriter
        Inherits Xml.GoXmlWriter

        Public Sub New(ByVal writer As System.Xml.XmlWriter, ByVal view As GoView)
            MyBase.New()
            Me.XmlWriter = writer
            ' XmlWriter and the view are set before the generators are registered, so the writer
            ' is usable as soon as the constructor returns.
            myView = view
            RegisterTransformers()
        End Sub

        ''' <summary>
        ''' Fills the transformer table that FindTransformer searches. An object whose type, and
        ''' every base type, lacks a generator is neither defined nor written.
        ''' </summary>
        Public Overrides Sub RegisterTransformers()
            AddTransformer(New GeneratorGoObject())
            AddTransformer(New GeneratorGoGroup())
            AddTransformer(New GeneratorGoShape())
            AddTransformer(New GeneratorGoStroke())
            AddTransformer(New GeneratorGoText())
            AddTransformer(New GeneratorGoPort())
            AddTransformer(New GeneratorGoImage())
            AddTransformer(New GeneratorGoGrid())
            AddTransformer(New GeneratorGoListGroup())
            AddTransformer(New GeneratorImage())
            AddTransformer(New GeneratorPen())
            AddTransformer(New GeneratorSolidBrush())
            AddTransformer(New GeneratorHatchBrush())
            AddTransformer(New GeneratorTextureBrush())
            AddTransformer(New GeneratorLinearGradientBrush())
            AddTransformer(New GeneratorPathGradientBrush())
        End Sub

        Public Property View() As GoView
            Get
                Return myView
            End Get
            Set(ByVal value As GoView)
                myView = value
            End Set
        End Property

        Public Property Cursors() As Boolean
            Get
                Return myCursors
            End Get
            Set(ByVal value As Boolean)
                myCursors = value
            End Set
        End Property

        ''' <summary>The area of the document that is written: the view's document extent.</summary>
        Public ReadOnly Property DocBounds() As RectangleF
            Get
                If myView Is Nothing Then Return RectangleF.Empty
                ' The written area is the union of the document's computed bounds and the view's
                ' document extent. Objects outside the extent are still covered.
                Dim r As RectangleF = GoDocument.ComputeBounds(myView.Document, myView)
                ' Without a view, the empty rectangle is returned.
                Return RectangleF.Union(r, myView.DocExtent)
            End Get
        End Property

        Public Overridable Function GetHref(ByVal obj As GoObject) As String
            Return Nothing
        End Function

        ''' <summary>The object's id when it is selected in View, else Nothing.</summary>
        Public Overridable Function GetSelectionId(ByVal obj As GoObject) As String
            ' Ids come from MakeShared, so a selected object keeps one id for the life of this
            ' writer. It shares the same counter as every other shared object.
            If myView Is Nothing OrElse Not myView.Selection.Contains(obj) Then Return Nothing
            Return MakeShared(obj)
        End Function

        ''' <summary>
        ''' Writes the svg element: the definitions of every object, then the objects of the
        ''' view's layers (document layers and the view's own background) bottom to top.
        ''' </summary>
        Public Sub Generate()
            Dim b As RectangleF = DocBounds
            Dim w As System.Xml.XmlWriter = Me.XmlWriter
            w.WriteStartElement("svg", "http://www.w3.org/2000/svg")
            ' Declaring the xlink prefix on the root lets every xlink attribute written later
            ' reuse it.
            w.WriteAttributeString("xmlns", "xlink", Nothing, XlinkNamespace)
            w.WriteAttributeString("width", System.Xml.XmlConvert.ToString(b.Width))
            w.WriteAttributeString("height", System.Xml.XmlConvert.ToString(b.Height))
            ' The viewBox repeats the document bounds and width/height match its size, so one
            ' document unit maps to one SVG unit. Bounds X=-50, Y=20, W=400, H=300 give width 400,
            ' height 300 and viewBox "-50 20 400 300".
            w.WriteAttributeString("viewBox", System.Xml.XmlConvert.ToString(b.X) & " " & System.Xml.XmlConvert.ToString(b.Y) & " " & System.Xml.XmlConvert.ToString(b.Width) & " " & System.Xml.XmlConvert.ToString(b.Height))
            w.WriteStartElement("defs")
            ' All definitions are written inside defs before any object is generated, so the drawn
            ' content comes after them.
            For Each obj As GoObject In Objects()
                DefineObject(obj)
            Next
            w.WriteEndElement()
            ' Objects() is rebuilt for the second pass, so both passes visit the same layers in
            ' the same order.
            For Each obj As GoObject In Objects()
                GenerateObject(obj)
            Next
            w.WriteEndElement()
            ' Flushing pushes the finished document through to the XmlWriter's output.
            w.Flush()
        End Sub

        Private Function Objects() As ArrayList
            Dim a As New ArrayList()
            If myView Is Nothing Then Return a
            For Each layer As GoLayer In myView.Layers
                ' View layers are skipped unless they are the view's background layer. Document
                ' layers are always included.
                If layer.IsInView AndAlso layer IsNot myView.BackgroundLayer Then Continue For
                For Each obj As GoObject In layer
                    ' Handles are left out of the output.
                    If TypeOf obj Is GoHandle Then Continue For
                    a.Add(obj)
                Next
            Next
            Return a
        End Function

        Private myView As GoView
        Private myCursors As Boolean
    End Class

End Namespace
