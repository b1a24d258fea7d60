' Keeps one record tying a CharDef to an offset, a width and a style bit set. The record is filled
' either by the four-argument constructor or by the empty constructor followed by SetAll, and is
' read back through the getters or the public fields.
Namespace Web.UI.Barcodes

    Friend Class Bars

        Public _charDef As CharDef
        Public _style As UInteger
        Public _width As Integer
        Public _offset As Integer

        ''' <summary>
        ''' Each BGNB_ constant is a separate single bit, from &amp;H1 to &amp;H40, so several can
        ''' be combined with Or into the style value and tested one at a time with And.
        ''' </summary>
        Public Const BGNB_MAINBARS As Integer = &H4
        Public Const BGNB_MAINBARFIRST As Integer = &H1
        Public Const BGNB_LONGBARS As Integer = &H10
        Public Const BGNB_HIGHERBARS As Integer = &H40
        Public Const BGNB_LOWERBARS As Integer = &H20
        Public Const BGNB_ADDONFIRST As Integer = &H2
        Public Const BGNB_ADDONBARS As Integer = &H8

        Public Sub New(ByVal charDef As CharDef, _
                       ByVal offset As Integer, _
                       ByVal width As Integer, _
                       ByVal style As UInteger)
            _charDef = charDef
            _offset = offset
            _width = width
            _style = style
        End Sub

        ''' <summary>
        ''' Leaves _charDef as Nothing and the numeric fields at zero until SetAll is called.
        ''' </summary>
        Public Sub New()
        End Sub

        Public Function GetCharDef() As CharDef
            Return _charDef
        End Function

        Public Function GetStyle() As UInteger
            Return _style
        End Function

        Public Function GetWidth() As Integer
            Return _width
        End Function

        Public Function GetOffset() As Integer
            Return _offset
        End Function

        Public Sub SetAll(ByVal charDef As CharDef, _
                          ByVal offset As Integer, _
                          ByVal width As Integer, _
                          ByVal style As UInteger)
            _charDef = charDef
            _offset = offset
            _width = width
            _style = style
        End Sub
    End Class

End Namespace
