''' <summary>
''' Custom-drawn label control that paints its own text, an optional border and an optional
''' background bitmap instead of relying on base rendering. When TransparentBackground is set and
''' the control sits inside another clsLabel2 that has a BackgroundImg, OnParentChanged and OnResize
''' copy the part of the parent's bitmap under this control's bounds into its own BackgroundImg.
''' OnPaintBackground draws that bitmap at 0,0, so the child appears see-through, and then draws the
''' border over it. OnPaint positions the text from TextAlign and the four margins, and uses
''' DisabledColor while the control is disabled. Setting Enabled or Text repaints at once, and
''' Dispose releases the bitmap and both border pens.
''' </summary>
Public Class clsLabel2
    Inherits Control

    ''' <summary>
    ''' When true, a left-button press calls BeepShort before the control takes focus.
    ''' </summary>
    Public BeepON As Boolean

    'Animated GIF support test vars
    Public BackgroundImg As Bitmap

    Public TransparentBackground As Boolean

    Enum LabelBorderStyle
        None
        FixedSingle
        Fixed3DInner
        Fixed3DOuter
    End Enum
    ''' <summary>
    ''' The field defaults to None (value 0), so no border is drawn unless a style is chosen.
    ''' </summary>
    Public Border As LabelBorderStyle

    Public BorderPen As New Pen(Color.Black, 1.0F)
    ''' <summary>
    ''' Fixed3DInner draws this pen on the bottom and right edges, and Fixed3DOuter draws it on the
    ''' top and left edges.
    ''' </summary>
    Public BorderPen_Brighter As New Pen(Color.AliceBlue, 1.0F)

    Public DisabledColor As Color = ColorFromRgb(&H808080)

    ''' <summary>
    ''' Values start at 1, so an unset or out-of-range value falls to the Case Else branch in
    ''' OnPaint and is drawn middle-centered.
    ''' </summary>
    Enum TextAlignType
        TopLeft = 1
        TopCenter
        TopRight
        MiddleLeft
        MiddleCenter
        MiddleRight
        BottomLeft
        BottomCenter
        BottomRight
    End Enum
    Public TextAlign As TextAlignType = TextAlignType.MiddleLeft

    Public TextMarginLeft, TextMarginRight, _
           TextMarginTop, TextMarginBottom As Integer


    Public Overloads Property Enabled() As Boolean
        Get
            Return MyBase.Enabled
        End Get
        Set(ByVal Value As Boolean)
            ' Refresh repaints synchronously so the switch between ForeColor and DisabledColor
            ' shows immediately.
            MyBase.Enabled = Value
            Me.Refresh()
        End Set
    End Property


    Public Overloads Property Text() As String
        Get
            Return MyBase.Text
        End Get
        Set(ByVal Value As String)
            Try
                MyBase.Text = Value
                ' Invalidate followed by Update forces an immediate repaint rather than waiting
                ' for the next paint cycle.
                Me.Invalidate()
                Me.Update()
            Catch ex As Exception
                'For Mobiles must be squelched because throws an exception since 
                ' control is not visible yet... we can just ignore for now...
            End Try
        End Set
    End Property


    Public Sub New()
        Me.TransparentBackground = True
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        If BeepON = True And e.Button = MouseButtons.Left Then
            BeepShort()
        End If
        ' Focus is taken before the base call, so MouseDown handlers already see this control as
        ' focused.
        Me.Focus()
        MyBase.OnMouseDown(e)


    End Sub


    Protected Overrides Sub OnParentChanged(ByVal e As EventArgs)
        MyBase.OnParentChanged(e)
        ' The background is copied only when transparency is on and the new parent is another
        ' clsLabel2; other parents keep the normal background.
        If Not (Me.TransparentBackground AndAlso TypeOf Me.Parent Is clsLabel2) Then
            Return
        End If

        Try
            Dim parentControl As clsLabel2 = TryCast(Me.Parent, clsLabel2)
            ' Bail if we have a parent but it doesn't have a back img loaded
            If Not parentControl Is Nothing Then
                If parentControl.BackgroundImg Is Nothing Then Exit Sub
                If Not Me.BackgroundImg Is Nothing Then Me.BackgroundImg.Dispose()
                ' The copy is 24bpp with no alpha channel, so it is an opaque snapshot of the
                ' parent's pixels. A zero width or height makes the constructor throw, which the
                ' empty Catch absorbs.
                Me.BackgroundImg = New Bitmap(Me.Width, Me.Height, System.Drawing.Imaging.PixelFormat.Format24bppRgb)
                Dim g As Graphics = Graphics.FromImage(Me.BackgroundImg)
                ' Left and Top are relative to the parent's client area, and the parent draws its
                ' bitmap at 0,0. The source rectangle therefore picks exactly the pixels under
                ' this control; for example, a child at (10,5) sized 50x20 copies parent pixels
                ' 10..59 by 5..24.
                g.DrawImage(parentControl.BackgroundImg, 0, 0, _
                  New Rectangle(Me.Left, Me.Top, Me.Width, Me.Height), _
                  GraphicsUnit.Pixel)
                g.Dispose()
            End If
        Catch ex As Exception
        End Try
    End Sub

    Protected Overrides Sub OnResize(ByVal e As EventArgs)
        MyBase.OnResize(e)
        ' Same copy as OnParentChanged, repeated here so the snapshot matches the new size; a move
        ' without a resize does not refresh it.
        If Not (Me.TransparentBackground AndAlso TypeOf Me.Parent Is clsLabel2) Then
            Return
        End If

        Try
            Dim parentControl As clsLabel2 = TryCast(Me.Parent, clsLabel2)
            ' Bail if we have a parent but it doesn't have a back img loaded
            If Not parentControl Is Nothing Then
                If parentControl.BackgroundImg Is Nothing Then Exit Sub
                If Not Me.BackgroundImg Is Nothing Then Me.BackgroundImg.Dispose()
                Me.BackgroundImg = New Bitmap(Me.Width, Me.Height, System.Drawing.Imaging.PixelFormat.Format24bppRgb)
                Dim g As Graphics = Graphics.FromImage(Me.BackgroundImg)
                g.DrawImage(parentControl.BackgroundImg, 0, 0, _
                  New Rectangle(Me.Left, Me.Top, Me.Width, Me.Height), _
                  GraphicsUnit.Pixel)
                g.Dispose()
            End If
        Catch ex As Exception
        End Try
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        Dim g As Graphics = e.Graphics
        Dim m1 As SizeF = g.MeasureString(Me.Text, Me.Font)

        ' When Text is empty no text is drawn, but the base OnPaint still runs so Paint handlers
        ' fire.
        If Not Me.Text.Equals("") Then
            Dim renderBrush As SolidBrush
            Dim drawFormat As New StringFormat
            Dim renderArea As RectangleF
            ' Measuring with a space on each side makes the layout box slightly wider than the
            ' bare text, giving a little padding.
            Dim textSize As SizeF = e.Graphics.MeasureString(" " & Me.Text & " ", Me.Font)
            Dim x, y As Integer

            Select Case Me.TextAlign
                Case TextAlignType.BottomLeft
                    x = Me.TextMarginLeft
                    y = CType(Me.Height - (textSize.Height) - Me.TextMarginBottom, Integer)
                    drawFormat.Alignment = StringAlignment.Near
                Case TextAlignType.BottomCenter
                    ' Centering example: Width 100 and a measured width of 40 give x = 30 plus
                    ' TextMarginLeft.
                    x = CType((Me.Width - textSize.Width) / 2, Integer) + Me.TextMarginLeft
                    y = CType(Me.Height - (textSize.Height) - Me.TextMarginBottom, Integer)
                    drawFormat.Alignment = StringAlignment.Center
                Case TextAlignType.BottomRight
                    ' Right-aligned example: Width 100, a measured width of 40 and a right margin
                    ' of 5 give x = 55, so the 40-wide box ends at 95.
                    x = CType(Me.Width - textSize.Width - Me.TextMarginRight, Integer)
                    y = CType(Me.Height - textSize.Height - Me.TextMarginBottom, Integer)
                    drawFormat.Alignment = StringAlignment.Far
                Case TextAlignType.TopLeft
                    x = Me.TextMarginLeft
                    y = Me.TextMarginTop
                    drawFormat.Alignment = StringAlignment.Near
                Case TextAlignType.TopCenter
                    x = CType((Me.Width - textSize.Width) / 2, Integer) + Me.TextMarginLeft
                    y = Me.TextMarginTop
                    drawFormat.Alignment = StringAlignment.Center
                Case TextAlignType.TopRight
                    x = CType(Me.Width - textSize.Width - Me.TextMarginRight, Integer)
                    y = Me.TextMarginTop
                    drawFormat.Alignment = StringAlignment.Far
                Case TextAlignType.MiddleLeft
                    x = Me.TextMarginLeft
                    ' Middle example: Height 30 and a measured height of 14 give y = 8 plus
                    ' TextMarginTop.
                    y = CType((Me.Height - textSize.Height) / 2, Integer) + Me.TextMarginTop
                    drawFormat.Alignment = StringAlignment.Near

                Case TextAlignType.MiddleCenter
                    x = CType((Me.Width - textSize.Width) / 2, Integer) + Me.TextMarginLeft
                    y = CType((Me.Height - textSize.Height) / 2, Integer) + Me.TextMarginTop
                    drawFormat.Alignment = StringAlignment.Center
                Case TextAlignType.MiddleRight
                    x = CType(Me.Width - textSize.Width - Me.TextMarginRight, Integer)
                    y = CType((Me.Height - textSize.Height) / 2, Integer) + Me.TextMarginTop
                    drawFormat.Alignment = StringAlignment.Far
                Case Else
                    ' Use middle center if the value wasn't valid.
                    x = CType((Me.Width - textSize.Width) / 2, Integer) + Me.TextMarginLeft
                    y = CType((Me.Height - textSize.Height) / 2, Integer) + Me.TextMarginTop
                    drawFormat.Alignment = StringAlignment.Center
            End Select
            ' The box is exactly the padded text size, so drawFormat.Alignment only shifts text
            ' within that small box, not within the control.
            renderArea = New RectangleF(x, y, textSize.Width, textSize.Height)

            If Me.Enabled Then
                renderBrush = New SolidBrush(Me.ForeColor)
            Else
                renderBrush = New SolidBrush(Me.DisabledColor)
            End If
            e.Graphics.DrawString(Me.Text, Me.Font, renderBrush, renderArea, drawFormat)
        End If

        MyBase.OnPaint(e)
    End Sub

    Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)
        ' A BackgroundImg, whether copied from a parent or assigned directly, replaces the normal
        ' background fill entirely.
        If Not Me.BackgroundImg Is Nothing Then
            e.Graphics.DrawImage(Me.BackgroundImg, 0, 0)
        Else
            MyBase.OnPaintBackground(e)
        End If

        ' The border is drawn after the background so it sits on top of any bitmap.
        Select Case Me.Border
            Case LabelBorderStyle.FixedSingle
                ' Width - 1 and Height - 1 are used because DrawRectangle covers one pixel more
                ' than the given size, which keeps the right and bottom edges visible.
                e.Graphics.DrawRectangle(Me.BorderPen, 0, 0, Me.Width - 1, Me.Height - 1)

            Case LabelBorderStyle.Fixed3DInner
                ' Inner style: the dark pen traces left then top, and the bright pen traces bottom
                ' then right, so the area looks sunken.
                Dim darkPts() As Point = {New Point(0, Me.Height - 2), _
                   New Point(0, 0), New Point(Me.Width - 2, 0)}
                Dim brightPts() As Point = {New Point(0, Me.Height - 1), _
                   New Point(Me.Width - 1, Me.Height - 1), _
                   New Point(Me.Width - 1, 1)}

                e.Graphics.DrawLines(Me.BorderPen_Brighter, brightPts)
                e.Graphics.DrawLines(Me.BorderPen, darkPts)

            Case LabelBorderStyle.Fixed3DOuter
                ' Outer style swaps the point sets, putting the bright pen top-left and the dark
                ' pen bottom-right, so the area looks raised.
                Dim darkPts() As Point = {New Point(0, Me.Height - 1), _
               New Point(Me.Width - 1, Me.Height - 1), _
               New Point(Me.Width - 1, 1)}
                Dim brightPts() As Point = {New Point(0, Me.Height - 2), _
               New Point(0, 0), New Point(Me.Width - 2, 0)}

                e.Graphics.DrawLines(Me.BorderPen_Brighter, brightPts)
                e.Graphics.DrawLines(Me.BorderPen, darkPts)
        End Select

    End Sub


    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The bitmap and both pens are released on every call, whatever the value of disposing,
        ' before base cleanup.
        If Not Me.BackgroundImg Is Nothing Then
            Me.BackgroundImg.Dispose()
        End If
        Me.BorderPen.Dispose()
        Me.BorderPen_Brighter.Dispose()

        MyBase.Dispose(disposing)
    End Sub

End Class
