' Loads a slider skin, made of a horizontal and a vertical SkinOrientation, from an XML file.
' LoadSkin parses the file, finds the sliderSkin root element and passes it to FromXml. FromXml
' hands each orientation element it finds to the matching SkinOrientation. The XmlRoot and
' XmlElement attributes name the same elements for XML serialization, while LoadSkin reads the
' nodes by hand.
Imports System
Imports System.Xml
Imports System.Web.Mail
Imports System.Web.UI.WebControls
Imports System.ComponentModel.Design
Imports System.Xml.Serialization

Namespace Web.UI.SkinManager


    <Serializable(), XmlRoot("sliderSkin")> Friend Class Skin
        Private _horizontalOrientation As SkinOrientation
        Private _verticalOrientation As SkinOrientation

        ''' <summary>
        ''' Both orientations start as new objects so FromXml can load into them directly, and an
        ''' orientation missing from the file keeps its defaults.
        ''' </summary>
        Sub New()
            _horizontalOrientation = New SkinOrientation()
            _verticalOrientation = New SkinOrientation()
        End Sub

        Friend Sub FromXml(ByVal node As XmlNode)
            'horizontal orientation
            If node("horizontalOrientation") IsNot Nothing Then
                ' A failure inside one orientation is wrapped again with a message naming that
                ' orientation, and the original is kept as the inner exception.
                Try
                    HorizontalOrientation.FromXml(node("horizontalOrientation"))
                Catch ex As Exception
                    Throw New ApplicationException("Unable to load Horizontal Orientation from xml", ex)
                End Try
            End If

            'vertical orientation
            If node("verticalOrientation") IsNot Nothing Then
                Try
                    VerticalOrientation.FromXml(node("verticalOrientation"))
                Catch ex As Exception
                    Throw New ApplicationException("Unable to load Vertical Orientation from xml", ex)
                End Try
            End If
        End Sub

        Friend Shared Function LoadSkin(ByVal fileName As String) As Skin
            Try
                Dim doc As XmlDocument = New XmlDocument()
                doc.Load(fileName)
                Dim skin As Skin = New Skin()

                ' The absolute path matches only when sliderSkin is the document element.
                Dim rootNode As XmlNode = doc.SelectSingleNode("/sliderSkin")
                If rootNode IsNot Nothing Then
                    skin.FromXml(rootNode)
                    Return skin
                End If

                ' This throw sits inside the Try, so the catch below wraps it too; callers see
                ' Unable to load skin, with this message as the inner exception.
                Throw New ApplicationException("Could not find root element 'sliderSkin'")
            Catch ex As Exception
                Throw New ApplicationException("Unable to load skin", ex)
            End Try
        End Function

        'horizontal presets
        <XmlElement("horizontalOrientation")> Public Property HorizontalOrientation() As SkinOrientation
            Get
                Return _horizontalOrientation
            End Get
            Set(ByVal value As SkinOrientation)
                _horizontalOrientation = value
            End Set
        End Property

        <XmlElement("verticalOrientation")> Public Property VerticalOrientation() As SkinOrientation
            Get
                Return _verticalOrientation
            End Get
            Set(ByVal value As SkinOrientation)
                _verticalOrientation = value
            End Set
        End Property
    End Class
End Namespace
