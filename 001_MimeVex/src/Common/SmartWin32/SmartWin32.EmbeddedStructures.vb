Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

Namespace Common.SmartWin32
	' The standard Win32 layouts that the structures in SmartWin32.vb embed.
	<StructLayout(LayoutKind.Sequential)> _
	Public Structure RECT
		''' <summary>
		''' Sequential layout keeps the fields in declared order, so the four edges marshal as left,
		''' top, right, bottom, the order the native RECT uses.
		''' </summary>
		Public Left As Integer
		Public Top As Integer
		Public Right As Integer
		Public Bottom As Integer
	End Structure

	''' <summary>
	''' Every field's width and position must match the native NetBIOS ADAPTER_STATUS exactly;
	''' adding, removing or reordering a field shifts the offset of every field after it.
	''' </summary>
	<StructLayout(LayoutKind.Sequential)> _
	Public Structure ADAPTER_STATUS
		''' <summary>
		''' ByValArray with SizeConst 6 marshals the address inline as six bytes rather than as a
		''' pointer, so the array given when marshalling out must hold at least six bytes.
		''' </summary>
		<MarshalAs(UnmanagedType.ByValArray, SizeConst:=6)> _
		Public adapter_address() As Byte
		Public rev_major As Byte
		Public reserved0 As Byte
		Public adapter_type As Byte
		Public rev_minor As Byte
		Public duration As Short
		Public frmr_recv As Short
		Public frmr_xmit As Short
		Public iframe_recv_err As Short
		Public xmit_aborts As Short
		Public xmit_success As Integer
		Public recv_success As Integer
		Public iframe_xmit_err As Short
		Public recv_buff_unavail As Short
		Public t1_timeouts As Short
		Public ti_timeouts As Short
		Public reserved1 As Integer
		Public free_ncbs As Short
		Public max_cfg_ncbs As Short
		Public max_ncbs As Short
		Public xmit_buf_unavail As Short
		Public max_dgram_size As Short
		Public pending_sess As Short
		Public max_cfg_sess As Short
		Public max_sess As Short
		Public max_sess_pkt_size As Short
		Public name_count As Short
	End Structure

	''' <summary>
	''' The 16-byte name is marshalled inline, followed by one byte each for the name number and
	''' flags, 18 bytes in all.
	''' </summary>
	<StructLayout(LayoutKind.Sequential)> _
	Public Structure NAME_BUFFER
		<MarshalAs(UnmanagedType.ByValArray, SizeConst:=16)> _
		Public name() As Byte
		Public name_num As Byte
		Public name_flags As Byte
	End Structure

	''' <summary>
	''' The bytes run blue, green, red, the order of native DIB pixel data, and the structure is
	''' three bytes with no padding.
	''' </summary>
	<StructLayout(LayoutKind.Sequential)> _
	Public Structure RGBTRIPLE
		Public rgbtBlue As Byte
		Public rgbtGreen As Byte
		Public rgbtRed As Byte
	End Structure

	''' <summary>
	''' Integer and Short give the 32- and 16-bit native widths; with sequential layout these eleven
	''' fields make the 40-byte native header.
	''' </summary>
	<StructLayout(LayoutKind.Sequential)> _
	Public Structure BITMAPINFOHEADER
		Public biSize As Integer
		Public biWidth As Integer
		Public biHeight As Integer
		Public biPlanes As Short
		Public biBitCount As Short
		Public biCompression As Integer
		Public biSizeImage As Integer
		Public biXPelsPerMeter As Integer
		Public biYPelsPerMeter As Integer
		Public biClrUsed As Integer
		Public biClrImportant As Integer
	End Structure

	<StructLayout(LayoutKind.Sequential)> _
	Public Structure RGBQUAD
		Public rgbBlue As Byte
		Public rgbGreen As Byte
		Public rgbRed As Byte
		Public rgbReserved As Byte
	End Structure

	''' <summary>
	''' cy comes before cx and y before x, as in the native declaration; pointer-sized members are
	''' IntPtr, so the layout follows the process bitness.
	''' </summary>
	<StructLayout(LayoutKind.Sequential)> _
	Public Structure CREATESTRUCT
		Public lpCreateParams As IntPtr
		Public hInstance As IntPtr
		Public hMenu As IntPtr
		Public hwndParent As IntPtr
		Public cy As Integer
		Public cx As Integer
		Public y As Integer
		Public x As Integer
		Public style As Integer
		Public lpszName As IntPtr
		Public lpszClass As IntPtr
		Public dwExStyle As Integer
	End Structure

	''' <summary>
	''' The four UIntegers hold the 128-bit Unicode subset mask and the two hold the 64-bit code
	''' page mask, both inline.
	''' </summary>
	<StructLayout(LayoutKind.Sequential)> _
	Public Structure FONTSIGNATURE
		<MarshalAs(UnmanagedType.ByValArray, SizeConst:=4)> _
		Public fsUsb() As UInteger
		<MarshalAs(UnmanagedType.ByValArray, SizeConst:=2)> _
		Public fsCsb() As UInteger
	End Structure
End Namespace
