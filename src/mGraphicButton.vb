''' <summary>
''' A flat, dark button drawn by the mButtonLayout base, with a light top-left and a dark
''' bottom-right border. The constructor sets the border colours, white text and one background
''' shared by both states, then builds the brush and border pens. OnPaintBackground picks the
''' pressed or released colour from IsPressed before the base paints, and the border properties
''' rebuild their pen whenever a colour changes.
''' </summary>
Public Class mGraphicButton
    Inherits mButtonLayout

    Protected Border1 As Color
    Protected Border2 As Color

    Public Sub New()
        ClickType = ClickType.MONOSTABLE

        Font = New Font("Arial", 10, FontStyle.Bold)
        BorderColor1 = Color.FromArgb(117, 197, 240)
        BorderColor2 = Color.FromArgb(40, 22, 111)

        TextColor_ = Color.White
        PressedColor = Color.FromArgb(60, 71, 79)
        ReleasedColor = Color.FromArgb(60, 71, 79)
        ReleasedColorBkp = Color.FromArgb(60, 71, 79)

        TextBrush = New SolidBrush(TextColor)
        ' Pen width is read here from BorderPenWidth; the border setters below read it again when
        ' they rebuild a pen.
        BorderPen1 = New Drawing.Pen(BorderColor1, BorderPenWidth)
        BorderPen2 = New Drawing.Pen(BorderColor2, BorderPenWidth)

        MyBase.BackColor = ReleasedColor

        Invalidate()


    End Sub

    Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)
        If IsPressed = False Then
            BackColor = ReleasedColor
        Else
            BackColor = PressedColor
        End If

        MyBase.OnPaintBackground(e)
    End Sub
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
    End Sub

    Public Property Border_LeftTop() As Color
        Get
            Return BorderColor1
        End Get
        Set(ByVal Value As Color)
            BorderColor1 = Value
            ' The old pen is disposed before it is replaced so its GDI handle is released, and
            ' Invalidate then repaints with the new colour.
            If BorderPen1 IsNot Nothing Then BorderPen1.Dispose()
            BorderPen1 = New Drawing.Pen(BorderColor1, BorderPenWidth)
            Invalidate()
        End Set
    End Property

    Public Property Border_RightBottom() As Color
        Get
            Return BorderColor2
        End Get
        Set(ByVal Value As Color)
            BorderColor2 = Value
            If BorderPen2 IsNot Nothing Then BorderPen2.Dispose()
            BorderPen2 = New Drawing.Pen(BorderColor2, BorderPenWidth)
            Invalidate()
        End Set
    End Property

End Class
