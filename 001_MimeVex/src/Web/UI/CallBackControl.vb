Imports System.ComponentModel
Imports System.Web.UI


Namespace Web.UI

    ''' <summary>
    ''' The event arguments for that will be included 
    ''' when the callback event is fired
    ''' </summary>
    ''' <remarks></remarks>
    Public Class CallBackEventArgs
        Inherits EventArgs

        ''' <summary>
        ''' The callback parameter that was sent
        ''' to the server.
        ''' </summary>
        ''' <remarks></remarks>
        Public Parameter As String

        ''' <summary>
        ''' If the callback parameter contains 
        ''' multiple data, use an array and join the content
        ''' as needed.
        ''' </summary>
        ''' <remarks></remarks>
        Public Parameters As String()

        ''' <summary>
        ''' The Writer object which you can use
        ''' to output the response of the callback
        ''' </summary>
        ''' <remarks>You MUST write the output 
        ''' using this Writer object!</remarks>
        Public Output As HtmlTextWriter
        ''' <summary>
        ''' Parameter stays Nothing with this constructor. Neither constructor fills Parameters, so
        ''' the caller sets it when the data is split.
        ''' </summary>
        Public Sub New(ByVal _writer As HtmlTextWriter)
            Me.Output = _writer
        End Sub

        ''' <summary>
        ''' Output is stored as given. Whatever is written to it forms the callback response.
        ''' </summary>
        Public Sub New(ByVal _writer As HtmlTextWriter, ByVal sParam As String)
            Me.Output = _writer
            Me.Parameter = sParam
        End Sub

    End Class

    ''' <summary>
    ''' This control acts as a placeholder to identify
    ''' which block of code will be rendered during 
    ''' callback
    ''' </summary>
    ''' <remarks></remarks>
    <ToolboxItem(False)> _
    Public Class CallBackContent
        Inherits Control


    End Class


End Namespace
