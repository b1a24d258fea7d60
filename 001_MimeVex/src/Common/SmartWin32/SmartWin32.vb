' Declares Win32 structures for platform interop, each with sequential layout so that field order,
' types and padding match the native layout that unmanaged calls read. Several structures nest
' others: the ACE types embed ACE_HEADER, CIEXYZTRIPLE embeds three CIEXYZ, and the bitmap info
' types pair a header with a single colour entry. Field order and field types set each structure's
' size and offsets, so reordering, retyping or inserting a field moves what native code reads.
Option Strict On
Option Explicit On

Imports System
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Security

Namespace Common.SmartWin32
#Region "STRUCTURE <ABC>"
	''' <summary>
	''' Three Integers in order, giving 12 bytes with no padding.
	''' </summary>
	<StructLayout(LayoutKind.Sequential)> _
	Public Structure ABC
		Public abcA As Integer
		Public abcB As Integer
		Public abcC As Integer
	End Structure
#End Region

#Region "STRUCTURE <ABCFLOAT>"
	''' <summary>
	''' Same shape as ABC but with Single fields, also 12 bytes.
	''' </summary>
	<StructLayout(LayoutKind.Sequential)> _
	Public Structure ABCFLOAT
		Public abcfA As Single
		Public abcfB As Single
		Public abcfC As Single
	End Structure
#End Region

#Region "STRUCTURE <ACCEL>"
	''' <summary>
	''' A padding byte follows fVirt so that key aligns at offset 2; cmd sits at 4, and the
	''' structure is 6 bytes.
	''' </summary>
	<StructLayout(LayoutKind.Sequential)> _
	Public Structure ACCEL
		Public fVirt As Byte
		Public key As Short
		Public cmd As Short
	End Structure
#End Region

#Region "STRUCTURE <ACCESS_ALLOWED_ACE>"
	''' <summary>
	''' The 4-byte ACE_HEADER comes first, so Mask is at offset 4 and SidStart at 8.
	''' </summary>
	<StructLayout(LayoutKind.Sequential)> _
	Public Structure ACCESS_ALLOWED_ACE
		Public Header As ACE_HEADER
		Public Mask As Integer
		Public SidStart As Integer
	End Structure
#End Region

#Region "STRUCTURE <ACCESS_DENIED_ACE>"
	''' <summary>
	''' Has the same layout as ACCESS_ALLOWED_ACE, so the same offsets apply: Mask at 4, SidStart at
	''' 8.
	''' </summary>
	<StructLayout(LayoutKind.Sequential)> _
	Public Structure ACCESS_DENIED_ACE
		Public Header As ACE_HEADER
		Public Mask As Integer
		Public SidStart As Integer
	End Structure
#End Region

#Region "STRUCTURE <ACE_HEADER>"
	<StructLayout(LayoutKind.Sequential)> _
	Public Structure ACE_HEADER
		Public AceType As Byte
		Public AceFlags As Byte
		''' <summary>
		''' With two Bytes before it, AceSize is a Short at offset 2, which makes the structure 4
		''' bytes.
		''' </summary>
		Public AceSize As Short
	End Structure
#End Region

#Region "STRUCTURE <ACL>"
	''' <summary>
	''' Two Bytes then three Shorts give 8 bytes with no padding: AclSize at 2, AceCount at 4, Sbz2
	''' at 6.
	''' </summary>
	<StructLayout(LayoutKind.Sequential)> _
	Public Structure ACL
		Public AclRevision As Byte
		Public Sbz1 As Byte
		Public AclSize As Short
		Public AceCount As Short
		Public Sbz2 As Short
	End Structure
#End Region

#Region "STRUCTURE <ACL_REVISION_INFORMATION>"
	<StructLayout(LayoutKind.Sequential)> _
	Public Structure ACL_REVISION_INFORMATION
		Public AclRevision As Integer
	End Structure
#End Region

#Region "STRUCTURE <ACL_SIZE_INFORMATION>"
	''' <summary>
	''' Three Integers, giving 12 bytes.
	''' </summary>
	<StructLayout(LayoutKind.Sequential)> _
	Public Structure ACL_SIZE_INFORMATION
		Public AceCount As Integer
		Public AclBytesInUse As Integer
		Public AclBytesFree As Integer
	End Structure
#End Region

#Region "STRUCTURE <APPBARDATA>"
	''' <summary>
	''' hwnd is pointer-sized, so later offsets depend on the process. In 32-bit, hwnd is at 4 and
	''' uCallbackMessage at 8; in 64-bit, padding puts hwnd at 8 and uCallbackMessage at 16.
	''' </summary>
	<StructLayout(LayoutKind.Sequential)> _
	Public Structure APPBARDATA
		Public cbSize As Integer
		Public hwnd As IntPtr
		Public uCallbackMessage As Integer
		Public uEdge As Integer
		Public rc As RECT
		Public lParam As Integer
	End Structure
#End Region

