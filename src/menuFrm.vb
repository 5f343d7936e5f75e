' Shows one level of a touch menu as a vertical stack of ctrMenuBar controls built from clsMenu,
' and ctrMenuBar draws each bar and runs its action. ShowLevel replaces the panel's bars with
' those of the requested level. Pressing a bar highlights it and starts a 100 ms timer that
' removes the highlight after about 2.6 seconds. Dragging a pressed bar scrolls the stack in
' 27-pixel steps and clears the bar's Clicked flag, so OnMouseUp and OnClick do nothing for a
' press that became a scroll. An undragged press runs the bar's OptFunction on mouse up.
Imports System.math

Public Class frmMenu

    Private Bars() As ctrMenuBar

    ''' <summary>
    ''' The bar drawn as pressed, shared by the mouse handlers and the timer; Nothing when none is.
    ''' </summary>
    Private ActiveBar As ctrMenuBar
    Private TimeoutTimer As System.Windows.Forms.Timer
    ''' <summary>
    ''' Counts 100 ms ticks since the press; a drag resets it to PRESS_TIMEOUT.
    ''' </summary>
    Private TimeoutTicks As Integer
    Private Const TIMER_TICK As Integer = 100
    Private Const PRESS_TIMEOUT As Integer = 5 '5 * TIMER_TICK = 500msec
    Private Const UP_TIMEOUT As Integer = 25 '25 * TIMER_TICK = 2500msec
    Private MouseX_0 As Integer, MouseY_0 As Integer
    ''' <summary>
    ''' Set once the last bar reaches its bottom stop at 324; it blocks upward scrolling until the
    ''' user drags down.
    ''' </summary>
    Private LastBarVisible As Boolean = False
    Private MenuStruct As New clsMenu

    Public Sub New()

        MyBase.New()

        TimeoutTimer = New System.Windows.Forms.Timer
        TimeoutTimer.Enabled = False
        TimeoutTimer.Interval = TIMER_TICK
        AddHandler TimeoutTimer.Tick, AddressOf TimeoutTimer_Tick

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub


    ''' <summary>
    ''' Bars are stacked at a 54-pixel pitch matching each bar's height, so bar 3 sits at Top 162.
    ''' Old bars are removed and disposed first, and an unknown level leaves the panel empty but
    ''' still shows the form.
    ''' </summary>
    Public Sub ShowLevel(ByVal levelIndex As String)
        Const STEP_H As Integer = 54

        Dim mPage As clsMenuLevel
        Dim i As Integer
        Dim ctr As ctrMenuBar

        Me.SuspendLayout()
        ActiveBar = Nothing
        TimeoutTicks = 0

        If Bars IsNot Nothing AndAlso Bars.Length > 0 Then
            For i = 0 To Bars.Length - 1
                BarsPanel.Controls.Remove(Bars(i))
                Bars(i).Dispose()
            Next i
            Array.Clear(Bars, 0, Bars.Length)
        End If

        If MenuStruct.MenuLevels.Contains(levelIndex) Then mPage = MenuStruct.MenuLevels.Item(levelIndex)
        Bars = Nothing

        If mPage IsNot Nothing Then
            ReDim Bars(mPage.Bars.Length - 1)
            For i = 0 To mPage.Bars.Length - 1
                ctr = New ctrMenuBar(mPage.Bars(i))
                ctr.Location = New System.Drawing.Point(0, STEP_H * i)
                AddHandler ctr.MouseDown, AddressOf BarMouseDown
                AddHandler ctr.MouseMove, AddressOf BarMouseMove

                Bars(i) = ctr
                BarsPanel.Controls.Add(ctr)
            Next i
        End If
        Me.ResumeLayout(False)
        Me.Show()
    End Sub

    ''' <summary>
    ''' Hides the single menu form kept in GlobalVariables, if one exists, without disposing it.
    ''' </summary>
    Public Shared Sub CloseMenu()
        If (GlobalVariables.frmMainMenu IsNot Nothing) Then
            GlobalVariables.frmMainMenu.Hide()
        End If
    End Sub

    ''' <summary>
    ''' Restores the resting colour and raised border, so the next tick or press starts with no
    ''' active bar.
    ''' </summary>
    Private Sub LiftButton()
        TimeoutTimer.Enabled = False
        TimeoutTicks = 0
        If (ActiveBar IsNot Nothing) Then
            ActiveBar.BackColor = System.Drawing.Color.FromArgb(90, 101, 109)
            ActiveBar.Border = clsLabel2.LabelBorderStyle.Fixed3DOuter
        End If
        ActiveBar = Nothing
    End Sub

    Private Sub TimeoutTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs)
        TimeoutTicks += 1
        ' The count is raised before the test, so a fresh press is lifted on the 26th tick, about
        ' 2.6 seconds; after a drag set it to 5, the lift comes 21 ticks later.
        If TimeoutTicks > UP_TIMEOUT Then LiftButton() : Return
    End Sub

    Private Sub BarMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        MouseX_0 = e.X
        MouseY_0 = e.Y
        If (ActiveBar IsNot Nothing) Then
            LiftButton()
        End If

        ActiveBar = CType(sender, ctrMenuBar)
        ' Clicked stays true unless a drag follows, and it gates both OnClick and the action in
        ' OnMouseUp.
        ActiveBar.Clicked = True
        ActiveBar.BackColor = System.Drawing.Color.FromArgb(113, 147, 174)
        ActiveBar.Border = clsLabel2.LabelBorderStyle.Fixed3DInner
        TimeoutTimer.Enabled = True
    End Sub

    Private Sub BarMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Const STEP_V As Integer = 27

        ' Scrolling needs the left button, a pressed bar and at least eight bars, since Length - 1
        ' must exceed 6.
        If (ActiveBar IsNot Nothing) AndAlso (e.Button = System.Windows.Forms.MouseButtons.Left) And (Bars.Length - 1 > 6) Then
            Dim STEP_Y As Integer = MouseY_0 - e.Y
            Dim TargetTop As Integer
            ' More than 27 pixels upward moves the stack up 27 unless the last bar is visible;
            ' more than 27 downward moves it down 27 and clears LastBarVisible; smaller drags do
            ' nothing.
            If (STEP_Y > STEP_V And Not LastBarVisible) Then STEP_Y = -STEP_V Else If (STEP_Y < -STEP_V) Then STEP_Y = STEP_V : LastBarVisible = False Else STEP_Y = 0

            If STEP_Y <> 0 Then
                ActiveBar.Clicked = False
                TimeoutTicks = PRESS_TIMEOUT
                BarsPanel.SuspendLayout()
                For i = 0 To (Bars.Length - 1)
                    TargetTop = Bars(i).Top + STEP_Y
                    ' From Top -27 a down step brings the first bar to 0; the next down step stops
                    ' at i = 0, so nothing moves.
                    If (i = 0) And (TargetTop > 0) Then Exit For
                    ' With eight bars the last starts at 378, then moves to 351 and 324, where
                    ' LastBarVisible is set and further upward steps are refused.
                    If (i = Bars.Length - 1) And (TargetTop < 324) Then LastBarVisible = True : Exit For
                    Bars(i).Top = TargetTop
                    If (i = Bars.Length - 1) And (TargetTop = 324) Then LastBarVisible = True
                Next i
                BarsPanel.ResumeLayout(False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Stops the highlight timer and hides the form for reuse.
    ''' </summary>
    Private Sub CloseMenu(ByVal sender As Object, ByVal e As System.EventArgs)
        TimeoutTimer.Enabled = False
        Me.Hide()
    End Sub

    Private Sub frmIRinfo_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.PrintScreen
                Call SnapShot("pendrive", Nothing)
        End Select
    End Sub

End Class

''' <summary>
''' A 640 by 54 bar drawn as a raised label, with an optional left icon, optional OptText at x 395
''' and an arrow at x 591 for NEXT_LEVEL bars.
''' </summary>
Public Class ctrMenuBar
    Inherits clsLabel2

    Public BarData As clsMenuBar
    Public Clicked As Boolean


    Private BarIco As Bitmap
    Private BarRightIco As Bitmap

    Private OptTest As clsLabel2
    Private BarButtons() As clsButton

    Public Sub New(ByVal barStructure As clsMenuBar)

        MyBase.New()
        Const LOWER_SHADOW As Integer = 2

        Me.SuspendLayout()
        ' The 52-pixel margin keeps the caption clear of the icon drawn at x 3.
        Me.TextMarginLeft = 52
        Me.Border = LabelBorderStyle.Fixed3DOuter
        Me.BorderPen = New Pen(Color.FromArgb(40, 22, 111), LOWER_SHADOW)
        Me.BorderPen_Brighter = New Pen(Color.FromArgb(117, 197, 240), LOWER_SHADOW)

        Me.ForeColor = Color.White
        Me.BackColor = Color.FromArgb(90, 101, 109)
        Me.Width = 640
        Me.Height = 54
        Me.Font = FontFromLogFont(GlobalVariables.Font_24px_bold)

        ' A bar without data shows an error caption and has no action, since OnMouseUp needs
        ' BarData.
        If (barStructure Is Nothing) Then
            Me.Text = "---ERROR---"
        Else
            Me.BarData = barStructure
            Me.Text = barStructure.Text

            If (barStructure.IcoName IsNot Nothing) Then BarIco = clsResources.getBitmap(barStructure.IcoName)

            Select Case barStructure.Type
                Case clsMenuBar.Type_MenuBar.NEXT_LEVEL
                    BarRightIco = clsResources.getBitmap("ico_46x46_right_plaski")
                Case clsMenuBar.Type_MenuBar.OPT_TEXT
            End Select

        End If

        Me.ResumeLayout(False)
    End Sub

    Private Sub MeClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.OnClick(e)
    End Sub

    ''' <summary>
    ''' Clicks are dropped unless the press was not turned into a scroll.
    ''' </summary>
    Protected Overrides Sub OnClick(ByVal e As System.EventArgs)
        If Not Clicked Then Exit Sub
        MyBase.OnClick(e)
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseDown(e)
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseUp(e)

        If Not Clicked Then
        Else
            If (BarData IsNot Nothing) Then
                If (BarData.OptFunction IsNot Nothing) Then
                    If (BarData.OptFuncArgs IsNot Nothing) Then
                        ' The arguments object is passed as the delegate's single parameter, and
                        ' Invoke runs it on the control's thread.
                        Me.Invoke(BarData.OptFunction, New Object() {BarData.OptFuncArgs})
                    Else
                        Me.Invoke(BarData.OptFunction)
                    End If
                End If
            End If
        End If

    End Sub

    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaintBackground(e)

        If (Me.BarData IsNot Nothing) AndAlso (Me.BarData.OptText IsNot Nothing) Then
            Using textBrush As New SolidBrush(Me.ForeColor)
                e.Graphics.DrawString(Me.BarData.OptText, Me.Font, textBrush, 395, 3)
            End Using
        End If

        If BarIco IsNot Nothing Then e.Graphics.DrawImage(BarIco, 3, 3)
        If BarRightIco IsNot Nothing Then e.Graphics.DrawImage(BarRightIco, 591, 3)
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' ShowLevel disposes each old bar when the level changes, which releases these icon
        ' bitmaps.
        If (BarIco IsNot Nothing) Then BarIco.Dispose()
        If (BarRightIco IsNot Nothing) Then BarRightIco.Dispose()
        MyBase.Dispose(disposing)
    End Sub


End Class
