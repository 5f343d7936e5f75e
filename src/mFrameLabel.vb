''' <summary>
''' Label whose text is drawn in TextColor, aligned left, right or centred, with a frame in
''' FrameColor drawn round it while IsFrame is True (the selected row of the select lists).
''' </summary>
Public Class mFrameLabel
    Inherits Control

    Public Enum Alignment
        Left
        Right
        Center
    End Enum

    Private Const TextMargin As Integer = 4

    Private bolFrame As Boolean
    Private clrFrame As Color = Color.Black
    Private clrText As Color = Color.Black
    Private alignText As Alignment = Alignment.Left

    Public Property IsFrame() As Boolean
        Get
            Return bolFrame
        End Get
        Set(ByVal value As Boolean)
            bolFrame = value
            Invalidate()
        End Set
    End Property

    Public Property FrameColor() As Color
        Get
            Return clrFrame
        End Get
        Set(ByVal value As Color)
            clrFrame = value
            Invalidate()
        End Set
    End Property

    Public Property TextColor() As Color
        Get
            Return clrText
        End Get
        Set(ByVal value As Color)
            clrText = value
            Invalidate()
        End Set
    End Property

    Public Property TextAlignment() As Alignment
        Get
            Return alignText
        End Get
        Set(ByVal value As Alignment)
            alignText = value
            Invalidate()
        End Set
    End Property

    Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
        Invalidate()
        MyBase.OnTextChanged(e)
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        Dim sf As New StringFormat(StringFormatFlags.NoWrap)
        sf.LineAlignment = StringAlignment.Center
        Select Case alignText
            Case Alignment.Right
                sf.Alignment = StringAlignment.Far
            Case Alignment.Center
                sf.Alignment = StringAlignment.Center
        End Select
        Using brText As New SolidBrush(clrText)
            e.Graphics.DrawString(Text, Font, brText, New RectangleF(TextMargin, 0, Width - 2 * TextMargin, Height), sf)
        End Using
        If bolFrame Then
            Using penFrame As New Pen(clrFrame, 2)
                e.Graphics.DrawRectangle(penFrame, 1, 1, Width - 2, Height - 2)
            End Using
        End If
        MyBase.OnPaint(e)
    End Sub
End Class
