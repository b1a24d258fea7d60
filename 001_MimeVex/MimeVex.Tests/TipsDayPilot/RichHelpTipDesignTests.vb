Imports System.ComponentModel
Imports System.ComponentModel.Design.Serialization
Imports System.Xml
Imports System.Xml.Schema
Imports System.Xml.Xsl
Imports MimeVex.Web.UI.RichHelpTipControl

''' <summary>
''' The tip's embedded schema and editor stylesheets, and the converters the designer and the
''' page parser use.
''' </summary>
Public Class RichHelpTipDesignTests
    ''' <summary>
    ''' The path is resolved against the output folder, so the site folder has to be copied there
    ''' with the build.
    ''' </summary>
    Private Shared ReadOnly TipsFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "TipsDayPilot", "Site", "helptips.xml")

    <Fact>
    Public Sub SchemaAndEditorStylesheetsComeAsText()
        Dim tip As New RichHelpTip()
        Dim schemas As New XmlSchemaSet()
        ' The control hands out its schema as a string, so it is parsed with XmlSchema.Read; with
        ' a null handler, schema errors throw.
        schemas.Add(XmlSchema.Read(New StringReader(tip.HelpTipSchema()), Nothing))
        Dim doc As New XmlDocument()
        doc.Load(TipsFile)
        Dim errors As New List(Of String)
        ' Each tip is copied into a document of its own so that each error can be traced to the
        ' tip that caused it.
        For Each id As String In New String() {"XmlTip", "BadTip"}
            Dim one As New XmlDocument()
            one.LoadXml(doc.SelectSingleNode("//RichHelpTip[@id='" & id & "']").OuterXml)
            one.Schemas = schemas
            ' The handler adds the id once per error, so the expected array also shows that BadTip
            ' raises exactly one error.
            one.Validate(Sub(s, e) errors.Add(id))
        Next
        Assert.Equal(New String() {"BadTip"}, errors.ToArray())

        Dim list As New XslCompiledTransform()
        ' The list stylesheet turns the whole file into one empty Tip element per tip, carrying
        ' its id and title.
        list.Load(XmlReader.Create(New StringReader(tip.HelpTipsXsl())))
        Dim listed As New StringWriter()
        list.Transform(doc, Nothing, listed)
        Assert.Contains("<Tip id=""XmlTip"" title=""From XML"" />", listed.ToString())
        Assert.Contains("<Tip id=""OwnXsl"" title=""Own stylesheet"" />", listed.ToString())

        Dim one1 As New XslCompiledTransform()
        one1.Load(XmlReader.Create(New StringReader(tip.HelpTipXsl())))
        Dim args As New XsltArgumentList()
        ' The single-tip stylesheet takes the tip id as a parameter in the empty namespace.
        args.AddParam("id", "", "OwnXsl")
        Dim got As New StringWriter()
        one1.Transform(doc, args, got)
        ' The output begins with the chosen tip element, with no XML declaration, and no other tip
        ' is in it.
        Assert.StartsWith("<RichHelpTip id=""OwnXsl"">", got.ToString())
        Assert.DoesNotContain("XmlTip", got.ToString())
    End Sub

    <Fact>
    Public Sub LinkConverterRoundTripsTextAndUrl()
        ' TypeDescriptor finds the converter declared for Link.
        Dim conv As TypeConverter = TypeDescriptor.GetConverter(GetType(Link))
        ' The text before the comma is the link text, the text after it is the URL.
        Dim link As Link = CType(conv.ConvertFrom("Home,/default.aspx"), Link)
        Assert.Equal("Home", link.LinkText)
        Assert.Equal("/default.aspx", link.LinkUrl)
        Assert.Equal("Home,/default.aspx", conv.ConvertToString(link))
        ' The designer uses an InstanceDescriptor to generate code; invoking it has to rebuild a
        ' Link with the same text and URL.
        Dim made As Link = CType(CType(conv.ConvertTo(link, GetType(InstanceDescriptor)), InstanceDescriptor).Invoke(), Link)
        Assert.Equal("Home", made.LinkText)
        Assert.Equal("/default.aspx", made.LinkUrl)
    End Sub

    <Fact>
    Public Sub HelpImageConverterRoundTripsUrlAndAlternate()
        Dim conv As TypeConverter = TypeDescriptor.GetConverter(GetType(HelpImage))
        ' For images the URL comes first and the alternate text second.
        Dim img As HelpImage = CType(conv.ConvertFrom("img/a.gif,Field"), HelpImage)
        Assert.Equal("img/a.gif", img.ImageUrl)
        Assert.Equal("Field", img.Alternate)
        Assert.Equal("img/a.gif,Field", conv.ConvertToString(img))
        Dim made As HelpImage = CType(CType(conv.ConvertTo(img, GetType(InstanceDescriptor)), InstanceDescriptor).Invoke(), HelpImage)
        Assert.Equal("Field", made.Alternate)
    End Sub

    <Fact>
    Public Sub WindowFeaturesConvertFromAndToCommaText()
        ' The converter is attached to the WindowFeatures property, not to String(), so it is
        ' taken from the property descriptor.
        Dim conv As TypeConverter = TypeDescriptor.GetProperties(GetType(RichHelpTip))("WindowFeatures").Converter
        Assert.Equal(New String() {"resizable", "scrollbars"}, CType(conv.ConvertFrom("resizable,scrollbars"), String()))
        Assert.Equal("resizable,scrollbars", conv.ConvertToString(New String() {"resizable", "scrollbars"}))
    End Sub

    <Fact>
    Public Sub ImageAndLinkListsFindCopyAndRemove()
        Dim tip As New RichHelpTip()
        ' The constructor takes the URL first and the text second, the reverse of the comma text.
        Dim a As New Link("a.aspx", "A"), b As New Link("b.aspx", "B")
        tip.Links.Add(a)
        tip.Links.Add(b)
        ' The collections are used through the non-generic IList to check that interface's
        ' members.
        Dim links As IList = tip.Links
        Assert.True(links.Contains(b))
        Assert.Equal(1, links.IndexOf(b))
        ' Removing index 0 moves b to the front, so the one-slot array receives exactly b.
        links.RemoveAt(0)
        Dim copy(0) As Link
        links.CopyTo(copy, 0)
        Assert.Same(b, copy(0))

        Dim x As New HelpImage("x.gif", "X"), y As New HelpImage("y.gif", "Y")
        tip.Images.Add(x)
        tip.Images.Add(y)
        Dim images As IList = tip.Images
        Assert.True(images.Contains(y))
        Assert.Equal(1, images.IndexOf(y))
        ' Removing index 1 drops y and leaves x alone.
        images.RemoveAt(1)
        Dim copy2(0) As HelpImage
        images.CopyTo(copy2, 0)
        Assert.Same(x, copy2(0))
    End Sub
End Class
