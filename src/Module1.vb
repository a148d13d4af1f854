' Declares entry points into a native QR encoding library, along with the sequential structure
' that carries settings and data across that boundary. Callers initialize a context, pass it by
' reference to an encode call and free it afterwards. Passing by reference lets the native side
' read and update the caller's structure. Encode2File instead takes its settings as plain
' arguments and needs no context.
Imports System.Runtime.InteropServices

Module Module1
    Public Class LibWrap
        ''' <summary>
        ''' A ByRef structure is marshaled in and out, so fields the native code sets are copied
        ''' back into the caller's variable.
        ''' </summary>
        <DllImport("QRCodeEncodeDll.dll", EntryPoint:="InitWorkSpace", CallingConvention:=CallingConvention.StdCall)> _
        Public Shared Sub InitWorkSpace(ByRef ctxQr As tagQRCODECONTEXT)
        End Sub

        <DllImport("QRCodeEncodeDll.dll", EntryPoint:="QRCodeEncode2File", CallingConvention:=CallingConvention.StdCall)> _
        Public Shared Function QRCodeEncode2File(ByRef ctxQr As tagQRCODECONTEXT, ByVal sFile As String) As Boolean
        End Function

        <DllImport("QRCodeEncodeDll.dll", EntryPoint:="QRCodeEncode2Bitmap", CallingConvention:=CallingConvention.Cdecl)> _
        Public Shared Function QRCodeEncode2Bitmap(ByRef ctxQr As tagQRCODECONTEXT) As Long
        End Function

        <DllImport("QRCodeEncodeDll.dll", EntryPoint:="FreeWorkSpace", CallingConvention:=CallingConvention.Cdecl)> _
        Public Shared Function FreeWorkSpace(ByRef ctxQr As tagQRCODECONTEXT) As Boolean
        End Function

        <DllImport("QRCodeEncodeDll.dll", EntryPoint:="Encode2File", CallingConvention:=CallingConvention.Cdecl)> _
        Public Shared Function Encode2File(ByVal pData As String, ByVal nCorrectionLevel As Integer, ByVal nMargin As Integer, _
        ByVal nPixelSize As Integer, ByVal pImageFile As String) As Boolean
        End Function
    End Class


    ''' <summary>
    ''' Sequential layout keeps the fields in declaration order, so this order must match the native
    ''' structure. Inserting, removing or reordering a field shifts the offset of every field after
    ''' it.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
Public Structure tagQRCODECONTEXT
        Public nVersion As Integer
        Public nCorrectionLevel As Integer
        Public nEncodeMode As Integer

        Public nEci As Integer
        Public nFnc1Mode As Integer

        Public nStructuredAppendIndex As Integer
        Public nStructuredAppendCounter As Integer
        Public nApplicationIndicator As Integer

        Public bStructuredAppend As Byte
        Public bProcessTilde As Byte
        Public bAutoConfigurate As Byte

        ''' <summary>
        ''' ByValArray places SizeConst bytes inline in the structure instead of passing a pointer
        ''' to them.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=7100)> _
        Public cData() As Byte
        ''' <summary>
        ''' A structure cannot give its instance fields initializers, so cData stays Nothing until
        ''' this method runs.
        ''' </summary>
        Public Sub Initialize()
            ReDim cData(7100)
        End Sub

        Public nSize As Integer
        ''' <summary>
        ''' nMargin and nPixelSize are single bytes, so they hold only values from 0 to 255.
        ''' </summary>
        Public nMargin As Byte
        Public nPixelSize As Byte

        Public clBackGround As Integer
        Public clForeGround As Integer

    End Structure

End Module
