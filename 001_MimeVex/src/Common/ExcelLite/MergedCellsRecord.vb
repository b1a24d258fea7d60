' A MergedCells record built on the shared descriptor of that name. It is constructed from
' argument values through delayed initialization, or read from a binary reader.
Namespace Common.ExcelLite
    Friend Class MergedCellsRecord
        Inherits XLSRecord

        Private Shared staticDescriptor As XLSDescriptor

        Shared Sub New()
            staticDescriptor = XLSDescriptors.GetByName("MergedCells")
        End Sub

        Public Sub New(ByVal args As Object())
            MyBase.New(staticDescriptor)
            Me.InitializeDelayed(args)
        End Sub

        Public Sub New(ByVal bodyLength As Integer, ByVal br As System.IO.BinaryReader, ByVal previousRecord As AbsXLSRec, ByVal operationInfo As IoOperationInfo)
            MyBase.New(staticDescriptor, bodyLength, br)

        End Sub

        Protected Overrides Function GetVariableArraySize(ByVal loadedArgs As Object(), ByVal varArr As Object(), ByVal bodySize As Integer) As Integer
            ' The first loaded argument gives the variable array's length. CUShort throws if that
            ' value lies outside 0 to 65535.
            Return CUShort(loadedArgs(0))
        End Function
    End Class
End Namespace
