' Stand-in for ImageLoader.dll (the panel's native image library): AlphaBMP and ImgLoader, done
' with System.Drawing. Only the members the program calls.
Imports System.Drawing
Imports System.IO

Namespace ImageLoader

    Public Class AlphaBMP
        ''' <summary>Draws the image in the stream, with its alpha channel, over the target.</summary>
        Public Shared Sub getAlphaBitmapStr(target As Bitmap, alpha As MemoryStream)
            If target Is Nothing OrElse alpha Is Nothing Then Return
            Using img As New Bitmap(alpha), g As Graphics = Graphics.FromImage(target)
                g.DrawImage(img, 0, 0, img.Width, img.Height)
            End Using
        End Sub
    End Class

    Public Class ImgLoader
        Implements IDisposable

        Private ReadOnly bmp As Bitmap

        Private Sub New(bmp As Bitmap)
            Me.bmp = bmp
        End Sub

        Public Shared Function CreateFromFile(path As String) As ImgLoader
            ' GDI+ needs the stream of a decoded bitmap for its whole life, so a copy is kept.
            Using fs As New FileStream(path, FileMode.Open, FileAccess.Read), decoded As New Bitmap(fs)
                Return New ImgLoader(New Bitmap(decoded))
            End Using
        End Function

        Public ReadOnly Property Width As Integer
            Get
                Return bmp.Width
            End Get
        End Property

        Public ReadOnly Property Height As Integer
            Get
                Return bmp.Height
            End Get
        End Property

        Public ReadOnly Property Image As ImgLoader
            Get
                Return Me
            End Get
        End Property

        ''' <summary>Draws the whole image scaled into dest on the device context.</summary>
        Public Sub Draw(hdc As IntPtr, dest As Rectangle, src As IntPtr)
            Using g As Graphics = Graphics.FromHdc(hdc)
                g.DrawImage(bmp, dest)
            End Using
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            bmp.Dispose()
        End Sub
    End Class

End Namespace
