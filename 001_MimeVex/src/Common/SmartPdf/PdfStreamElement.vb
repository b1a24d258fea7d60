Imports System.IO
Imports System.Drawing

Namespace Common.SmartPdf
''' <summary>
''' Base for what a content stream holds; PdfStreamWriter writes the state each element asks
''' for (text section, font, colour, width) before the element writes itself.
''' </summary>
Public MustInherit Class PdfStreamElement

    ' Set by the writer before StreamElementWrite, so elements can flip Y.
    Friend pageHeight As Double

    Private width_ As Double = -1

    Friend Overridable ReadOnly Property IsText() As Boolean
        Get
            Return False
        End Get
    End Property

    Friend Overridable ReadOnly Property Font() As Font
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' -1 means the element sets no width.
    ''' </summary>
    Public Overridable Property StrokeWidth() As Double
        Get
            Return width_
        End Get
        Set(ByVal value As Double)
            width_ = value
        End Set
    End Property

    ''' <summary>
    ''' The stroke colour; Color.Empty means the element sets none.
    ''' </summary>
    Public Overridable ReadOnly Property ColorRG() As Color
        Get
            Return Color.Empty
        End Get
    End Property

    Public MustOverride Sub StreamElementWrite(ByVal Stream As Stream)
End Class
End Namespace
