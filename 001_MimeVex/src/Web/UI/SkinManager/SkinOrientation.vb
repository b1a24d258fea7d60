' Groups the four visual parts of a slider skin for one orientation: the slider, start and end
' images, and the track. The constructor creates empty parts, and FromXml then fills them in place
' from optional child elements. The XmlElement attributes use the same element names that FromXml
' reads, so XmlSerializer and the manual loader agree on the XML shape.
Imports System.Xml
Imports System.Xml.Serialization

Namespace Web.UI.SkinManager

    <Serializable()> _
    Friend Class SkinOrientation

        Private _endImage As SkinImage

        Private _sliderImage As SkinImage

        Private _startImage As SkinImage

        Private _track As SkinTrack

        ''' <summary>
        ''' Every part is created up front, so FromXml can call into existing instances. The
        ''' properties return objects, not Nothing, until a setter replaces them.
        ''' </summary>
        Public Sub New()
            _sliderImage = New SkinImage
            _startImage = New SkinImage
            _endImage = New SkinImage
            _track = New SkinTrack
        End Sub

        ''' <summary>
        ''' Each child element is optional, and a missing one leaves that part at its defaults. The
        ''' parts load in the order slider, start, end, track. A failure is wrapped in an
        ''' ApplicationException that names the part and keeps the original as InnerException. It
        ''' also stops the remaining loads, so parts read earlier keep their new values.
        ''' </summary>
        Public Sub FromXml(ByVal node As XmlNode)
            If Not (node("sliderImage") Is Nothing) Then
                Try
                    SliderImage.FromXml(node("sliderImage"))
                Catch ex As Exception
                    Throw New ApplicationException("Unable to load Slider Image from xml", ex)
                End Try
            End If

            If Not (node("startImage") Is Nothing) Then
                Try
                    StartImage.FromXml(node("startImage"))
                Catch ex As Exception
                    Throw New ApplicationException("Unable to load Start Image from xml", ex)
                End Try
            End If

            If Not (node("endImage") Is Nothing) Then
                Try
                    EndImage.FromXml(node("endImage"))
                Catch ex As Exception
                    Throw New ApplicationException("Unable to load End Image from xml", ex)
                End Try
            End If

            If Not (node("track") Is Nothing) Then
                Try
                    Track.FromXml(node("track"))
                Catch ex As Exception
                    Throw New ApplicationException("Unable to load Track from xml", ex)
                End Try
            End If
        End Sub

        ''' <summary>
        ''' This element name must stay identical to the one passed to node() in FromXml, or
        ''' serialized and hand-loaded skins would diverge.
        ''' </summary>
        <XmlElement("endImage")> _
        Public Property EndImage() As SkinImage
            Get
                Return _endImage
            End Get
            Set(ByVal value As SkinImage)
                _endImage = value
            End Set
        End Property

        <XmlElement("sliderImage")> _
        Public Property SliderImage() As SkinImage
            Get
                Return _sliderImage
            End Get
            Set(ByVal value As SkinImage)
                _sliderImage = value
            End Set
        End Property

        <XmlElement("startImage")> _
        Public Property StartImage() As SkinImage
            Get
                Return _startImage
            End Get
            Set(ByVal value As SkinImage)
                _startImage = value
            End Set
        End Property

        <XmlElement("track")> _
        Public Property Track() As SkinTrack
            Get
                Return _track
            End Get
            Set(ByVal value As SkinTrack)
                _track = value
            End Set
        End Property

    End Class
End Namespace
