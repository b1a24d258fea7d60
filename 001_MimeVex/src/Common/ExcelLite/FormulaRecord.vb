' A Formula record built on the shared descriptor named Formula. It is created either from
' argument values or by reading a body of given length from a binary reader.
Namespace Common.ExcelLite
    Friend Class FormulaRecord
        Inherits XLSRecord

        Private Shared staticDescriptor As XLSDescriptor


        ''' <summary>
        ''' The descriptor is looked up once per type and then shared by every instance.
        ''' </summary>
        Shared Sub New()
            staticDescriptor = XLSDescriptors.GetByName("Formula")
        End Sub

        Public Sub New(ByVal args As Object())
            MyBase.New(staticDescriptor)
            Me.InitializeBody(args)
        End Sub

        Public Sub New(ByVal bodyLength As Integer, ByVal br As System.IO.BinaryReader, ByVal previousRecord As AbsXLSRec, ByVal operationInfo As IoOperationInfo)
            MyBase.New(staticDescriptor, bodyLength, br)
        End Sub


        ''' <summary>
        ''' The variable part's size comes from the fourth loaded argument when the second is
        ''' present, and is 8 otherwise.
        ''' </summary>
        Protected Overrides Function GetVariableArraySize(ByVal loadedArgs As Object(), ByVal varArr As Object(), ByVal bodySize As Integer) As Integer
            If loadedArgs(1) IsNot Nothing Then
                Return CUShort(loadedArgs(3))
            End If

            Return 8
        End Function
    End Class
End Namespace
