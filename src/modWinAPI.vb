'Windows API deklaracije
Public Module modWinAPI
    ''' <summary>
    ''' Same value as ROP.SRCCOPY, but typed Integer from its literal, which suits the first BitBlt
    ''' declaration, whose dwRop is Int32.
    ''' </summary>
    Public Const SRCCOPY = &HCC0020
    Private Const CORE_DLL As String = "coredll.dll"

    ''' <summary>
    ''' The two BitBlt declarations share the coredll.dll entry point and differ only in the type of
    ''' dwRop and of the result. Passing a ROP member picks the Boolean one below, while an Integer
    ''' picks this one, which returns nonzero on success.
    ''' </summary>
    Public Declare Function BitBlt Lib "coredll.dll" (ByVal hdc As IntPtr, ByVal nXDest As Int32, ByVal nYDest As Int32, ByVal nWidth As Int32, ByVal nHeight As Int32, ByVal hdcSrc As IntPtr, ByVal nXSrc As Int32, ByVal nYSrc As Int32, ByVal dwRop As Int32) As Int32
    '--------------------------------------------------------------------------------------------------------------------
    Public Declare Sub keybd_event Lib "coredll.dll" (ByVal bVk As Byte, ByVal bScan As Byte, ByVal dwFlags As Int32, ByVal dwExtraInfo As Int32)
    ''' <summary>
    ''' Returns IntPtr.Zero when no window matches. Either name may be Nothing to match any value.
    ''' </summary>
    Public Declare Function FindWindow Lib "coredll.dll" (ByVal ClassName As String, ByVal WindowName As String) As IntPtr
    Public Declare Function SetWindowText Lib "coredll.dll" (ByVal hWnd As IntPtr, ByVal lpString As String) As Int32
    ''' <summary>
    ''' The pressed state is the high bit of the Short result, so test whether the value is below
    ''' zero.
    ''' </summary>
    Public Declare Function GetKeyState Lib "coredll.dll" (ByVal VirtKey As Int32) As Short
    Public Declare Function GetAsyncKeyState Lib "coredll.dll" (ByVal VirtKey As Int32) As Short
    '--------------------------------------------------------------------------------------------------------------------
    Public Enum ROP As UInteger
        SRCCOPY = &HCC0020
        SRCPAINT = &HEE0086
        SRCAND = &H8800C6
        SRCINVERT = &H660046
        SRCERASE = &H440328
        NOTSRCCOPY = &H330008
        NOTSRCERASE = &H1100A6
        MERGECOPY = &HC000CA
        MERGEPAINT = &HBB0226
        PATCOPY = &HF00021
        PATPAINT = &HFB0A09
        PATINVERT = &H5A0049
        DSTINVERT = &H550009
        BLACKNESS = &H42
        WHITENESS = &HFF0062
    End Enum
    '--------------------------------------------------------------------------------------------------------------------
    Public Declare Function BitBlt Lib "coredll.dll" (ByVal hdcDest As IntPtr, ByVal nXDest As Int32, ByVal nYDest As Int32, ByVal nWidth As Int32, ByVal nHeight As Int32, ByVal hdcSrc As IntPtr, ByVal nXSrc As Int32, ByVal nYSrc As Int32, ByVal dwRop As ROP) As Boolean
    '--------------------------------------------------------------------------------------------------------------------
    'Port declaration
    '--------------------------------------------------------------------------------------------------------------------
    Public Declare Sub WRITE_PORT_UCHAR Lib "CEDDK.dll" (ByVal adress As Integer, ByVal value As Byte)
    Public Declare Sub WRITE_PORT_USHORT Lib "CEDDK.dll" (ByVal adress As Integer, ByVal value As Integer)
    Public Declare Function READ_PORT_UCHAR Lib "CEDDK.dll" (ByVal adress As Integer) As Byte
    Public Declare Function READ_PORT_USHORT Lib "CEDDK.dll" (ByVal adress As Integer) As Integer
    Public Declare Function READ_PORT_ULONG Lib "CEDDK.dll" (ByVal adress As Integer) As Integer
    '--------------------------------------------------------------------------------------------------------------------
    'Mouse imulation
    '--------------------------------------------------------------------------------------------------------------------
    Public Enum MouseEventFlags
        ''' <summary>
        ''' The S suffix makes these Short literals, which are widened into the Integer enum.
        ''' ABSOLUTE has no suffix because &amp;H8000S would be -32768, and here it keeps the value
        ''' 32768.
        ''' </summary>
        LEFTDOWN = &H2S
        LEFTUP = &H4S
        MIDDLEDOWN = &H20S
        MIDDLEUP = &H40S
        MOVE = &H1S
        ABSOLUTE = &H8000
        RIGHTDOWN = &H8S
        RIGHTUP = &H10S
        WHEEL = &H800S
        XDOWN = &H80S
        XUP = &H100S
    End Enum
    '--------------------------------------------------------------------------------------------------------------------
    Public Enum MouseEventDataXButtons
        [uint] = 0
        XBUTTON1 = 1
        XBUTTON2 = 2
    End Enum
    '--------------------------------------------------------------------------------------------------------------------
    Public Declare Function mouse_event Lib "coredll.dll" (ByVal dwFlags As Int32, ByVal dX As Int32, ByVal dY As Int32, ByVal cButtons As Int32, ByVal dwExtraInfo As Int32) As Boolean
    Public Declare Function TouchCalibrate Lib "coredll.dll" () As Boolean
    ''' <summary>
    ''' The two 32-bit fields of POINTAPI match the Win32 POINT layout, and the structure is filled
    ''' in place through ByRef.
    ''' </summary>
    Public Declare Function GetCursorPos Lib "coredll.dll" Alias "GetCursorPos" (ByRef lpPoint As POINTAPI) As Boolean
    Public Structure POINTAPI
        Dim X As Integer
        Dim Y As Integer
    End Structure
    '--------------------------------------------------------------------------------------------------------------------
    Public Const GENERIC_READ As Integer = &H80000000
    Public Const GENERIC_WRITE As Integer = &H40000000
    Public Const OPEN_EXISTING As Integer = 3
    Public Const FILE_ATTRIBUTE_NORMAL As Integer = &H80
    Public Const FILE_SHARE_READ As Integer = &H1
    Public Const FILE_SHARE_WRITE As Integer = &H2
    ''' <summary>
    ''' Handles from CreateFile and OpenFile are declared Integer here, so failure is detected by
    ''' comparing with -1.
    ''' </summary>
    Public Const INVALID_HANDLE_VALUE As Integer = -1
    Public Const INVALID_SET_FILE_POINTER As Integer = -1
    Public Const FILE_BEGIN As Integer = &H0
    Public Const OF_EXIST As Integer = &H4000
    '--------------------------------------------------------------------------------------------------------------------
    Public Declare Function ReadFile Lib "coredll.dll" (ByVal hFile As Integer, ByVal Buffer() As Byte, ByVal nNumberOfBytesToRead As Integer, ByRef lpNumberOfBytesRead As Integer, ByRef lpOverlapped As OVERLAPPED) As Integer
    Public Declare Function OpenFile Lib "coredll.dll" (ByVal lpFileName As String, ByRef lpReOpenBuff As OFSTRUCT, ByVal uStyle As Integer) As Integer
    ''' <summary>
    ''' lpSecurityAttributes is ByRef, so a SECURITY_ATTRIBUTES value has to be passed even when
    ''' none is wanted.
    ''' </summary>
    Public Declare Function CreateFile Lib "coredll.dll" (ByVal lpFileName As String, ByVal dwDesiredAccess As Integer, ByVal dwShareMode As Integer, ByRef lpSecurityAttributes As SECURITY_ATTRIBUTES, ByVal dwCreationDisposition As Integer, ByVal dwFlagsAndAttributes As Integer, ByVal hTemplateFile As Integer) As Integer

    Public Structure SECURITY_ATTRIBUTES
        Dim nLength As Int32
        Dim lpSecurityDescriptor As IntPtr
        Dim bInheritHandle As Int32
    End Structure

    Public Structure OFSTRUCT
        Dim cBytes As Byte
        Dim fFixedDisk As Byte
        Dim nErrCode As Byte
        Dim Reserved As Byte
        ''' <summary>
        ''' SizeConst makes szPathName an inline block of 128 bytes, matching the fixed path buffer
        ''' of the Win32 OFSTRUCT.
        ''' </summary>
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=128)> Dim szPathName() As Byte
    End Structure

    Public Structure OVERLAPPED
        Dim Internal As Integer
        Dim InternalHigh As Integer
        ''' <summary>
        ''' offset and OffsetHigh together form a 64-bit file position.
        ''' </summary>
        Dim offset As Integer
        Dim OffsetHigh As Integer
        Dim hEvent As Integer
    End Structure
    '--------------------------------------------------------------------------------------------------------------------
    '   Kernel application interupt
    '--------------------------------------------------------------------------------------------------------------------
    Public Declare Function CreateEvent Lib "coredll.dll" Alias "CreateEvent" (ByVal lpEventAttributes As System.IntPtr, ByVal bManualReset As Boolean, ByVal bInitialStatre As Boolean, ByVal lpName As String) As System.IntPtr
    Public Declare Function CloseHandle Lib "coredll.dll" Alias "CloseHandle" (ByVal hObject As System.IntPtr) As Boolean
    Public Declare Function InterruptInitialize Lib "coredll.dll" Alias "InterruptInitialize" (ByVal idInt As Integer, ByVal hEvent As System.IntPtr, ByVal pvData As System.IntPtr, ByVal cbData As Integer) As Boolean
    Public Declare Function WaitForSingleObject Lib "coredll.dll" Alias "WaitForSingleObject" (ByVal handle As IntPtr, ByVal milliseconds As Integer) As Integer
    Public Declare Sub InterruptDone Lib "coredll.dll" Alias "InterruptDone" (ByVal idInt As Integer)
    Public Declare Sub InterruptDisable Lib "coredll.dll" Alias "InterruptDisable" (ByVal idInt As Integer)

    ''' <summary>
    ''' These are results of WaitForSingleObject: WAIT_OBJECT_0 when the event fired, WAIT_TIMEOUT
    ''' when the wait ran out first.
    ''' </summary>
    Public Const WAIT_TIMEOUT As UInteger = &H102
    Public Const WAIT_OBJECT_0 As UInteger = &H0

    ''' <summary>
    ''' Each buffer argument passes the address of one IntPtr variable, so the in and out data are
    ''' each one pointer-sized value, with sizes given in bytes.
    ''' </summary>
    Public Declare Function KernelIoControl Lib "coredll.dll" Alias "KernelIoControl" (ByVal dwIoControlCode As UInt32, ByRef lpInBuf As IntPtr, ByVal nInBufSize As UInt32, ByRef lpOutBuf As IntPtr, ByVal nOutBufSize As UInt32, ByRef lpBytesReturned As UInt32) As UInt32

    Public Const FILE_DEVICE_UNKNOWN As UInt32 = &H22
    Public Const FILE_DEVICE_HAL As UInt32 = &H101
    Public Const FILE_DEVICE_CONSOLE As UInt32 = &H102
    Public Const FILE_DEVICE_PSL As UInt32 = &H103

    Public Const METHOD_BUFFERED As UInt32 = 0
    Public Const METHOD_IN_DIRECT As UInt32 = 1
    Public Const METHOD_OUT_DIRECT As UInt32 = 2
    Public Const METHOD_NEITHER As UInt32 = 3

    Public Const FILE_ANY_ACCESS As UInt32 = 0
    Public Const FILE_READ_ACCESS As UInt32 = 1
    Public Const FILE_WRITE_ACCESS As UInt32 = 2

    Public Function CTL_CODE(ByVal DeviceType As UInt32, ByVal Func As UInt32, ByVal Method As UInt32, ByVal Access As UInt32) As UInt32
        ' DeviceType fills bits 16 and up, Access bits 14 to 15, Func bits 2 to 13 and Method bits
        ' 0 to 1. Func is not masked, so it must stay below 4096 to keep out of the Access bits.
        Return ((DeviceType << 16) Or (Access << 14) Or (Func << 2) Or Method)
    End Function

    ''' <summary>
    ''' Example: FILE_DEVICE_HAL &amp;H101 shifted by 16 gives &amp;H1010000, and function 15
    ''' shifted by 2 adds &amp;H3C, so the reboot code is &amp;H101003C. Functions 38 and 54 give
    ''' &amp;H1010098 and &amp;H10100D8. These are fields rather than constants because a Const
    ''' cannot call CTL_CODE.
    ''' </summary>
    Public IOCTL_HAL_REBOOT As UInt32 = CTL_CODE(FILE_DEVICE_HAL, 15, METHOD_BUFFERED, FILE_ANY_ACCESS)
    Public IOCTL_HAL_REQUEST_SYSINTR As UInt32 = CTL_CODE(FILE_DEVICE_HAL, 38, METHOD_BUFFERED, FILE_ANY_ACCESS)
    Public IOCTL_HAL_RELEASE_SYSINTR As UInt32 = CTL_CODE(FILE_DEVICE_HAL, 54, METHOD_BUFFERED, FILE_ANY_ACCESS)
    '--------------------------------------------------------------------------------------------------------------------
    Public Declare Sub GetLocalTime Lib "coredll.dll" (ByRef lpSystemTime As SYSTEMTIME)
    ''' <summary>
    ''' SetLocalTime returns nonzero when the clock was set. Both time calls read or write the
    ''' SYSTEMTIME in place.
    ''' </summary>
    Public Declare Function SetLocalTime Lib "coredll.dll" (ByRef lpSystemTime As SYSTEMTIME) As Integer
    Public Declare Function GetIdleTime Lib "coredll.dll" Alias "GetIdleTime" () As Integer
    ''' <summary>
    ''' GetTickCount counts milliseconds since start. As an Integer it turns negative after 2^31 ms,
    ''' about 24.8 days, and wraps to zero after about 49.7 days.
    ''' </summary>
    Public Declare Function GetTickCount Lib "coredll.dll" Alias "GetTickCount" () As Integer

    ''' <summary>
    ''' Eight 16-bit fields in Win32 order. DayOfWeek sits between Month and Day, with 0 for Sunday.
    ''' </summary>
    Public Structure SYSTEMTIME
        Dim Year As Short
        Dim Month As Short
        Dim DayOfWeek As Short
        Dim Day As Short
        Dim Hour As Short
        Dim Minute As Short
        Dim Second As Short
        Dim Milliseconds As Short
    End Structure

    ''' <summary>
    ''' dwLength has to be set to the structure size before the call fills the rest; for these eight
    ''' Integers that is 32 bytes.
    ''' </summary>
    Public Declare Function GlobalMemoryStatus Lib "coredll.dll" (ByRef ms As MEMORYSTATUS) As Integer
    Public Structure MEMORYSTATUS
        Dim dwLength As Integer
        Dim dwMemoryLoad As Integer
        Dim dwTotalPhys As Integer
        Dim dwAvailPhys As Integer
        Dim dwTotalPageFile As Integer
        Dim dwAvailPageFile As Integer
        Dim dwTotalVirtual As Integer
        Dim dwAvailVirtual As Integer
    End Structure

    ''' <summary>
    ''' The three sizes come back in bytes as UInt64 through ByRef, and lpDirectoryName may name any
    ''' folder on the volume.
    ''' </summary>
    Public Declare Function GetDiskFreeSpaceEx Lib "coredll.dll" Alias "GetDiskFreeSpaceEx" (ByVal lpDirectoryName As String, ByRef lpFreeBytesAvailable As UInt64, ByRef lpTotalNumberOfBytes As UInt64, ByRef lpTotalNumberOfFreeBytes As UInt64) As Boolean
End Module
