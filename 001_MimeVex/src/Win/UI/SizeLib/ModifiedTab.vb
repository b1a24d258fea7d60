Imports System.ComponentModel
Imports System.Windows.Forms.Design
Imports System

Namespace Win.UI.SizeLib

    Friend Class ModifiedTab : Inherits PropertyTab

#Region " Class Variables "
        Public MyModifiedPropertyGrid As ModifiedPropertyGrid
#End Region

#Region " Methods "
        ' Overloads GetProperties() to remove specific properties from the view.
        Public Overloads Overrides Function GetProperties(ByVal component As Object) As PropertyDescriptorCollection
            ' Delegates with no attribute filter.
            Return GetProperties(component, Nothing)
        End Function
        Public Overloads Overrides Function GetProperties(ByVal component As Object, ByVal attributes() As Attribute) As PropertyDescriptorCollection
            Dim filterCollection As New PropertyDescriptorCollection(New PropertyDescriptor() {})

            ' Properties are read from the component's type, and the attributes argument is never
            ' applied.
            Dim pdc As PropertyDescriptorCollection = TypeDescriptor.GetProperties(component.GetType())

            Dim pd As PropertyDescriptor
            For Each pd In pdc
                ' Add all properties that should be visible - avoid properties that should be hidden
                If pd.Name <> "Resize" AndAlso Not (MyModifiedPropertyGrid.SelectedObjects.Length > 1 AndAlso pd.Name = "Properties") AndAlso pd.IsBrowsable Then
                    filterCollection.Add(pd)
                End If
            Next pd

            Return filterCollection
        End Function
#End Region

#Region " Properties "

        ' Implements a property that changes the bitmap of the tab.
        Public Overloads Overrides ReadOnly Property Bitmap() As System.Drawing.Bitmap
            Get
                ' A blank 16x16 image is created on every call, so the tab shows no icon.
                Dim Bmp As New System.Drawing.Bitmap(16, 16)
                Return Bmp
            End Get
        End Property

        ' Implements a property that creates a custom tooltip for the tab.
        Public Overloads Overrides ReadOnly Property TabName() As String
            Get
                Return "Properties"
            End Get
        End Property

#End Region

    End Class

End Namespace
