' Stand-in for Microsoft.WindowsCE.Forms (the .NET Compact Framework assembly of the panel):
' LogFont with the enums the program sets, and MessageWindow/Message for frmMain's WinMessage.
' Only the members the program calls.
Imports System.Drawing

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

    ''' <summary>A hidden window; messages sent to its handle reach WndProc.</summary>
    Public Class MessageWindow
        Implements IDisposable

        Private ReadOnly window As Receiver

        Public Sub New()
            window = New Receiver(Me)
            window.CreateHandle(New System.Windows.Forms.CreateParams() With {.Caption = ""})
        End Sub

        Public ReadOnly Property Hwnd As IntPtr
            Get
                Return window.Handle
            End Get
        End Property

        Protected Overridable Sub WndProc(ByRef m As Message)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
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
