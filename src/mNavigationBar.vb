Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Drawing2D

''' <summary>
''' A toolbar control that lays out a row of fixed-size graphic buttons over a stretched background
''' picture. The constructor's screen number picks the button count, icons, visibility flags,
''' background and text width, and the two layout routines place the buttons from those flags.
''' </summary>
Public Class mNavigationBar
    Inherits System.Windows.Forms.Control


#Region " Declarations"

    ''' <summary>
    ''' Set to 7 or 10 by the constructor. The value 10 selects the SpecialLocButtons layout and
    ''' puts Save at index 5; otherwise Save sits at index 2.
    ''' </summary>
    Public ControlsCount As Integer
    ''' <summary>
    ''' Remembered by SelectLeftButton for every choice except ExitOffline, and replayed by
    ''' RestoreLeftButton.
    ''' </summary>
    Dim LastLeftButton As LeftBtn
    ''' <summary>
    ''' Used as Textleft = Width * SpaceRatio, so with the width of 640 set by MenuNaviBarInit, 640
    ''' * 0.03 = 19.2 and the Integer field gets 19.
    ''' </summary>
    Protected Const SpaceRatio As Double = 0.03

    ''' <summary>
    ''' Keeps the Width setter from laying out buttons before MenuNaviBarInit has created BtnTable;
    ''' it becomes True only inside MenuNaviBarInit.
    ''' </summary>
    Private ButtonsAdded As Boolean = False
    Public BtnTable() As mGraphicButton
    Public BackgroundPictBox As mStretchPictbox
    Public InfoTextWidth As Integer

    Private BackgroundFilePath_ As String
    Public Property BackgroundFilePath() As String
        Get
            Return BackgroundFilePath_
        End Get
        Set(ByVal Value As String)
            BackgroundFilePath_ = Value
            ' LoadBackgroundBmp builds the picture box only the first time a non-empty path is
            ' set. Later assignments update the stored path but leave the existing image as it is.
            LoadBackgroundBmp()
        End Set
    End Property

    ''' <summary>
    ''' Becomes True once the background picture box exists. The ForeColor and Font setters forward
    ''' to the picture box only when it is True.
    ''' </summary>
    Private IsBackgroundBMP As Boolean
    Private BorderColor_ As Color
    Private BorderPen As Pen
    Public Property BorderColor() As Color
        Get
            Return BorderColor_
        End Get
        Set(ByVal Value As Color)
            BorderColor_ = Value
            ' The old pen is disposed before it is replaced, so repeated colour changes do not
            ' leave undisposed pens behind.
            If Not (BorderPen Is Nothing) Then BorderPen.Dispose()
            BorderPen = New Pen(BorderColor_, 1)
        End Set
    End Property

    Public Overloads Property Text() As String
        Get
            Return BackgroundPictBox.MainText
        End Get
        Set(ByVal Value As String)
            ' The value passes through textPart with the picture box's current font and
            ' InfoTextWidth, and that result is what gets stored. The getter therefore returns the
            ' fitted text, not the value given, and a font change should come before the text it
            ' is meant to fit.
            BackgroundPictBox.MainText = textPart(Value, BackgroundPictBox.MainFont, InfoTextWidth)
            Invalidate()
        End Set
    End Property

    Private Textleft As Integer

    ''' <summary>
    ''' Shadows the base Width, so only calls made through this type redo the layout.
    ''' MenuNaviBarInit's Me.Width = 640 runs this setter while ButtonsAdded is still False, so no
    ''' layout happens there.
    ''' </summary>
    Public Overloads Property Width() As Integer
        Get
            Return MyBase.Width
        End Get
        Set(ByVal Value As Integer)
            MyBase.Width = Value
            Textleft = Width * SpaceRatio
            If (ButtonsAdded) Then
                ' The 10-button bar has its own layout; every other count uses the 7-button
                ' positions.
                If ControlsCount = 10 Then
                    SpecialLocButtons()
                Else
                    LocButtons()
                End If
            End If
        End Set
    End Property

    Public Overloads Property ForeColor() As Color
        Get
            Return MyBase.ForeColor
        End Get
        Set(ByVal Value As Color)
            MyBase.ForeColor = Value

            If IsBackgroundBMP Then
                BackgroundPictBox.MainForeColor = Value
            End If
        End Set
    End Property

    Public Overloads Property Font() As Font
        Get
            Return BackgroundPictBox.MainFont
        End Get
        Set(ByVal Value As Font)
            ' Before a background exists the font is dropped, and the getter would read a picture
            ' box that is still Nothing.
            If IsBackgroundBMP Then
                BackgroundPictBox.MainFont = Value
            End If
        End Set
    End Property

