' A menu-bar control built on mButtonLayout that draws a bevelled bar with optional right-aligned
' value text and optional icons, and turns presses into single, double and long click flags. A 200
' ms FlashTimer, started by the first mouse-down, drives the timing. MenuBar_MouseDown advances
' the single/double state, FlashTimer_Tick counts ticks to mark a long press and to finish a
' released press, and ResetBar returns every flag and the tick count to idle. OnPaint reads the
' timer and IsPressed to choose the background colour and the bevel direction.
Imports System
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Data.SqlServerCe
Imports System.ComponentModel
Imports System.Windows.Forms
Imports Microsoft.WindowsCE
Imports Microsoft.WindowsCE.Forms
Imports PrecisionImage.ImageLoader
Imports mPhoton_S.GlobalVariables
Imports ICSharpCode.SharpZipLib.Zip

Partial Public Class mMenuBar
    Inherits mButtonLayout
    Private Const AddRatio As Double = 0.05
    Private ChangeColor As Color = Color.Red
    Private UnChangeColor As Color = Color.White
    ''' <summary>
    ''' Declared with upper bound 8, so it holds nine elements, 0 to 8; Dispose clears these
    ''' references but does not dispose the buttons.
    ''' </summary>
    Public AdditionalControls(8) As mGraphicButton
    ''' <summary>
    ''' Read by MenuBar_MouseUp: when non-zero, releasing the mouse does not reset the bar, so the
    ''' timer keeps running until FlashTimer_Tick finishes the press.
    ''' </summary>
    Public AddControlsNumber As Byte
    Public AdditionalSelected As Byte
    Private AddSelectedShowEnabled_ As Boolean
    Public Property [AddSelectedShowEnabled]() As Boolean
        Get
            Return AddSelectedShowEnabled_
        End Get
        Set(ByVal Value As Boolean)
            AddSelectedShowEnabled_ = Value
        End Set
    End Property
    ''' <summary>
    ''' Set by FlashTimer_Tick when the fifth tick, about one second at the 200 ms interval, finds
    ''' the bar still pressed; cleared only by ResetBar.
    ''' </summary>
    Public ReadOnly Property [LongClicked]() As Boolean
        Get
            Return LongClicked_
        End Get
    End Property
    Private LongClicked_ As Boolean = False
    ''' <summary>
    ''' SingleClicked and DoubleClicked are advanced by MenuBar_MouseDown: idle becomes single on
    ''' the first press and single becomes double on the second; any further press changes nothing
    ''' until ResetBar clears both.
    ''' </summary>
    Public ReadOnly Property [SingleClicked]() As Boolean
        Get
            Return SingleClicked_
        End Get
    End Property
    Private SingleClicked_ As Boolean = False
    Public ReadOnly Property [DoubleClicked]() As Boolean
        Get
            Return DoubleClicked_
        End Get
    End Property
    Private DoubleClicked_ As Boolean = False
    ''' <summary>
    ''' FlashTimerTicks counts ticks since the timer was last restarted and is compared against 5
    ''' and 25 in FlashTimer_Tick.
    ''' </summary>
    Private FlashTimer As Timer
    Private FlashTimerTicks As Integer
    Private BarType_ As csBarType
    Public Property [BarType]() As csBarType
        Get
            Return BarType_
        End Get
        Set(ByVal Value As csBarType)
            BarType_ = Value
        End Set
    End Property

    Public Overrides Property IcoFilePath() As String
        Get
            Return MyBase.IcoFilePath
        End Get
        Set(ByVal Value As String)
            ' After LoadIcoImage builds the icon, its MouseDown is wired to MenuBar_MouseDown, so
            ' pressing the icon starts the same click tracking as pressing the bar.
            IcoFilePath_ = Value
            LoadIcoImage()
            If IsIco Then
                AddHandler IconPictBox.MouseDown, AddressOf MenuBar_MouseDown
            End If
        End Set
    End Property

    Protected IsLeftIco As Boolean
    Protected LeftIconPictBox As mStretchPictbox
    Public LeftIcoFilePath_ As String

    Public Overridable Property [LeftIcoFilePath]() As String
        Get
            Return LeftIcoFilePath_
        End Get
        Set(ByVal Value As String)
            LeftIcoFilePath_ = Value
            ' TextLocate runs after the icon is added so the text layout is recomputed with the
            ' icon present.
            LoadLeftIcoImage()
            TextLocate()
        End Set
    End Property
    Private ValueTextVisible As Boolean = True
    Private ValueText_ As String ' Value Text.

    Public Property [ValueText]() As String
        Get
            Return ValueText_
        End Get
        Set(ByVal Value As String)
            ValueText_ = Value
            ' Invalidate makes OnPaint redraw the value text at the right edge of the bar.
            Invalidate()
        End Set
    End Property
    Private ValueData_ As Double
    Public Property [ValueData]() As Double
        Get
            Return ValueData_
        End Get
        Set(ByVal Value As Double)
            ' Stored only; unlike ValueText, changing it triggers no repaint.
            ValueData_ = Value
        End Set
    End Property

    Private CopyFile_Name As String
    Private CopyFile_DestFolder As String
    Private CopyFile_ID As Integer
    Private bolCopyFileFinished As Boolean
    Private bolFileCopied As Boolean

    Public Property LeftIcoImage() As Image
        Get
            ' Returns Nothing until one of the left-icon loaders has created the picture box.
            If LeftIconPictBox IsNot Nothing Then
                Return LeftIconPictBox.Image
            End If
            Return Nothing
        End Get
        Set(ByVal value As Image)
            ' Has no effect once a left icon exists, because LoadLeftIcoImage2 is guarded by
            ' IsLeftIco.
            LoadLeftIcoImage2(value)
        End Set
    End Property

    Public Sub New(ByVal BarNumber As Integer)
        Code = BarNumber
        ValueText = ""
        AddSelectedShowEnabled = True

        'Set for refreshing-timer for the pressed state...
        FlashTimer = New Timer()
        ' The timer starts disabled; MenuBar_MouseDown enables it on the first press.
        FlashTimer.Enabled = False
        AddHandler FlashTimer.Tick, AddressOf FlashTimer_Tick
        FlashTimer.Interval = 200
        FlashTimerTicks = 0

        Me.ClickType = mPhoton_S.ClickType.MENU_BAR
        Me.PlacementType = mPhoton_S.PlacementType.MENU_BAR

        Font = FontFromLogFont(Font_24px_bold)
        Width = 640
        Height = 54

        BorderColor1 = Color.FromArgb(117, 197, 240)
        BorderColor2 = Color.FromArgb(40, 22, 111)

        TextColor_ = Color.White
        PressedColor = Color.FromArgb(113, 147, 174)
        ReleasedColor = Color.FromArgb(90, 101, 109)

        TextBrush = New SolidBrush(TextColor)
        BorderPen1 = New Pen(BorderColor1, 2)
        BorderPen2 = New Pen(BorderColor2, 2)

        BackColor = ReleasedColor

        AddHandler MouseDown, AddressOf MenuBar_MouseDown
        AddHandler MouseUp, AddressOf MenuBar_MouseUp
        AddHandler Click, AddressOf MenuBar_Click
        'DecodeBarNumber, length, fontsize, buttontitle position
        DecodeBarNumber(BarNumber)
        Invalidate()
    End Sub
    Public Sub MenuBar_Click(ByVal sender As Object, ByVal e As EventArgs)

    End Sub

    Public Sub LoadLeftIcoImage()
        ' IsLeftIco makes this a one-time setup: later calls, even with a different path, leave
        ' the existing icon in place. An empty path creates nothing and leaves IsLeftIco False, so
        ' a later path can still load.
        If Not IsLeftIco Then
            If LeftIcoFilePath <> "" Then
                Dim IcoImage As Image = clsResources.getBitmap(LeftIcoFilePath)
                LeftIconPictBox = New mStretchPictbox()
                LeftIconPictBox.Image = IcoImage
                LeftIconPictBox.Left = BorderPenWidth
                LeftIconPictBox.Top = BorderPenWidth
                ' The icon is a square inset by the border width on each side; with Height 54 and
                ' a border width of 2 it is 50 by 50 at (2, 2).
                LeftIconPictBox.Width = Height - 2 * BorderPenWidth
                LeftIconPictBox.Height = Height - 2 * BorderPenWidth
                AddHandler LeftIconPictBox.MouseDown, AddressOf LeftIconPictBox_MouseDown
                AddHandler LeftIconPictBox.MouseUp, AddressOf LeftIconPictBox_MouseUp
                AddHandler LeftIconPictBox.Click, AddressOf LeftIconPictBox_Click
                Controls.Add(LeftIconPictBox)
                IsLeftIco = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same layout as LoadLeftIcoImage, but it takes an image already in memory instead of a path.
    ''' </summary>
    Private Sub LoadLeftIcoImage2(ByVal Obrazek As Image)
        If Not IsLeftIco Then
            LeftIconPictBox = New mStretchPictbox()
            LeftIconPictBox.Image = Obrazek
            LeftIconPictBox.Left = BorderPenWidth
            LeftIconPictBox.Top = BorderPenWidth
            LeftIconPictBox.Width = Height - 2 * BorderPenWidth
            LeftIconPictBox.Height = Height - 2 * BorderPenWidth
            AddHandler LeftIconPictBox.MouseDown, AddressOf LeftIconPictBox_MouseDown
            AddHandler LeftIconPictBox.MouseUp, AddressOf LeftIconPictBox_MouseUp
            AddHandler LeftIconPictBox.Click, AddressOf LeftIconPictBox_Click
            Controls.Add(LeftIconPictBox)
            IsLeftIco = True
        End If
    End Sub
    Protected Sub LeftIconPictBox_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Icon events are forwarded to the base class handlers so the child picture box does not
        ' swallow clicks meant for the bar; mouse down and up are forwarded for the left button
        ' only.
        MyBase.OnClick(e)
    End Sub
    Protected Sub LeftIconPictBox_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        If e.Button = MouseButtons.Left Then
            MyBase.OnMouseDown(e)
        End If
    End Sub

    Protected Sub LeftIconPictBox_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
        If e.Button = MouseButtons.Left Then
            MyBase.OnMouseUp(e)
        End If
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)

        Dim gr As Graphics = e.Graphics

        ' Background follows the timer: the pressed colour while a press is being tracked, the
        ' released colour otherwise.
        If Not FlashTimer.Enabled Then
            BackColor = ReleasedColor
        Else
            BackColor = PressedColor
        End If

        ' Swapping the light and dark pens between the two branches flips the bevel, so the bar
        ' looks raised when released and sunken when pressed.
        If Not IsPressed Then
            gr.DrawLine(BorderPen1, 0, 1, Width - 1, 1)
            gr.DrawLine(BorderPen2, Width - 1, 0, Width - 1, Height - 1)
            gr.DrawLine(BorderPen2, 1, Height - 1, Width - 1, Height - 1)
            gr.DrawLine(BorderPen1, 1, 0, 1, Height - 1)
        Else
            gr.DrawLine(BorderPen2, 0, 1, Width - 1, 1)
            gr.DrawLine(BorderPen1, Width - 1, 0, Width - 1, Height)
            gr.DrawLine(BorderPen1, 0, Height - 1, Width - 1, Height - 1)
            gr.DrawLine(BorderPen2, 1, 0, 1, Height - 1)
        End If

        ' VB's And evaluates both sides; an empty ValueText skips drawing entirely.
        If ValueText <> "" And ValueTextVisible = True Then
            Dim sz As SizeF = gr.MeasureString(ValueText, Font)

            If IsIco And IsChecked Then
                ' Text sits 10 px from the right edge and is vertically centred; with an icon
                ' shown while checked it moves a further Height pixels left. Example: Width 640,
                ' Height 54 and text 100 by 24 give x = 640 - 10 - 54 - 100 = 476 and y = 27 - 12
                ' = 15.
                gr.DrawString(ValueText, Font, TextBrush, Width - 10 - Height - sz.Width, Height / 2 - sz.Height / 2)
            Else
                gr.DrawString(ValueText, Font, TextBrush, Width - 10 - sz.Width, Height / 2 - sz.Height / 2)
            End If
        End If

    End Sub

    Protected Sub FlashTimer_Tick(ByVal sender As Object, ByVal e As EventArgs)
        FlashTimerTicks = FlashTimerTicks + 1
        ' At 200 ms per tick, tick 5 comes about one second after the timer started.
        If FlashTimerTicks = 5 Then
            If IsPressed Then
                LongClicked_ = True
            End If
        ElseIf FlashTimerTicks >= 25 Then
            If Not IsPressed Then
                ' Reset bar
                ResetBar()
                ' Show additional controls.
                ShowSelectedAdditional()
            Else
                FlashTimerTicks = 0
                ' Toggling Enabled off and on restarts the interval countdown together with the
                ' zeroed tick count.
                FlashTimer.Enabled = False
                FlashTimer.Enabled = True
            End If
        End If
    End Sub
    Public Sub ResetBar()
        ' Clears all click tracking, so the next mouse-down starts a new single click; Invalidate
        ' repaints the released look.
        FlashTimer.Enabled = False
        IsPressed = False
        FlashTimerTicks = 0
        LongClicked_ = False
        SingleClicked_ = False
        DoubleClicked_ = False
        Invalidate()
    End Sub
    Public Sub RestartFlashTimer()
        ' Unlike StartTimer, this also zeroes the tick count, so the 5 and 25 tick thresholds are
        ' measured from now.
        FlashTimer.Enabled = False
        FlashTimerTicks = 0
        FlashTimer.Enabled = True
    End Sub

    Public Sub StopTimer()
        FlashTimer.Enabled = False
    End Sub
    Public Sub StartTimer()
        FlashTimer.Enabled = True
    End Sub
    Protected Sub MenuBar_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        If (SingleClicked_ = False) And (DoubleClicked_ = False) Then
            FlashTimer.Enabled = True
            SingleClicked_ = True
        ElseIf (SingleClicked_ = True) And (DoubleClicked_ = False) Then
            SingleClicked_ = False
            DoubleClicked_ = True
        End If
    End Sub

    Protected Sub MenuBar_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
        ' With no additional controls, a release ends the press at once. A double click is
        ' therefore recorded only when no reset happens between the two presses.
        If AddControlsNumber = 0 Then
            FlashTimer.Enabled = False
            FlashTimerTicks = 0
            ResetBar()
        End If
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The timer is stopped first so no Tick runs after the pens and brush are released.
        FlashTimer.Enabled = False
        FlashTimer.Dispose()
        TextBrush.Dispose()
        BorderPen1.Dispose()
        BorderPen2.Dispose()
        If Not AdditionalControls Is Nothing Then
            System.Array.Clear(AdditionalControls, 0, AdditionalControls.Length)
        End If
        MyBase.Dispose(disposing)
    End Sub
End Class
