' Reads and writes unsigned 16- and 32-bit integers most significant byte first, one byte at a
' time. The byte order on the stream therefore does not follow the little-endian layout that
' BinaryReader and BinaryWriter use by default.
Imports System.IO

Namespace Web.UI.Ftp.Proxy

  Friend Class BigEndian

    Public Shared Function ReadUint(ByVal binaryReader As BinaryReader) As UInt32
      ' Each byte is shifted into its own 8-bit slot, so the sums never carry; bytes 01 02 03 04
      ' give &H01020304.
      Return (CType(binaryReader.ReadByte, UInt32) << 24) _
           + (CType(binaryReader.ReadByte, UInt32) << 16) _
           + (CType(binaryReader.ReadByte, UInt32) << 8) _
           + CType(binaryReader.ReadByte, UInt32)
    End Function

    Public Shared Function ReadUshort(ByVal binaryReader As BinaryReader) As UInt16
      Return CType((CInt(binaryReader.ReadByte) << 8) + CInt(binaryReader.ReadByte), UInt16)
    End Function

    Public Shared Sub Write(ByVal binaryWriter As BinaryWriter, ByVal valueToWrite As UInt16)
      ' The high byte goes out first: &H1234 writes &H12, then &H34.
      binaryWriter.Write(CType((valueToWrite >> 8) And CType(Byte.MaxValue, UInt16), Byte))
      binaryWriter.Write(CType(valueToWrite And CType(Byte.MaxValue, UInt16), Byte))
    End Sub

    Public Shared Sub Write(ByVal binaryWriter As BinaryWriter, ByVal valueToWrite As UInt32)
      binaryWriter.Write(CType(((valueToWrite >> 24) And Byte.MaxValue), Byte))
      binaryWriter.Write(CType(((valueToWrite >> 16) And Byte.MaxValue), Byte))
      binaryWriter.Write(CType(((valueToWrite >> 8) And Byte.MaxValue), Byte))
      binaryWriter.Write(CType((valueToWrite And Byte.MaxValue), Byte))
    End Sub


  End Class

End Namespace