#End Region

#Region " Constructors"

    ''' <summary>
    ''' ScreenNumber must match one of the cases below. Any other number creates no buttons and no
    ''' background, and the font assignment after the Select then finds BackgroundPictBox as
    ''' Nothing.
    ''' </summary>
    Public Sub New(ByVal ScreenNumber As Integer)
        ButtonsAdded = False
        ButtonsAdded = False

        BackgroundFilePath = ""
        IsBackgroundBMP = False
        ' This runs before MenuNaviBarInit, so it uses the control's default width; the later
        ' Width assignment recomputes it from 640.
        Textleft = Width * SpaceRatio

        Select Case ScreenNumber
            Case 0
                ControlsCount = 7
                ' MenuNaviBarInit must come first because it creates BtnTable and the background
                ' that the following lines use.
                MenuNaviBarInit(0)
                BtnTable(0).IcoFilePath = "btn_46x46_left_x2"
                BtnTable(1).IcoFilePath = "ico_46x46_left"
                BtnTable(3).IcoFilePath = "ico_46x46_help"
                BtnTable(4).IcoFilePath = "ico_46x46_snapshot"
                BtnTable(5).IcoFilePath = "ico_46x46_up"
                BtnTable(6).IcoFilePath = "ico_46x46_down"
                BtnTable(5).GreyedIcoFilePath = "ico_46x46_up_OFF"
                BtnTable(6).GreyedIcoFilePath = "ico_46x46_down_OFF"
                ' Flags are 1 for shown and 0 for hidden. LocButtons also multiplies them by 50,
                ' so a hidden button frees its slot for the buttons to its left.
                arrButtonNaviVisible(0) = 1
                arrButtonNaviVisible(1) = 0
                arrButtonNaviVisible(2) = 0
                arrButtonNaviVisible(3) = 1
                arrButtonNaviVisible(4) = 1
                arrButtonNaviVisible(5) = 1
                arrButtonNaviVisible(6) = 1
                LocButtons()
                BackgroundPictBox.TextAlign = mStretchPictbox.TextAlignType.OneButtonLeft
            Case 1, 9, 10
                ControlsCount = 7
                MenuNaviBarInit(1)
                BtnTable(0).IcoFilePath = "btn_46x46_left_x2"
                BtnTable(1).IcoFilePath = "ico_46x46_left"
                BtnTable(2).IcoFilePath = "btn_Save"
                BtnTable(2).GreyedIcoFilePath = "ico_46x46_save_OFF"
                BtnTable(3).IcoFilePath = "ico_46x46_help"
                BtnTable(4).IcoFilePath = "ico_46x46_snapshot"
                BtnTable(5).IcoFilePath = "ico_46x46_up"
                BtnTable(6).IcoFilePath = "ico_46x46_down"
                BtnTable(5).GreyedIcoFilePath = "ico_46x46_up_OFF"
                BtnTable(6).GreyedIcoFilePath = "ico_46x46_down_OFF"
                arrButtonNaviVisible(0) = 1
                arrButtonNaviVisible(1) = 1
                arrButtonNaviVisible(2) = 1
                arrButtonNaviVisible(3) = 1
                arrButtonNaviVisible(4) = 1
                arrButtonNaviVisible(5) = 1
                arrButtonNaviVisible(6) = 1
                ' Save starts disabled here; ShowSaveButton enables it later.
                BtnTable(2).Enabled = False
                LocButtons()
                BackgroundPictBox.TextAlign = mStretchPictbox.TextAlignType.TwoButtonsLeft
            Case 58
                ControlsCount = 10
                MenuNaviBarInit(58)
                arrButtonNaviVisible(0) = 0
                arrButtonNaviVisible(1) = 0
                arrButtonNaviVisible(2) = 1
                arrButtonNaviVisible(3) = 0
                arrButtonNaviVisible(4) = 0
                arrButtonNaviVisible(5) = 1
                arrButtonNaviVisible(6) = 1
                arrButtonNaviVisible(7) = 1
                arrButtonNaviVisible(8) = 1
                arrButtonNaviVisible(9) = 1
                ' Layout runs before the icons are set, since SpecialLocButtons reads only widths
                ' and flags.
                SpecialLocButtons()
                BtnTable(0).IcoFilePath = "btn_start"
                BtnTable(1).IcoFilePath = "btn_95x45_continue"
                BtnTable(2).IcoFilePath = "btn_Break_On"
                BtnTable(2).GreyedIcoFilePath = "btn_Break_Off"
                BtnTable(3).IcoFilePath = "btn_95x45_Finish"
                BtnTable(4).IcoFilePath = "btn_95x45_klawiszx2_x"
                BtnTable(5).IcoFilePath = "btn_Save"
                BtnTable(5).GreyedIcoFilePath = "ico_46x46_save_OFF"
                BtnTable(6).IcoFilePath = "ico_46x46_help"
                BtnTable(7).IcoFilePath = "ico_46x46_snapshot"
                BtnTable(8).IcoFilePath = "ico_46x46_up"
                BtnTable(9).IcoFilePath = "ico_46x46_down"
                ' MenuNaviBarInit fixed the height at 50, so this puts the bar at Top 430 instead
                ' of the default 380.
                Top = 480 - Height
                BackgroundPictBox.TextAlign = mStretchPictbox.TextAlignType.TwoButtonsLeft
            Case 2 To 8, 11 To 29
                ControlsCount = 7
                MenuNaviBarInit(2)
                BtnTable(0).IcoFilePath = "btn_46x46_left_x2"
                BtnTable(1).IcoFilePath = "ico_46x46_left"
                BtnTable(3).IcoFilePath = "ico_46x46_help"
                BtnTable(4).IcoFilePath = "ico_46x46_snapshot"
                BtnTable(5).IcoFilePath = "ico_46x46_up"
                BtnTable(6).IcoFilePath = "ico_46x46_down"
                BtnTable(5).GreyedIcoFilePath = "ico_46x46_up_OFF"
                BtnTable(6).GreyedIcoFilePath = "ico_46x46_down_OFF"
                arrButtonNaviVisible(0) = 1
                arrButtonNaviVisible(1) = 1
                arrButtonNaviVisible(2) = 0
                arrButtonNaviVisible(3) = 1
                arrButtonNaviVisible(4) = 1
                arrButtonNaviVisible(5) = 1
                arrButtonNaviVisible(6) = 1
                LocButtons()
                BackgroundPictBox.TextAlign = mStretchPictbox.TextAlignType.TwoButtonsLeft
            ' All seven flags are 0, so every button is hidden and only the background and text
            ' show.
            Case 66 'menuView
                ControlsCount = 7
                MenuNaviBarInit(66)
                BtnTable(0).IcoFilePath = "btn_46x46_left_x2"
                BtnTable(1).IcoFilePath = "ico_46x46_left"
                BtnTable(2).IcoFilePath = "btn_Save"
                BtnTable(3).IcoFilePath = "ico_46x46_help"
                BtnTable(4).IcoFilePath = "ico_46x46_snapshot"
                BtnTable(5).IcoFilePath = "ico_46x46_up"
                BtnTable(6).IcoFilePath = "ico_46x46_down"
                arrButtonNaviVisible(0) = 0
                arrButtonNaviVisible(1) = 0
                arrButtonNaviVisible(2) = 0
                arrButtonNaviVisible(3) = 0
                arrButtonNaviVisible(4) = 0
                arrButtonNaviVisible(5) = 0
                arrButtonNaviVisible(6) = 0
                LocButtons()
            Case 57
                ControlsCount = 7
                MenuNaviBarInit(57)
                ' Only buttons 0 and 4 are shown; the hidden ones get no icons.
                BtnTable(0).IcoFilePath = "btn_46x46_cancel"
                BtnTable(4).IcoFilePath = "ico_46x46_snapshot"
                arrButtonNaviVisible(0) = 1
                arrButtonNaviVisible(1) = 0
                arrButtonNaviVisible(2) = 0
                arrButtonNaviVisible(3) = 0
                arrButtonNaviVisible(4) = 1
                arrButtonNaviVisible(5) = 0
                arrButtonNaviVisible(6) = 0
                LocButtons()
        End Select
        ' This runs for every matched case, after the background picture box has been created.
        BackgroundPictBox.MainFont = FontFromLogFont(Font_12px_bold)
    End Sub

#End Region

#Region " On Events"

    ''' <summary>
    ''' The background picture box covers the whole bar, so its click and mouse events are raised
    ''' again as the bar's own events.
    ''' </summary>
    Protected Sub BackgroundPictBox_Click(ByVal sender As Object, ByVal e As EventArgs)
        Me.OnClick(e)
    End Sub

    Protected Sub BackgroundPictBox_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        Me.OnMouseDown(e)
    End Sub

    Protected Sub BackgroundPictBox_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
        Me.OnMouseUp(e)
    End Sub

#End Region

#Region " Functions"

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Only the array references are cleared here. The buttons are children in Controls, and
        ' the base Dispose handles child controls.
        If Not (BtnTable Is Nothing) Then Array.Clear(BtnTable, 0, BtnTable.Length)
        If Not (BorderPen Is Nothing) Then BorderPen.Dispose()
        BorderPen = Nothing
        MyBase.Dispose(disposing)
    End Sub

    Protected Sub LoadBackgroundBmp()
        ' Size and position come from the bar's current Width and Height, so the size must be set
        ' before the path is. The Width setter does not resize the picture box afterwards.
        If Not (IsBackgroundBMP) AndAlso BackgroundFilePath <> "" Then
            Dim Bitmap As Bitmap

            Bitmap = getBitmap(BackgroundFilePath)
            BackgroundPictBox = New mStretchPictbox

            BackgroundPictBox.Width = Width
            BackgroundPictBox.Height = Height
            BackgroundPictBox.Left = 0
            BackgroundPictBox.Top = 0
            BackgroundPictBox.Image = Bitmap
            IsBackgroundBMP = True
            Me.Controls.Add(BackgroundPictBox)
        End If
    End Sub

    ''' <summary>
    ''' Fixes the bar at 640 by 50 and Top 380, creates the button row, and then sets the
    ''' background, which in turn creates the picture box.
    ''' </summary>
    Private Sub MenuNaviBarInit(ByVal Screen As Integer)
        Me.Height = 50
        Me.Width = 640
        Me.Left = 0
        Me.Top = 380

        ' ReDim takes ControlsCount as the upper bound, so the array has ControlsCount + 1 slots.
        ' Only indices 0 to ControlsCount - 1 get buttons, and the last slot stays Nothing.
        ReDim BtnTable(ControlsCount)

        Dim I As Integer
        For I = 0 To ControlsCount - 1
            BtnTable(I) = New mGraphicButton
            BtnTable(I).Width = 50
            BtnTable(I).Height = 50
            BtnTable(I).Top = 0
            BtnTable(I).Text = ""
            ' Buttons are square and show icons only. SpecialLocButtons widens the first five to
            ' 100 in the 10-button layout.
            BtnTable(I).PlacementType = PlacementType.ONLY_ICO
            Me.Controls.Add(BtnTable(I))
        Next I


        ButtonsAdded = True


        ' The constructor passes 1 for screens 1, 9 and 10, and 2 for screens 2 to 8 and 11 to 29,
        ' so those groups reach the first and last branches. InfoTextWidth then limits the text
        ' fitted by the Text setter.
        If (Screen = 1 Or Screen = 9 Or Screen = 10 Or Screen = 58) Then 'Screen 1_5
            BackgroundFilePath = "bg_naviBar_2_5"
            InfoTextWidth = 282
        ElseIf (Screen = 66) Then 'menu view
            BackgroundFilePath = "bg_menuBar"
            InfoTextWidth = 638
        ElseIf (Screen = 0) Then 'Screen 1_4
            BackgroundFilePath = "bg_naviBar_1_4"
            InfoTextWidth = 382
        Else                           'Screen 2_4
            BackgroundFilePath = "bg_naviBar_2_4"
            InfoTextWidth = 332
        End If
    End Sub

    ''' <summary>
    ''' Number 5 is redirected to index 2, the Save slot of the 7-button layout, and that button is
    ''' also disabled. Button positions are not recalculated, so call LocButtons if the gaps should
    ''' close.
    ''' </summary>
    Public Sub SetButtonVisibility(ByVal ButtonNumber As Integer, ByVal Visibility As Integer)
        If (ButtonNumber <> 5) Then
            arrButtonNaviVisible(ButtonNumber) = Visibility
            BtnTable(ButtonNumber).Visible = IIf(arrButtonNaviVisible(ButtonNumber) = 1, True, False)
        Else
            arrButtonNaviVisible(2) = Visibility
            BtnTable(2).Visible = IIf(arrButtonNaviVisible(2) = 1, True, False)
            BtnTable(2).Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' In the 10-button layout every number returns the state of index 2.
    ''' </summary>
    Public Function GetButtonVisibility(ByVal ButtonNumber As Integer) As Boolean
        If (ControlsCount = 7) Then
            Select Case ButtonNumber
                Case 5 'Save
                    Return BtnTable(2).Visible
                Case Else
                    Return BtnTable(ButtonNumber).Visible
            End Select
        Else
            Return BtnTable(2).Visible
        End If
    End Function

    ''' <summary>
    ''' Right-side buttons are placed from right to left, 50 pixels each, skipping hidden
    ''' neighbours. With width 640 and all flags 1: 6 at 590, 5 at 540, 4 at 490, 3 at 440 and 2 at
    ''' 390. With flag 6 at 0, button 5 moves to 590. A button's own flag does not affect its
    ''' position.
    ''' </summary>
    Public Sub LocButtons()
        'umiejscowienie:
        BtnTable(0).Left = 0 'Przycisk Najlewszy
        BtnTable(1).Left = BtnTable(0).Left + BtnTable(0).Width 'Przycisk Drugi Od Lewej

        'Najprawszy:
        BtnTable(5).Left = Me.Width - arrButtonNaviVisible(6) * 50 - 50 'Up
        BtnTable(6).Left = Me.Width - 50 'Down 

        'Reszta
        BtnTable(2).Left = Me.Width - (arrButtonNaviVisible(6) * 50) - (arrButtonNaviVisible(5) * 50) - (arrButtonNaviVisible(4) * 50) - (arrButtonNaviVisible(3) * 50) - 50
        BtnTable(3).Left = Me.Width - (arrButtonNaviVisible(6) * 50) - (arrButtonNaviVisible(5) * 50) - (arrButtonNaviVisible(4) * 50) - 50
        BtnTable(4).Left = Me.Width - (arrButtonNaviVisible(6) * 50) - (arrButtonNaviVisible(5) * 50) - 50

        'widocznosc
        BtnTable(0).Visible = IIf(arrButtonNaviVisible(0) = 1, True, False)
        BtnTable(1).Visible = IIf(arrButtonNaviVisible(1) = 1, True, False)
        BtnTable(2).Visible = IIf(arrButtonNaviVisible(2) = 1, True, False)
        BtnTable(3).Visible = IIf(arrButtonNaviVisible(3) = 1, True, False)
        BtnTable(4).Visible = IIf(arrButtonNaviVisible(4) = 1, True, False)
        BtnTable(5).Visible = IIf(arrButtonNaviVisible(5) = 1, True, False)
        BtnTable(6).Visible = IIf(arrButtonNaviVisible(6) = 1, True, False)
    End Sub

    ''' <summary>
    ''' The first five buttons are 100 wide and all sit at Left 0; SelectLeftButton shows one of
    ''' them at a time. With width 640 and all flags 1: 9 at 590, 8 at 540, 7 at 490 and 6 at 440,
    ''' while Save stays fixed at 390.
    ''' </summary>
    Private Sub SpecialLocButtons() 'Screen 1_5
        BtnTable(0).Width = 100
        BtnTable(1).Width = BtnTable(0).Width
        BtnTable(2).Width = BtnTable(0).Width
        BtnTable(3).Width = BtnTable(0).Width
        BtnTable(4).Width = BtnTable(0).Width

        BtnTable(0).Left = 0
        BtnTable(1).Left = 0
        BtnTable(2).Left = 0
        BtnTable(3).Left = 0
        BtnTable(4).Left = 0

        BtnTable(8).Left = Me.Width - arrButtonNaviVisible(9) * 50 - 50
        BtnTable(9).Left = Me.Width - 50

        BtnTable(5).Left = Me.Width - 250 'Save

        BtnTable(6).Left = Me.Width - arrButtonNaviVisible(9) * 50 - arrButtonNaviVisible(8) * 50 - arrButtonNaviVisible(7) * 50 - 50
        BtnTable(7).Left = Me.Width - arrButtonNaviVisible(9) * 50 - arrButtonNaviVisible(8) * 50 - 50

        BtnTable(0).Visible = IIf(arrButtonNaviVisible(0) = 1, True, False)
        BtnTable(1).Visible = IIf(arrButtonNaviVisible(1) = 1, True, False)
        BtnTable(2).Visible = IIf(arrButtonNaviVisible(2) = 1, True, False)
        BtnTable(3).Visible = IIf(arrButtonNaviVisible(3) = 1, True, False)
        BtnTable(4).Visible = IIf(arrButtonNaviVisible(4) = 1, True, False)
        BtnTable(5).Visible = IIf(arrButtonNaviVisible(5) = 1, True, False)
        BtnTable(6).Visible = IIf(arrButtonNaviVisible(6) = 1, True, False)
        BtnTable(7).Visible = IIf(arrButtonNaviVisible(7) = 1, True, False)
        BtnTable(8).Visible = IIf(arrButtonNaviVisible(8) = 1, True, False)
        BtnTable(9).Visible = IIf(arrButtonNaviVisible(9) = 1, True, False)
    End Sub

    ''' <summary>
    ''' Save is disabled, not hidden, at the index that matches the current layout.
    ''' </summary>
    Public Sub HideSaveButton()

        If ControlsCount = 10 Then
            BtnTable(5).Enabled = False
        Else
            BtnTable(2).Enabled = False
        End If
    End Sub


    Public Sub ShowSaveButton()
        If ControlsCount = 10 Then
            BtnTable(5).Enabled = True
        Else
            BtnTable(2).Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' The archive flag is cleared first; otherwise SelectLeftButton would return before restoring
    ''' anything.
    ''' </summary>
    Public Sub RestoreLeftButton()
        Debug.WriteLine("LastLeftButton: " + LastLeftButton.ToString)
        bolArchiveSession = False
        SelectLeftButton(LastLeftButton)
    End Sub

    Public Sub SelectLeftButton(ByVal Number As LeftBtn)
        Dim CountNumber As Byte

        ' ExitOffline is shown but not remembered, so RestoreLeftButton returns to the previous
        ' choice.
        If Number <> LeftBtn.ExitOffline Then LastLeftButton = Number
        If bolArchiveSession Then Exit Sub


        ' Exactly the button whose index equals Number stays visible among indices 0 to 4. If
        ' Number's value lies outside 0 to 4, the loop hides all five.
        For CountNumber = 0 To 4
            If CountNumber = Number Then
                arrButtonNaviVisible(CountNumber) = 1
                BtnTable(CountNumber).Visible = True

                If CountNumber = (2) Then
                    BtnTable(CountNumber).Enabled = True
                End If
            Else
                arrButtonNaviVisible(CountNumber) = 0
                BtnTable(CountNumber).Visible = False
            End If
        Next

        ' After the loop, BreakOff brings back index 2 as visible but disabled.
        If Number = LeftBtn.BreakOff Then
            arrButtonNaviVisible(2) = 1
            BtnTable(2).Visible = True
            BtnTable(2).Enabled = False
        End If

    End Sub

    Public Function GetLeftButton(ByVal Number As LeftBtn) As Boolean
        'Return the state of the button

        If Number = LeftBtn.BreakOff Then
            ' BreakOff has its own enum value but shares button 2; every other value is used
            ' directly as an index.
            Return BtnTable(2).Visible
        Else
            Return BtnTable(Number).Visible
        End If
    End Function

    ''' <summary>
    ''' Walks from the sending button to its parent bar and from there to the mMenu that holds it.
    ''' It therefore needs the button to sit directly in a bar that sits directly in an mMenu.
    ''' </summary>
    Private Sub CloseMenu(ByVal sender As Object, ByVal e As EventArgs)
        Dim btn As mGraphicButton
        btn = sender
        Dim pnl As mNavigationBar
        pnl = btn.Parent
        Dim menu As mMenu
        menu = pnl.Parent
        menu.Close()
    End Sub

#End Region

End Class
