' Describes one barcode format by pairing a BarcodeType value with a display name and the Type of
' its spec class, all fixed at construction. The constructor is Friend, so only code in this
' assembly creates instances. ToString returns the name, so list controls show it as item text.
Imports System.Web

Imports MimeVex.Web.UI.XGrid
Imports MimeVex.Web.UI.XGrid.Foundation
Imports MimeVex.Web.UI.XGrid.Components
Imports MimeVex.Web.UI.XGrid.Components.Grid
Imports MimeVex.Web.UI.XGrid.Components.Model

Namespace Web.UI.Barcodes
Public Class BarcodeTypeInfo
    Private _name As String
    Private _specClass As System.Type
    Private _type As BarcodeType

    Friend Sub New(ByVal type As BarcodeType, ByVal name As String, ByVal specClass As System.Type)
        _type = type
        _name = name
        _specClass = specClass
    End Sub

    ''' <summary>
    ''' Get the details class for this format. For instance, the Code39Spec class for Code39 format.
    ''' </summary>
    ''' <returns></returns>
    Friend Function GetSpecClass() As System.Type
        Return Me._specClass
    End Function

    Public Overrides Function ToString() As String
        Return _name
    End Function

    Public ReadOnly Property BarcodeType() As BarcodeType
        Get
            Return Me._type
        End Get
    End Property
End Class
End Namespace
