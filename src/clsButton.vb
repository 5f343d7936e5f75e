' Owner-drawn Windows CE button that paints a state bitmap and then its text. OnMouseDown sets
' _isDown, and OnMouseUp then calls OnClick, which acts only while _isDown is set: it clears the
' flag, flips Active on non-monostable buttons and raises Click. OnPaintBackground picks the
' disabled, normal or active image, plain or pressed, from those flags. OnPaint places the text by
' Text_Align and the margins. With TransparentBackground on a clsLabel2 parent, the parent image
' under the button is copied into ParentBg for blending with a named alpha resource.
Option Explicit On


Imports Microsoft.WindowsCE.Forms
Imports System.Drawing
Imports System.Windows.Forms

Public Class clsButton
    Inherits Control

    Public Index As Integer

    Public TextMarginLeft As Integer
    Public TextMarginRight As Integer
    Public TextMarginTop As Integer
    Public TextMarginBottom As Integer

    Public Enum TextAlignType As Byte
        TopLeft = 1
        TopCenter = 2
        TopRight = 3

        MiddleLeft = 4
        MiddleCenter = 5
        MiddleRight = 6

        BottomLeft = 7
        BottomCenter = 8
        BottomRight = 9
    End Enum

    Public Text_Align As TextAlignType

    Public Monostable As Boolean

    Public IMG_Normal As Bitmap
    ''' <summary>
    ''' The _Alpha strings are resource names passed to clsResources.getBitmapStream, used only in
    ''' transparent mode when the matching bitmap is Nothing.
    ''' </summary>
    Public IMG_Normal_Alpha As String
    Public IMG_Normal_over As Bitmap
    Public IMG_Normal_over_Alpha As String

    Public IMG_Active As Bitmap
    Public IMG_Active_Alpha As String
    Public IMG_Active_Over As Bitmap
    Public IMG_Active_Over_Alpha As String

    Public IMG_Disabled As Bitmap
    Public IMG_Disabled_Alpha As String

    Public TransparentBackground As Boolean
    ''' <summary>
    ''' A 24-bit copy of the part of the parent's BackgroundImg covered by this control, rebuilt on
    ''' parent change and resize.
    ''' </summary>
    Private ParentBg As Bitmap

    Public DisabledColor As Color = ColorFromRgb(4276545)

    ''' <summary>
    ''' Refers to the same Bitmap object as whichever IMG_ field was chosen at the last background
    ''' paint, except in transparent mode, where it briefly holds a temporary copy that is disposed
    ''' after drawing.
    ''' </summary>
    Private _background As Bitmap
    Private _background_alpha As String


    Private foreColorTmp As Color
    Private _active As Boolean
    Private _disabled As Boolean

    Public Property Active() As Boolean
        Get
            Return _active
        End Get
        Set(ByVal Value As Boolean)
            ' Skipping equal values avoids a redraw when nothing changes.
            If _active = Value Then Exit Property
            _active = Value
            Refresh()
        End Set
    End Property

    Public Property Disabled() As Boolean
        Get
            Return _disabled
        End Get
        Set(ByVal Value As Boolean)
            If _disabled = Value Then Exit Property
            _disabled = Value
            Refresh()
        End Set
    End Property

    Public Overrides Property Text() As String
        Get
            Return MyBase.Text
        End Get
        Set(ByVal Value As String)
            MyBase.Text = Value
            ' Unlike Active and Disabled, every assignment redraws, even of the same text.
            Refresh()
        End Set
    End Property


    Private _isOver As Boolean = False 'Mouse is over the control (at least one pixel)
    Private _isDown As Boolean = False

    Public Sub New()
        MyBase.New()
        ' Buttons act as plain push buttons unless Monostable is cleared, which makes each click
        ' toggle Active.
        Me.Monostable = True
        Me._active = False
        Me._disabled = False
        Me.TransparentBackground = False
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
        Try
            ' A release on a disabled control clears the pressed state and redraws, so the button
            ' does not stay drawn as pressed.
            If Not Me.Enabled Or _disabled Then _isDown = False : Me.Refresh() : Exit Sub 'Nothing should happen.
            If _isDown = True Then
                'дествия при отжатии, после нажатия на кнопку
                Me.OnClick(e) 'виртуальный щелчок
            Else
                _isDown = False
                Me.Refresh()
            End If
            ' Any exception raised by handlers is caught and dropped here, so handler failures are
            ' not seen by callers.
            MyBase.OnMouseUp(e) 'raise overridden event.

        Catch ex As Exception

        End Try
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        Try
            ' A second press while already pressed is ignored, which keeps a single BeepShort and
            ' redraw per press.
            If Not Me.Enabled Or _isDown Or _disabled Then Exit Sub 'Nothing should happen.
            BeepShort()

            _isDown = True
            Me.Refresh()
            MyBase.OnMouseDown(e) 'raise overridden event.

        Catch ex As Exception

        End Try
    End Sub

    Protected Overrides Sub OnClick(ByVal e As EventArgs)


        If Not Me.Enabled Or _disabled Then Exit Sub 'Nothing should happen.

        ' This guard makes OnClick act only for a click that follows a press seen by OnMouseDown;
        ' any later call after the reset returns here.
        If Not _isDown Then Exit Sub

        _isDown = False
        If Not Me.Monostable Then Me._active = Not Me._active
        Me.Refresh()
        MyBase.OnClick(e) 'raise overridden event.
    End Sub

    Protected Overrides Sub OnParentChanged(ByVal e As System.EventArgs)
        MyBase.OnParentChanged(e)
        Try
            ' Only a clsLabel2 parent exposes BackgroundImg, so other parents leave ParentBg
            ' unchanged.
            If Not Me.TransparentBackground OrElse Not TypeOf Parent Is clsLabel2 Then Exit Sub

            Dim p As clsLabel2 = Parent
            If Not p Is Nothing AndAlso Not p.BackgroundImg Is Nothing Then
                If Not Me.ParentBg Is Nothing Then ParentBg.Dispose()
                ParentBg = New Bitmap(Width, Height, System.Drawing.Imaging.PixelFormat.Format24bppRgb)
                Dim gr As Graphics = Graphics.FromImage(ParentBg)
                ' The source rectangle is this control's bounds in parent coordinates, drawn at
                ' 0,0, so ParentBg lines up pixel for pixel with the control.
                gr.DrawImage(p.BackgroundImg, 0, 0, New Rectangle(Me.Left, Me.Top, Me.Width, Me.Height), GraphicsUnit.Pixel)
                gr.Dispose()
            End If
        Catch ex As Exception

        End Try
    End Sub

    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        MyBase.OnResize(e)
        Try
            ' Same rebuild as OnParentChanged, since a new size needs a ParentBg of matching
            ' dimensions.
            If Not Me.TransparentBackground OrElse Not TypeOf Me.Parent Is clsLabel2 Then Exit Sub

            Dim p As clsLabel2 = Parent
            If Not p Is Nothing AndAlso Not p.BackgroundImg Is Nothing Then
                If Not Me.ParentBg Is Nothing Then ParentBg.Dispose()
                ParentBg = New Bitmap(Width, Height, System.Drawing.Imaging.PixelFormat.Format24bppRgb)
                Dim gr As Graphics = Graphics.FromImage(ParentBg)
                gr.DrawImage(p.BackgroundImg, 0, 0, New Rectangle(Me.Left, Me.Top, Me.Width, Me.Height), GraphicsUnit.Pixel)
                gr.Dispose()
            End If
        Catch ex As Exception

        End Try
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim g As Graphics = e.Graphics

        ' Empty text draws nothing; the background comes from OnPaintBackground.
        If Not Me.Text.Equals("") Then
            Dim sf As New System.Drawing.StringFormat

            Dim sSize As System.Drawing.SizeF = e.Graphics.MeasureString(Me.Text, Me.Font)
            Dim X, Y As Integer
            ' Example for MiddleCenter: Width 100 and text width 40 give X = 30 + TextMarginLeft;
            ' Height 30 and text height 14 give Y = 8 + TextMarginTop. For the right-aligned
            ' cases, width 100, text 40 and right margin 5 give X = 55. Centred positions add the
            ' left or top margin rather than subtracting the right or bottom one.
            Select Case Me.Text_Align
                Case TextAlignType.BottomLeft
                    X = Me.TextMarginLeft
                    Y = Me.Height - sSize.Height - Me.TextMarginBottom
                    sf.Alignment = System.Drawing.StringAlignment.Near
                Case TextAlignType.BottomCenter
                    X = CInt((Me.Width - sSize.Width) / 2) + Me.TextMarginLeft
                    Y = Me.Height - sSize.Height - Me.TextMarginBottom
                    sf.Alignment = System.Drawing.StringAlignment.Center
                Case TextAlignType.BottomRight
                    X = Me.Width - sSize.Width - Me.TextMarginRight
                    Y = Me.Height - sSize.Height - Me.TextMarginBottom
                    sf.Alignment = System.Drawing.StringAlignment.Far
                Case TextAlignType.TopLeft
                    X = Me.TextMarginLeft
                    Y = Me.TextMarginTop
                    sf.Alignment = System.Drawing.StringAlignment.Near
                Case TextAlignType.TopCenter
                    X = CInt((Me.Width - sSize.Width) / 2) + Me.TextMarginLeft
                    Y = Me.TextMarginTop
                    sf.Alignment = System.Drawing.StringAlignment.Center
                Case TextAlignType.TopRight
                    X = Me.Width - sSize.Width - Me.TextMarginRight
                    Y = Me.TextMarginTop
                    sf.Alignment = System.Drawing.StringAlignment.Far
                Case TextAlignType.MiddleLeft
                    X = Me.TextMarginLeft
                    Y = CInt((Me.Height - sSize.Height) / 2) + Me.TextMarginTop
                    sf.Alignment = System.Drawing.StringAlignment.Near
                Case TextAlignType.MiddleCenter
                    X = CInt((Me.Width - sSize.Width) / 2) + Me.TextMarginLeft
                    Y = CInt((Me.Height - sSize.Height) / 2) + Me.TextMarginTop
                    sf.Alignment = System.Drawing.StringAlignment.Center
                Case TextAlignType.MiddleRight
                    X = Me.Width - sSize.Width - Me.TextMarginRight
                    Y = CInt((Me.Height - sSize.Height) / 2) + Me.TextMarginTop
                    sf.Alignment = System.Drawing.StringAlignment.Far
                ' Text_Align starts at 0, which matches no member, so a button left unset is drawn
                ' centred.
                Case Else
                    X = CInt((Me.Width - sSize.Width) / 2) + Me.TextMarginLeft
                    Y = CInt((Me.Height - sSize.Height) / 2) + Me.TextMarginTop
                    sf.Alignment = System.Drawing.StringAlignment.Center
            End Select

            Dim sz As New System.Drawing.RectangleF(X, Y, sSize.Width, sSize.Height)
            ' Disabled text uses DisabledColor; Enabled False alone does not change the colour.
            If Me._disabled Then
                Me.foreColorTmp = Me.DisabledColor
            Else
                Me.foreColorTmp = Me.ForeColor
            End If
            Using br As New SolidBrush(Me.foreColorTmp)
                e.Graphics.DrawString(Me.Text, Me.Font, br, sz, sf)
            End Using
        End If


    End Sub

    Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)

        ' With Disabled set but no IMG_Disabled, the normal or active images below are used, as
        ' for an enabled button.
        If Me._disabled And Not Me.IMG_Disabled Is Nothing Then
            Me._background = Me.IMG_Disabled
            Me._background_alpha = Me.IMG_Disabled_Alpha
            e.Graphics.DrawImage(Me._background, 0, 0)
        Else
            ' Monostable buttons ignore _active and switch only between the normal and pressed
            ' images.
            If Monostable Then
                If Me._isDown Then
                    Me._background = Me.IMG_Normal_over
                    Me._background_alpha = Me.IMG_Normal_over_Alpha
                Else
                    Me._background = Me.IMG_Normal
                    Me._background_alpha = Me.IMG_Normal_Alpha
                End If
            Else
                If Me._active Then
                    If Me._isDown Then
                        Me._background = Me.IMG_Active_Over
                        Me._background_alpha = Me.IMG_Active_Over_Alpha
                    Else
                        Me._background = Me.IMG_Active
                        Me._background_alpha = Me.IMG_Active_Alpha
                    End If
                Else
                    If Me._isDown Then
                        Me._background = Me.IMG_Normal_over
                        Me._background_alpha = Me.IMG_Normal_over_Alpha
                    Else
                        Me._background = Me.IMG_Normal
                        Me._background_alpha = Me.IMG_Normal_Alpha
                    End If
                End If
            End If


            If Not Me._background Is Nothing Then
                ' Images are drawn at their own size from the top-left corner, without scaling to
                ' the control.
                e.Graphics.DrawImage(Me._background, 0, 0)
            ElseIf Me.TransparentBackground AndAlso Not ParentBg Is Nothing AndAlso Not Me._background_alpha Is Nothing Then
                If Not Me._background Is Nothing Then Me._background.Dispose()
                ' The alpha data is applied to a fresh copy each paint, so ParentBg itself stays
                ' unblended for later paints.
                Me._background = New Bitmap(Me.ParentBg)
                ImageLoader.AlphaBMP.getAlphaBitmapStr(Me._background, clsResources.getBitmapStream(Me._background_alpha))
                e.Graphics.DrawImage(Me._background, 0, 0)
                Me._background.Dispose()
                Me._background = Nothing
            End If
        End If
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The image bitmaps held in the fields are disposed along with the control, so the same
        ' Bitmap objects must not be shared with other live controls.
        If Not Me._background Is Nothing Then Me._background.Dispose()
        If Not Me.IMG_Active Is Nothing Then Me.IMG_Active.Dispose()
        If Not Me.IMG_Active_Over Is Nothing Then Me.IMG_Active_Over.Dispose()
        If Not Me.IMG_Disabled Is Nothing Then Me.IMG_Disabled.Dispose()
        If Not Me.IMG_Normal Is Nothing Then Me.IMG_Normal.Dispose()
        If Not Me.IMG_Normal_over Is Nothing Then Me.IMG_Normal_over.Dispose()


        MyBase.Dispose(disposing)
    End Sub

    End Class
