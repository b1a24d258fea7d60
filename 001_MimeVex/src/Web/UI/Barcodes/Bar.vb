Namespace Web.UI.Barcodes

    ''' <summary>
    ''' BarData.
    ''' </summary>
    ''' <remarks>Defines the horizontal location (into the output drawing rectangle), width and internal
    ''' style of a barcode bar.</remarks>
    ''' <seealso cref="BarcodeBarStyles"/>
    <CLSCompliant(False)>
    Public Structure Bar
        ''' <summary>
        ''' Friend, so bars are created only inside this assembly. Outside code reads them through
        ''' the read-only properties.
        ''' </summary>
        Friend Sub New(ByVal offset As Integer, ByVal width1 As Integer, ByVal style1 As BarcodeBarStyles)
            m_x = offset
            m_width = width1
            m_style = style1
        End Sub

        ''' <summary>
        ''' Horizontal offset into output drawing rectangle.
        ''' </summary>
        Public ReadOnly Property X() As Integer
            Get
                Return m_x
            End Get
        End Property

        ''' <summary>
        ''' The fields are Friend, so code in this assembly can still change a bar after
        ''' construction, even though the public properties are read-only.
        ''' </summary>
        Friend m_x As Integer         ' horizontal offset into target drawing rectangle

        ''' <summary>
        ''' Width.
        ''' </summary>
        Public ReadOnly Property Width() As Integer
            Get
                Return m_width
            End Get
        End Property

        Friend m_width As Integer     ' bar width (expressed in narrow bar widths)

        ''' <summary>
        ''' Internal style.
        ''' </summary>
        Public ReadOnly Property Style() As BarcodeBarStyles
            Get
                Return m_style
            End Get
        End Property

        Friend m_style As BarcodeBarStyles    ' internal style
    End Structure
End Namespace
