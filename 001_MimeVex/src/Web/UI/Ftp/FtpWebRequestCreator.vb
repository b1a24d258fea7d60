Imports System.Net

Namespace Web.UI.Ftp
    ''' <summary>
    ''' Creates FtpWebRequest objects for WebRequest.Create once registered with
    ''' WebRequest.RegisterPrefix for an ftp:// prefix.
    ''' </summary>
    Public Class FtpWebRequestCreator
        Implements IWebRequestCreate

        Public Function Create(ByVal uri As Uri) As WebRequest Implements IWebRequestCreate.Create
            Return New FtpWebRequest(uri)
        End Function

    End Class
End Namespace
