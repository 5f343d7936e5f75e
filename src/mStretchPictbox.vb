''' <summary>
''' Picture box that scales its whole image to fill the client area and draws one line of text over
''' it, in a chosen font and color. The text properties feed OnPaint. Setting MainText, MainFont,
''' MarginLeft or MainForeColor repaints at once, while TextAlign takes effect only on the next
''' repaint. When the control is disposed it also disposes the font held in MainFont, so that Font
''' object should not be shared with other controls.
''' </summary>
Public Class mStretchPictbox
    Inherits PictureBox
    Enum TextAlignType As Byte
        TopLeft = 1
        MiddleLeft = 4
        MiddleCenter = 5
        TwoButtonsLeft = 10
        OneButtonLeft = 11
    End Enum
    '-------------------------------------------------------------------------------------------------
    Private _aligntype As TextAlignType = TextAlignType.MiddleLeft
    Public Property TextAlign() As TextAlignType
        Get
            Return _aligntype
        End Get
        Set(ByVal Value As TextAlignType)
            _aligntype = Value
        End Set
    End Property
    '-------------------------------------------------------------------------------------------------
    Private MainText_ As String
    Public Property MainText() As String
        Get
            Return MainText_
        End Get
        Set(ByVal Value As String)
            MainText_ = Value
            Invalidate()
        End Set
    End Property
    '-------------------------------------------------------------------------------------------------
    Private MarginLeft_ As Integer = 10
    Public Property MarginLeft() As Integer
        Get
            Return MarginLeft_
        End Get
        Set(ByVal Value As Integer)
            MarginLeft_ = Value
            Invalidate()
        End Set
    End Property
    '-------------------------------------------------------------------------------------------------
    Private MainFont_ As Font
    Public Property MainFont() As Font
        Get
            Return MainFont_
        End Get
        Set(ByVal Value As Font)
            MainFont_ = Value
            Invalidate()
        End Set
    End Property
    '-------------------------------------------------------------------------------------------------
    Private MainForeColor_ As Color = Color.Black
    Public Property MainForeColor() As Color
        Get
            Return MainForeColor_
        End Get
        Set(ByVal Value As Color)
            MainForeColor_ = Value
            Invalidate()
        End Set
    End Property
    '-------------------------------------------------------------------------------------------------
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' Without an image nothing is painted at all, not even the text. The base OnPaint is never
        ' called, so this method fully replaces PictureBox painting.
        If Me.Image Is Nothing Then
            Return
        End If
        ' The full source rectangle is stretched to ClientRectangle whatever SizeMode says, so the
        ' image's aspect ratio follows the control's shape.
        e.Graphics.DrawImage(Me.Image, Me.ClientRectangle, New Rectangle(0, 0, Me.Image.Width, Me.Image.Height), GraphicsUnit.Pixel)

        Dim g As Graphics = e.Graphics
        '------------------------------------------------
        Dim Size As SizeF
        ' In Visual Basic a Nothing string compares equal to "", so unset text also skips drawing.
        ' MainFont must be set before any text, because MeasureString and DrawString need a font.
        If MainText_ <> "" Then
            'Draw the watermark 
            Dim PosX As Integer
            Dim PosY As Integer
            '------------------------------------------------------------------------------------------------
            Size = g.MeasureString(MainText_, MainFont_)
            Select Case _aligntype
                Case TextAlignType.MiddleLeft
                    PosX = MarginLeft
                    ' Example: a Height of 50 and a text 20 high give 25 - 10 = 15. CInt rounds
                    ' halves to even, so 15.5 becomes 16.
                    PosY = CInt((Me.Height / 2) - (Size.Height / 2))
                Case TextAlignType.TopLeft
                    PosX = MarginLeft
                    PosY = 0
                Case TextAlignType.MiddleCenter
                    ' Example: a 200 by 50 control and an 80 by 20 text give PosX 60 and PosY 15.
                    ' Text wider than the control gets a negative PosX and is clipped on both
                    ' sides.
                    PosX = CInt(((Me.Width - Size.Width) / 2))
                    PosY = CInt(((Me.Height - Size.Height) / 2))
                Case TextAlignType.TwoButtonsLeft
                    ' Both button layouts put the text at fixed pixel offsets, ignoring MarginLeft
                    ' and the control size.
                    PosX = 104
                    PosY = 1
                Case TextAlignType.OneButtonLeft
                    PosX = 54
                    PosY = 1
            End Select
            '------------------------------------------------------------------------------------------------
            Using br As New SolidBrush(MainForeColor_)
                g.DrawString(MainText_, MainFont_, br, PosX, PosY)
            End Using
        End If
        '------------------------------------------------------------------------------------------------
        g = Nothing
    End Sub
    '------------------------------------------------------------------------------------------------
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Once disposed here, the Font object is unusable for any other holder that still
        ' references it.
        If MainFont_ IsNot Nothing Then MainFont_.Dispose()
        MyBase.Dispose(disposing)
    End Sub
End Class
