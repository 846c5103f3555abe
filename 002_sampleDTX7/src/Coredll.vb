Imports System.Runtime.InteropServices
''' <summary>Windows CE の coredll.dll が提供するシリアルポートとウィンドウの関数</summary>
Module Coredll

    ''' <summary>
    ''' GENERIC_READ and GENERIC_WRITE are access bits for CreateFile's dwDesiredAccess and are
    ''' OR-ed together to open for both directions. &amp;H80000000 fits an Integer only as a
    ''' negative value, but that is the same bit pattern the native DWORD expects.
    ''' </summary>
    Public Const GENERIC_READ As Integer = &H80000000
    Public Const GENERIC_WRITE As Integer = &H40000000
    ''' <summary>
    ''' OPEN_EXISTING makes CreateFile fail when the named device is absent instead of creating
    ''' anything.
    ''' </summary>
    Public Const OPEN_EXISTING As Integer = 3
    Public Const FILE_ATTRIBUTE_NORMAL As Integer = &H80
    ''' <summary>
    ''' CreateFile returns this value on failure, so its IntPtr result is compared against it after
    ''' conversion.
    ''' </summary>
    Public Const INVALID_HANDLE_VALUE As Integer = -1

    ''' <summary>
    ''' Sequential layout keeps the native field order; Flags packs the native bit fields into one
    ''' Integer, and DCBlength must hold the structure size before a SetCommState call.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Public Structure DCB
        Public DCBlength As Integer
        Public BaudRate As Integer
        Public Flags As Integer
        Public wReserved As Short
        Public XonLim As Short
        Public XoffLim As Short
        Public ByteSize As Byte
        Public Parity As Byte
        Public StopBits As Byte
        Public XonChar As Byte
        Public XoffChar As Byte
        Public ErrorChar As Byte
        Public EofChar As Byte
        Public EvtChar As Byte
        Public wReserved1 As Short
    End Structure

    ''' <summary>
    ''' All values are milliseconds; a read's total limit is multiplier × bytes + constant, so
    ''' multiplier 10, constant 100 and 50 bytes give 600 ms.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Public Structure COMMTIMEOUTS
        Public ReadIntervalTimeout As Integer
        Public ReadTotalTimeoutMultiplier As Integer
        Public ReadTotalTimeoutConstant As Integer
        Public WriteTotalTimeoutMultiplier As Integer
        Public WriteTotalTimeoutConstant As Integer
    End Structure

    ''' <summary>
    ''' Security attributes and template are passed as IntPtr.Zero on this platform; the result is a
    ''' port handle or INVALID_HANDLE_VALUE.
    ''' </summary>
    Public Declare Function CreateFile Lib "coredll.dll" (ByVal lpFileName As String, ByVal dwDesiredAccess As Integer, _
        ByVal dwShareMode As Integer, ByVal lpSecurityAttributes As IntPtr, ByVal dwCreationDisposition As Integer, _
        ByVal dwFlagsAndAttributes As Integer, ByVal hTemplateFile As IntPtr) As IntPtr
    ''' <summary>
    ''' With lpOverlapped as IntPtr.Zero the write is synchronous, and lpNumberOfBytesWritten
    ''' receives the count actually sent.
    ''' </summary>
    Public Declare Function WriteFile Lib "coredll.dll" (ByVal hFile As IntPtr, ByVal lpBuffer() As Byte, _
        ByVal nNumberOfBytesToWrite As Integer, ByRef lpNumberOfBytesWritten As Integer, ByVal lpOverlapped As IntPtr) As Boolean
    Public Declare Function CloseHandle Lib "coredll.dll" (ByVal hObject As IntPtr) As Boolean
    ''' <summary>
    ''' GetCommState and SetCommState are used as a pair: read the DCB, change fields, write it back
    ''' so untouched settings keep their values.
    ''' </summary>
    Public Declare Function GetCommState Lib "coredll.dll" (ByVal hFile As IntPtr, ByRef lpDCB As DCB) As Boolean
    Public Declare Function SetCommState Lib "coredll.dll" (ByVal hFile As IntPtr, ByRef lpDCB As DCB) As Boolean
    Public Declare Function GetCommTimeouts Lib "coredll.dll" (ByVal hFile As IntPtr, ByRef lpCommTimeouts As COMMTIMEOUTS) As Boolean
    Public Declare Function SetCommTimeouts Lib "coredll.dll" (ByVal hFile As IntPtr, ByRef lpCommTimeouts As COMMTIMEOUTS) As Boolean
    Public Declare Function GetCommModemStatus Lib "coredll.dll" (ByVal hFile As IntPtr, ByRef lpModemStat As Integer) As Boolean
    ''' <summary>
    ''' Form2 passes this handle to the scanner open call.
    ''' </summary>
    Public Declare Function GetForegroundWindow Lib "coredll.dll" () As IntPtr

End Module
