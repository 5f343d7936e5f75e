' Stand-in for Microsoft.WindowsCE.Forms (the .NET Compact Framework assembly of the panel):
' LogFont with the enums the program sets, and MessageWindow/Message for frmMain's WinMessage.
' Only the members the program calls. MessageWindow also stands in for the panel's device manager:
' it sends WM_DEVICECHANGE when a USB stick or a USB-serial device comes or goes.
Imports System.Drawing
Imports System.IO
Imports System.Runtime.InteropServices
Imports Microsoft.Win32

Namespace Microsoft.WindowsCE.Forms

    Public Enum LogFontWeight
        DontCare = 0
        Normal = 400
        Bold = 700
    End Enum

    Public Enum LogFontQuality As Byte
        [Default] = 0
        NonAntiAliased = 3
        ClearType = 5
    End Enum

    Public Enum LogFontPrecision As Byte
        [Default] = 0
    End Enum

    Public Enum LogFontClipPrecision As Byte
        [Default] = 0
    End Enum

    Public Enum LogFontPitchAndFamily As Byte
        [Default] = 0
    End Enum

    Public Enum LogFontCharSet As Byte
        [Default] = 1
    End Enum

    ''' <summary>The fields of a Win32 LOGFONT; Height is the cell height in pixels.</summary>
    Public Class LogFont
        Public Height As Integer
        Public Width As Integer
        Public Escapement As Integer
        Public Orientation As Integer
        Public Weight As LogFontWeight
        Public Italic As Byte
        Public Underline As Byte
        Public StrikeOut As Byte
        Public CharSet As LogFontCharSet
        Public OutPrecision As LogFontPrecision
        Public ClipPrecision As LogFontClipPrecision
        Public Quality As LogFontQuality
        Public PitchAndFamily As LogFontPitchAndFamily
        Public FaceName As String
    End Class

    Public Structure Message
        Public HWnd As IntPtr
        Public Msg As Integer
        Public WParam As IntPtr
        Public LParam As IntPtr
    End Structure

    ''' <summary>
    ''' A hidden window; messages sent to its handle reach WndProc. Once a second (on the thread that
    ''' made it) it looks for the USB devices and sends WM_DEVICECHANGE (DBT_DEVICEARRIVAL or
    ''' DBT_DEVICEREMOVECOMPLETE, a DEV_BROADCAST_PORT with the device name) when one comes or goes:
    ''' the stick "DSK1:" is the root folder the storage manager's USB-disk profile names ("USB Disk"
    ''' without one); a USB-serial device "COMn:" (n 3..9, the FTDI driver's numbers) is a link ./COMn
    ''' in the working directory, like the panel's own ./COM2, listed under HKLM\Drivers\Active while
    ''' it is there.
    ''' </summary>
    Public Class MessageWindow
        Implements IDisposable

        Private ReadOnly window As Receiver
        Private ReadOnly tmrDevices As New System.Windows.Forms.Timer With {.Interval = 1000}
        Private ReadOnly dicPresent As Dictionary(Of String, Boolean)

        Public Sub New()
            window = New Receiver(Me)
            window.CreateHandle(New System.Windows.Forms.CreateParams() With {.Caption = ""})
            dicPresent = DevicesPresent()
            For Each kv As KeyValuePair(Of String, Boolean) In dicPresent
                If kv.Key.StartsWith("COM") Then SetActiveDriver(kv.Key, kv.Value)
            Next
            AddHandler tmrDevices.Tick, AddressOf CheckDevices
            tmrDevices.Start()
        End Sub

        Private Shared Function DevicesPresent() As Dictionary(Of String, Boolean)
            Dim strFolder As String = "USB Disk"
            Dim rkey As RegistryKey = Registry.LocalMachine.OpenSubKey("System\StorageManager\Profiles\USBHDProfile")
            If rkey IsNot Nothing Then strFolder = CStr(rkey.GetValue("Folder", strFolder)) : rkey.Close()
            Dim dicDevices As New Dictionary(Of String, Boolean) From {{"DSK1:", Directory.Exists("\" & strFolder)}}
            For n As Integer = 3 To 9
                dicDevices.Add("COM" & n & ":", File.Exists("COM" & n))
            Next
            Return dicDevices
        End Function

        Private Shared Sub SetActiveDriver(ByVal strDevice As String, ByVal bolPresent As Boolean)
            Dim strKey As String = "Drivers\Active\" & strDevice.TrimEnd(":"c)
            If bolPresent Then
                Using rkey As RegistryKey = Registry.LocalMachine.CreateSubKey(strKey)
                    rkey.SetValue("Name", strDevice)
                End Using
            Else
                Registry.LocalMachine.DeleteSubKey(strKey, False)
            End If
        End Sub

        Private Sub CheckDevices(ByVal sender As Object, ByVal e As EventArgs)
            For Each kv As KeyValuePair(Of String, Boolean) In DevicesPresent()
                If dicPresent(kv.Key) = kv.Value Then Continue For
                dicPresent(kv.Key) = kv.Value
                If kv.Key.StartsWith("COM") Then SetActiveDriver(kv.Key, kv.Value)
                ' DEV_BROADCAST_PORT: size, device type 3 (port), reserved, then the name inline.
                Dim intSize As Integer = 12 + 2 * (kv.Key.Length + 1)
                Dim ptr As IntPtr = Marshal.AllocHGlobal(intSize)
                Marshal.WriteInt32(ptr, 0, intSize)
                Marshal.WriteInt32(ptr, 4, 3)
                Marshal.WriteInt32(ptr, 8, 0)
                Marshal.Copy((kv.Key & ChrW(0)).ToCharArray(), 0, ptr + 12, kv.Key.Length + 1)
                Try
                    WndProc(New Message With {.HWnd = Hwnd, .Msg = &H219, .WParam = New IntPtr(If(kv.Value, &H8000, &H8004)), .LParam = ptr})
                Finally
                    Marshal.FreeHGlobal(ptr)
                End Try
            Next
        End Sub

        Public ReadOnly Property Hwnd As IntPtr
            Get
                Return window.Handle
            End Get
        End Property

        Protected Overridable Sub WndProc(ByRef m As Message)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            tmrDevices.Dispose()
            window.DestroyHandle()
        End Sub

        Private Class Receiver
            Inherits System.Windows.Forms.NativeWindow
            Private ReadOnly owner As MessageWindow

            Public Sub New(owner As MessageWindow)
                Me.owner = owner
            End Sub

            Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
                Dim msg As New Message With {.HWnd = m.HWnd, .Msg = m.Msg, .WParam = m.WParam, .LParam = m.LParam}
                owner.WndProc(msg)
                MyBase.WndProc(m)
            End Sub
        End Class
    End Class

End Namespace
