' Supplies the design-time view of the photo album control. On first use it copies the embedded
' splash image into the temp directory, then returns an HTML table that shows that image. The
' constructor marks the designer read-only, and AllowResize keeps the control a fixed size on the
' design surface.
Imports System.Web.UI.Design.WebControls


Namespace Web.UI

Public Class SmartPhotoAlbumDesigner
    Inherits PanelDesigner


    Public Sub New()
        MyBase.New()
        ' Setting ReadOnly stops the panel's contents from being edited on the design surface.
        Me.ReadOnly = True
    End Sub

    Public Overrides Function GetDesignTimeHtml() As String
        ' The file name is fixed, so all designer instances share the same copy in the temp
        ' directory.
        Dim imgPath As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "splash.gif")
        Dim width As String = ""
        Dim height As String = ""

        Dim executingAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly

        ' The picture is pulled from the embedded resource only when the file is absent; later
        ' calls reuse the copy in the temp directory.
        If Not System.IO.File.Exists(imgPath) Then
            ' The name must match the manifest name of the embedded resource exactly, including
            ' its namespace and folder prefix.
            Using stream As System.IO.Stream = Me.GetType().Assembly.GetManifestResourceStream("MimeVex.Web.UI.Resource.SmartPhotoAlbum." & _
            "splash.gif")
                Using img As System.Drawing.Bitmap = New System.Drawing.Bitmap(stream)
                    img.Save(imgPath, System.Drawing.Imaging.ImageFormat.Gif)
                End Using
            End Using
        End If


        ' The width and height strings are always empty here, so both caption lines render blank
        ' under the image.
        Dim tempHTML As String = String.Format("<table width='100%' height='500' style='border:1 solid gray;'><tr><td align=center valign=middle><img src='{0}'/><center style='font-size:10pt; font-family:tahoma; font-weight:bold'>{1}</center><center style='font-size:9pt'>{2}</center></td></tr></table>", imgPath, width, height)
        Return tempHTML

    End Function


    ''' <summary>
    ''' Returning False stops the designer from offering resize handles.
    ''' </summary>
    Public Overrides ReadOnly Property AllowResize() As Boolean
        Get
            Return False
        End Get
    End Property

End Class

End Namespace