#Region "STRUCTURE <ASTAT>"
	''' <summary>
	''' Sequential layout keeps field order and padding, like the structures around it.
	''' </summary>
	<StructLayout(LayoutKind.Sequential)> _
	Public Structure ASTAT
		''' <summary>
		''' The ADAPTER_STATUS block comes first, so NameBuff's offset depends on that structure's
		''' size.
		''' </summary>
		Public adapt As ADAPTER_STATUS
		''' <summary>
		''' Marshalled inline as exactly 30 NAME_BUFFER entries, so the managed array must hold 30
		''' elements when the structure is passed to native code.
		''' </summary>
		<MarshalAs(UnmanagedType.ByValArray, SizeConst:=30)> _
		Public NameBuff() As NAME_BUFFER
	End Structure
#End Region

#Region "STRUCTURE <BITMAPCOREHEADER>"
	''' <summary>
	''' An Integer and four Shorts, giving 12 bytes with bcSize at offset 0.
	''' </summary>
	<StructLayout(LayoutKind.Sequential)> _
	Public Structure BITMAPCOREHEADER
		Public bcSize As Integer
		Public bcWidth As Short
		Public bcHeight As Short
		Public bcPlanes As Short
		Public bcBitCount As Short
	End Structure
#End Region

#Region "STRUCTURE <BITMAPCOREINFO>"
	''' <summary>
	''' Holds the header and a single RGBTRIPLE, so only the first colour entry is laid out.
	''' </summary>
	<StructLayout(LayoutKind.Sequential)> _
	Public Structure BITMAPCOREINFO
		Public bmciHeader As BITMAPCOREHEADER
		Public bmciColors As RGBTRIPLE
	End Structure
#End Region

#Region "STRUCTURE <BITMAPFILEHEADER>"
	''' <summary>
	''' Offsets run 0, 2, 6, 8 and 10, for a total of 14 bytes.
	''' </summary>
	<StructLayout(LayoutKind.Sequential, Pack:=2)> _
	Public Structure BITMAPFILEHEADER
		''' <summary>
		''' With 2-byte packing, bfSize sits at offset 2, so no padding bytes follow bfType.
		''' </summary>
		Public bfType As Short
		Public bfSize As Integer
		Public bfReserved1 As Short
		Public bfReserved2 As Short
		Public bfOffBits As Integer
	End Structure
#End Region

#Region "STRUCTURE <BITMAPINFO>"
	''' <summary>
	''' As in BITMAPCOREINFO, one RGBQUAD follows the info header and covers only the first colour
	''' entry.
	''' </summary>
	<StructLayout(LayoutKind.Sequential)> _
	Public Structure BITMAPINFO
		Public bmiHeader As BITMAPINFOHEADER
		Public bmiColors As RGBQUAD
	End Structure
#End Region

#Region "STRUCTURE <CBTACTIVATESTRUCT>"
	''' <summary>
	''' fMouse is an Integer and hwndActive is pointer-sized, so in a 64-bit process hwndActive is
	''' padded to offset 8.
	''' </summary>
	<StructLayout(LayoutKind.Sequential)> _
	Public Structure CBTACTIVATESTRUCT
		Public fMouse As Integer
		Public hwndActive As IntPtr
	End Structure
#End Region

#Region "STRUCTURE <CBT_CREATEWND>"
	''' <summary>
	''' lpcs holds a CREATESTRUCT inline, so the offset of hwndInsertAfter depends on that
	''' structure's size.
	''' </summary>
	<StructLayout(LayoutKind.Sequential)> _
	Public Structure CBT_CREATEWND
		Public lpcs As CREATESTRUCT
		Public hwndInsertAfter As IntPtr
	End Structure
#End Region

#Region "STRUCTURE <CHARSETINFO>"
	''' <summary>
	''' Two Integers come before the embedded FONTSIGNATURE, which starts at offset 8.
	''' </summary>
	<StructLayout(LayoutKind.Sequential)> _
	Public Structure CHARSETINFO
		Public ciCharset As Integer
		Public ciACP As Integer
		Public fs As FONTSIGNATURE
	End Structure
#End Region

#Region "STRUCTURE <CHAR_INFO>"
	''' <summary>
	''' Two Shorts, giving 4 bytes. [Char] is bracketed because Char is a Visual Basic keyword.
	''' </summary>
	<StructLayout(LayoutKind.Sequential)> _
	Public Structure CHAR_INFO
		Public [Char] As Short
		Public Attributes As Short
	End Structure
#End Region

#Region "STRUCTURE <CIEXYZ>"
	''' <summary>
	''' Three Integers, giving 12 bytes.
	''' </summary>
	<StructLayout(LayoutKind.Sequential)> _
	Public Structure CIEXYZ
		Public ciexyzX As Integer
		Public ciexyzY As Integer
		Public ciexyzZ As Integer
	End Structure
#End Region

#Region "STRUCTURE <CIEXYZTRIPLE>"
	''' <summary>
	''' Three CIEXYZ values back to back, 36 bytes in all: red at 0, green at 12, blue at 24.
	''' </summary>
	<StructLayout(LayoutKind.Sequential)> _
	Public Structure CIEXYZTRIPLE
		Public ciexyzRed As CIEXYZ
		Public ciexyzGreen As CIEXYZ
		Public ciexyBlue As CIEXYZ
	End Structure
#End Region

#Region "STRUCTURE <CLIENTCREATESTRUCT>"
	''' <summary>
	''' A pointer-sized handle then an Integer: 8 bytes in a 32-bit process, and 16 in a 64-bit
	''' process with trailing padding.
	''' </summary>
	<StructLayout(LayoutKind.Sequential)> _
	Public Structure CLIENTCREATESTRUCT
		Public hWindowMenu As IntPtr
		Public idFirstChild As Integer
	End Structure
#End Region
End Namespace
