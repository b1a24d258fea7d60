Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web

''' <summary>
''' Test helper: a site run in-process through ApplicationHost, from a temporary folder that
''' holds the test output's assemblies in bin/.
''' </summary>
Public Class SiteHost
    Inherits HostedApp

    ''' <summary>
    ''' A new temporary site folder: a copy of source (when given) and bin/ with the test output's assemblies.
    ''' </summary>
    Public Shared Function NewFolder(ByVal name As String, ByVal source As String) As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "mimevex-" & name & "-" & Guid.NewGuid().ToString("N"))
        If source IsNot Nothing Then CopyFolder(source, dir)
        Directory.CreateDirectory(Path.Combine(dir, "bin"))
        For Each f As String In Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory, "*.dll")
            File.Copy(f, Path.Combine(dir, "bin", Path.GetFileName(f)))
        Next
        Return dir
    End Function

    Public Shared Sub CopyFolder(ByVal source As String, ByVal target As String)
        Directory.CreateDirectory(target)
        For Each f As String In Directory.GetFiles(source)
            File.Copy(f, Path.Combine(target, Path.GetFileName(f)))
        Next
        For Each d As String In Directory.GetDirectories(source)
            CopyFolder(d, Path.Combine(target, Path.GetFileName(d)))
        Next
    End Sub

    ''' <summary>
    ''' The page's hidden fields (view state...) as name, value, name, value...
    ''' </summary>
    Public Shared Function HiddenFields(ByVal html As String) As List(Of String)
        Dim fields As New List(Of String)
        For Each m As Match In Regex.Matches(html, "<input type=""hidden"" name=""(__[A-Z]+)"" id=""[^""]*"" value=""([^""]*)""")
            fields.Add(m.Groups(1).Value)
            fields.Add(HttpUtility.HtmlDecode(m.Groups(2).Value))
        Next
        Return fields
    End Function

    ''' <summary>
    ''' A form body of name, value, name, value...
    ''' </summary>
    Public Shared Function FormBody(ByVal ParamArray fields As String()) As String
        Dim b As New StringBuilder
        For i As Integer = 0 To fields.Length - 1 Step 2
            If b.Length > 0 Then b.Append("&")
            b.Append(HttpUtility.UrlEncode(fields(i))).Append("=").Append(HttpUtility.UrlEncode(fields(i + 1)))
        Next
        Return b.ToString()
    End Function

    ''' <summary>
    ''' Runs one GET and returns status, content type and body.
    ''' </summary>
    Public Function [Get](ByVal page As String, ByVal query As String) As Object()
        Return Answer(page, query, Nothing, Nothing, Nothing)
    End Function

    ''' <summary>
    ''' Runs one request (a POST of body when it is not Nothing; a form unless contentType says
    ''' otherwise) and returns status, content type and body.
    ''' </summary>
    Public Function Answer(ByVal page As String, ByVal query As String, ByVal body As String, ByVal contentType As String, ByVal userAgent As String) As Object()
        Dim r As HostResponse = TestWorkerRequest.Run(page, query, If(body Is Nothing, Nothing, Encoding.UTF8.GetBytes(body)), contentType, userAgent, Nothing)
        Return New Object() {r.Status, r.Headers("Content-Type"), r.Body}
    End Function

    Public Overrides Function InitializeLifetimeService() As Object
        Return Nothing
    End Function
End Class
