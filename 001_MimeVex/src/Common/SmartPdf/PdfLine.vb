' Represents a straight line segment for a PDF page's content stream, with two endpoints, a color
' and a positive stroke width. StreamElementWrite emits PDF path operators: a move-to at the start
' point, a line-to at the end point, then a stroke. Each Y value is subtracted from the inherited
' pageHeight, which turns Y measured down from the top into PDF's bottom-up axis.
Imports System.IO
Imports System.Globalization
Imports System.Drawing

Namespace Common.SmartPdf
Public Class PdfLine
    Inherits PdfStreamElement

    Friend start_ As PointF
    Friend end_ As PointF
    Friend color_ As Color
    Friend strokeWidth_ As Double

    Public Property Color() As Color
        Get
            Return color_
        End Get
        Set(ByVal value As Color)
            color_ = value
        End Set
    End Property

    Public Overrides Property StrokeWidth() As Double
        Get
            Return strokeWidth_
        End Get
        Set(ByVal value As Double)
            ' Uses the same check as the constructor, so a zero or negative width is rejected
            ' through either route.
            If value <= 0 Then
                Throw New Exception("StrokeWidth must be greater than zero.")
            End If
            strokeWidth_ = value
        End Set
    End Property

    Public Property Start() As PointF
        Get
            Return start_
        End Get
        Set(ByVal value As PointF)
            start_ = value
        End Set
    End Property

    Public Property [End]() As PointF
        Get
            Return end_
        End Get
        Set(ByVal value As PointF)
            end_ = value
        End Set
    End Property

    Public Sub New(ByVal Start As PointF, ByVal [End] As PointF, ByVal Color As Color, ByVal StrokeWidth As Double)
        If StrokeWidth <= 0 Then
            Throw New Exception("StrokeWidth must be greater than zero.")
        End If
        Me.start_ = Start
        Me.end_ = [End]
        Me.color_ = Color
        Me.strokeWidth_ = StrokeWidth
    End Sub

    ''' <summary>
    '''     写入Line参数
    ''' </summary>
    Public Overrides Sub StreamElementWrite(ByVal Stream As System.IO.Stream)
        Dim sw As New StreamWriter(Stream)

        ' The "0.##" format with invariant culture writes at most two decimals and always uses a
        ' dot, as PDF syntax requires; for example, 12.3456 is written as 12.35 and 10 as 10.
        sw.Write(start_.X.ToString("0.##", CultureInfo.InvariantCulture))
        sw.Write(" ")
        ' Example: with pageHeight 792 and Y 100, the written y is 692.
        sw.Write((pageHeight - start_.Y).ToString("0.##", CultureInfo.InvariantCulture))
        sw.Write(" m ")

        sw.Write(end_.X.ToString("0.##", CultureInfo.InvariantCulture))
        sw.Write(" ")
        sw.Write((pageHeight - end_.Y).ToString("0.##", CultureInfo.InvariantCulture))
        sw.WriteLine(" l S")

        ' The writer is flushed but not closed, so its text reaches Stream and the caller's stream
        ' stays open.
        sw.Flush()
    End Sub

    Public Overrides ReadOnly Property ColorRG() As Color
        Get
            Return color_
        End Get
    End Property
End Class
End Namespace
