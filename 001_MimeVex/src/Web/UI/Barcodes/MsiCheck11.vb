Namespace Web.UI.Barcodes
    Friend Class MsiCheck11
        Inherits MSI
        ''' <summary>
        ''' Only the type, the name and the check rule differ from MsiCheck10. The style value is
        ''' the same.
        ''' </summary>
        Public Sub New()
            bdType = BarcodeType.MSIPLESSEYCHECK11
            bdTypeName = name
            bdStyle = 538UI
        End Sub
        Public Shared Shadows ReadOnly name As String = ("MSI/Plessey (Check 11)")

        ''' <summary>
        ''' There is one check char, computed mod 11 by the MSI helper.
        ''' </summary>
        Public Overrides Function CalcCheckChar(ByVal acText As Char(), ByVal cc As Integer) As Char
            Return MsiCheckCharModulo11(acText, cc)
        End Function

    End Class
End Namespace
