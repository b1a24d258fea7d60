Namespace Web.UI.Barcodes
    Friend Class MsiCheck10
        Inherits MSI
        ''' <summary>
        ''' VB runs the MSI constructor first, so only type, name and style are set here. All other
        ''' settings keep MSI's values.
        ''' </summary>
        Public Sub New()
            bdType = BarcodeType.MSIPLESSEYCHECK10
            bdTypeName = name
            bdStyle = 538UI
        End Sub
        Public Shared Shadows ReadOnly name As String = ("MSI/Plessey (Check 10)")

        ''' <summary>
        ''' There is one check char, computed mod 10 by the MSI helper.
        ''' </summary>
        Public Overrides Function CalcCheckChar(ByVal acText As Char(), ByVal cc As Integer) As Char
            Return MsiCheckCharModulo10(acText, cc)
        End Function

    End Class
End Namespace
