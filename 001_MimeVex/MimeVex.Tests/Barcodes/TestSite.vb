Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Web
Imports System.Web.Hosting

''' <summary>
''' Test helper: a site folder with the handler mappings the site's web.config needs, run
''' in-process through ApplicationHost.
''' </summary>
Public Class TestSite
    Private Shared _host As SiteHost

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
        If _host Is Nothing Then
            Dim dir As String = Path.Combine(Path.GetTempPath(), "mimevex-barcode-site-" & Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(Path.Combine(dir, "bin"))
            For Each f As String In Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory, "*.dll")
                File.Copy(f, Path.Combine(dir, "bin", Path.GetFileName(f)))
            Next
            File.WriteAllText(Path.Combine(dir, "web.config"), WebConfig)
            File.WriteAllText(Path.Combine(dir, "BarcodePage.aspx"),
                "<%@ Page Language=""C#"" %>" & vbLf &
                "<%@ Register TagPrefix=""mv"" Namespace=""MimeVex.Web.UI.Barcodes"" Assembly=""MimeVex"" %>" & vbLf &
                "<html><body><mv:BarcodeImage id=""bc"" runat=""server"" BarcodeType=""CODE128B"" Data=""Web &amp; 128"" BarWidth=""2"" BarcodeHeight=""60"" /></body></html>")
            File.WriteAllText(Path.Combine(dir, "EasePage.aspx"),
                "<%@ Page Language=""C#"" %>" & vbLf &
                "<%@ Register TagPrefix=""mv"" Namespace=""MimeVex.Barcode"" Assembly=""MimeVex"" %>" & vbLf &
                "<html><body><mv:EaseWebControl id=""ez"" runat=""server"" /></body></html>")
            _host = CType(HostedApp.Create(GetType(SiteHost), dir), SiteHost)
        End If
        Return _host
    End Function
End Class

Public Class SiteHost
    Inherits HostedApp

    ''' <summary>
    ''' Runs one GET and returns status, content type and body.
    ''' </summary>
    Public Function [Get](ByVal page As String, ByVal query As String) As Object()
        Dim wr As New CapturingRequest(page, query)
        HttpRuntime.ProcessRequest(wr)
        wr.Finished.WaitOne(60000)
        Return New Object() {wr.Status, wr.ContentType, wr.Body.ToArray()}
    End Function

    Public Overrides Function InitializeLifetimeService() As Object
        Return Nothing
    End Function
End Class

Public Class CapturingRequest
    Inherits SimpleWorkerRequest

    Public Status As Integer
    Public ContentType As String
    Public Body As New MemoryStream()
    Public Finished As New ManualResetEvent(False)

    Public Sub New(ByVal page As String, ByVal query As String)
        MyBase.New(page, query, New StringWriter())
    End Sub

    Public Overrides Sub SendStatus(ByVal statusCode As Integer, ByVal statusDescription As String)
        Status = statusCode
    End Sub

    Public Overrides Sub SendKnownResponseHeader(ByVal index As Integer, ByVal value As String)
        If index = HeaderContentType Then ContentType = value
    End Sub

    Public Overrides Sub SendResponseFromMemory(ByVal data As Byte(), ByVal length As Integer)
        Body.Write(data, 0, length)
    End Sub

    Public Overrides Sub SendResponseFromMemory(ByVal data As IntPtr, ByVal length As Integer)
        Dim buf As Byte() = New Byte(length - 1) {}
        Marshal.Copy(data, buf, 0, length)
        Body.Write(buf, 0, length)
    End Sub

    Public Overrides Sub EndOfRequest()
        Finished.Set()
    End Sub
End Class
