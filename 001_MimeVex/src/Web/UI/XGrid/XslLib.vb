Imports System.IO
Imports System.Xml

Namespace Web.UI.XGrid
    ''' <summary>
    ''' Runs the grid's embedded stylesheets (MimeVex.Web.UI.XGrid.xsl.*).
    ''' </summary>
    Public Class XslLib
        ''' <summary>
        ''' The stylesheet text is fetched through Rows.GetResourceContents and compiled again on
        ''' every call.
        ''' </summary>
        Public Shared Function TransformXml(ByVal sheetName As String, ByVal xml As String) As String
            Dim sheet As New System.Xml.Xsl.XslCompiledTransform
            sheet.Load(New XmlTextReader(New StringReader(Components.Model.Rows.GetResourceContents(sheetName))))
            Dim readerSettings As New XmlReaderSettings
            ' Input containing a DOCTYPE raises XmlException, and with no resolver no external
            ' resources are fetched.
            readerSettings.DtdProcessing = DtdProcessing.Prohibit
            readerSettings.XmlResolver = Nothing
            Dim output As New StringWriter
            ' Copying the stylesheet's own output settings keeps its xsl:output choices; only the
            ' XML declaration is then dropped.
            Dim settings As XmlWriterSettings = sheet.OutputSettings.Clone()
            settings.OmitXmlDeclaration = True
            ' Disposing the writer flushes it, so output holds the full result when it is read
            ' below.
            Using writer As XmlWriter = XmlWriter.Create(output, settings)
                sheet.Transform(XmlReader.Create(New StringReader(xml), readerSettings), writer)
            End Using
            Return output.ToString()
        End Function
    End Class
End Namespace
