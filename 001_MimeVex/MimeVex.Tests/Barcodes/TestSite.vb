''' <summary>
''' Test helper: a site folder with the handler mappings the site's web.config needs, run
''' in-process through ApplicationHost.
''' </summary>
Public Class TestSite
    ''' <summary>
    ''' The host is created on the first call and reused by every test that calls Host, so all tests
    ''' share one site and folder.
    ''' </summary>
    Private Shared _host As SiteHost

    ''' <summary>
    ''' This maps GET requests for Barcode.aspx and ImageService.axd to the two handler types, both
    ''' in the MimeVex assembly. These are exactly the paths the tests request.
    ''' </summary>
    Public Const WebConfig As String =
        "<?xml version=""1.0""?>" & vbLf &
        "<configuration><system.web><compilation debug=""false"" /><httpHandlers>" & vbLf &
        "<add verb=""GET"" path=""Barcode.aspx"" type=""MimeVex.Web.UI.Barcodes.BarcodeHandler, MimeVex""/>" & vbLf &
        "<add verb=""GET"" path=""ImageService.axd"" type=""MimeVex.Barcode.ImageService, MimeVex""/>" & vbLf &
        "</httpHandlers></system.web></configuration>"

    ''' <summary>
    ''' Starts the site once; pages are (name, markup) pairs written to its folder.
    ''' </summary>
    Public Shared Function Host() As SiteHost
        ' The first call writes web.config and both pages before starting the host. Later calls
        ' skip this and return the same host.
        If _host Is Nothing Then
            Dim dir As String = SiteHost.NewFolder("barcode-site", Nothing)
            File.WriteAllText(Path.Combine(dir, "web.config"), WebConfig)
            ' The markup value "Web &amp; 128" gives the control the text "Web & 128", which
            ' BarcodeWebTests expects back from the image.
            File.WriteAllText(Path.Combine(dir, "BarcodePage.aspx"),
                "<%@ Page Language=""C#"" %>" & vbLf &
                "<%@ Register TagPrefix=""mv"" Namespace=""MimeVex.Web.UI.Barcodes"" Assembly=""MimeVex"" %>" & vbLf &
                "<html><body><mv:BarcodeImage id=""bc"" runat=""server"" BarcodeType=""CODE128B"" Data=""Web &amp; 128"" BarWidth=""2"" BarcodeHeight=""60"" /></body></html>")
            ' The page sets no properties, so the defaults (Code 39 text, JPEG) are what the image
            ' test expects.
            File.WriteAllText(Path.Combine(dir, "EasePage.aspx"),
                "<%@ Page Language=""C#"" %>" & vbLf &
                "<%@ Register TagPrefix=""mv"" Namespace=""MimeVex.Barcode"" Assembly=""MimeVex"" %>" & vbLf &
                "<html><body><mv:EaseWebControl id=""ez"" runat=""server"" /></body></html>")
            ' The created application object is cast to SiteHost, whose Get the tests use.
            _host = CType(HostedApp.Create(GetType(SiteHost), dir), SiteHost)
        End If
        Return _host
    End Function
End Class
