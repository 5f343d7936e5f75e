''' <summary>
''' Status bar across the top of the screen (640 x 50). Each icon has a slot in arrStatusIcolist,
''' and arrStatusVisible holds its state: 255 means the control was never created, 0 means created
''' but removed, 1 means created and counted as shown by ReLocate (the flow gauge, FlowGauge, has no
''' entry in arrStatusIcolist and is not moved).
''' </summary>
Public Class clsStatusBar
    Inherits System.Windows.Forms.Control

#Region "Propertis"
   ''' <summary>
   ''' Created only by AddStatusIco(IcoStatus.FlowGauge), and only when pMeasureBlocks(33) exists;
   ''' otherwise it stays Nothing, which RefreshStatusBar and HideQuickMenuIco check before use.
   ''' </summary>
   Public FlowGauge As clsFlowGauge = Nothing

    ''' <summary>
    ''' Raised by one on every AddStatusIco call and lowered by one on every RemoveStatusIco call,
    ''' whether or not an icon was created, shown or hidden, so it tracks calls rather than visible
    ''' icons.
    ''' </summary>
    Public ControlsCount As Integer
    ''' <summary>
    ''' Upper bound of both icon arrays; a VB declaration with bound 21 gives 22 slots, indexed by
    ''' IcoStatus values, and being declared earlier lets their initializers see 21.
    ''' </summary>
    Private TotalStatus As Integer = 21
    ''' <summary>
    ''' Last pBuffers.intAvrTimeNow value written to slot 15, so that label is rewritten only when
    ''' the value changes; other display modes reset it to 0, forcing a rewrite on return unless the
    ''' new value is also 0.
    ''' </summary>
    Private LastAVRTime As Integer
    ''' <summary>
    ''' Work mode whose icon is currently added; Idle matches no Select case, so the first change
    ''' only adds the new mode's icon.
    ''' </summary>
    Private LastWorkMode As Work_Mode = Work_Mode.Idle

    ''' <summary>
    ''' Setting the path calls LoadBackgroundImage, which builds the background only once, so later
    ''' assignments store the path without changing the picture.
    ''' </summary>
    Public Property BackgroundFilePath() As String
        Get
            Return BackgroundFilePath_
        End Get
        Set(ByVal value As String)
            BackgroundFilePath_ = value
            LoadBackgroundImage()
        End Set
    End Property

    ''' <summary>
    ''' The text reaches the screen only once the background box exists, and long text is shortened
    ''' by CompresText first.
    ''' </summary>
    Public Shadows Property Text() As String
        Get
            Return MyBase.Text
        End Get
        Set(ByVal value As String)
            MyBase.Text = value
            If IsBackgroundBMP Then
                BackgroundPictBox.MainText = CompresText(value)
                Invalidate()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Proxies the background box's MainForeColor; without that box the setter does nothing and the
    ''' getter falls through to the default Color value.
    ''' </summary>
    Public Shadows Property ForeColor() As Color
        Get
            If IsBackgroundBMP Then
                Return BackgroundPictBox.MainForeColor
            End If
        End Get
        Set(ByVal value As Color)
            If IsBackgroundBMP Then
                BackgroundPictBox.MainForeColor = value
                Invalidate()
            End If
        End Set
    End Property

    Private BackgroundPictBox As mStretchPictbox
    ''' <summary>
    ''' Icon controls indexed by IcoStatus; a slot stays Nothing until AddStatusIco creates its
    ''' control.
    ''' </summary>
    Private arrStatusIcolist(TotalStatus) As StatusControl
    ''' <summary>
    ''' Overlay in the top-left corner, shown by ShowQuickMenuIco and hidden again by
    ''' HideQuickMenuIco.
    ''' </summary>
    Private QuickMenuPictBox As mStretchPictbox = Nothing

    Private arrStatusVisible(TotalStatus) As Byte
    Private LastQuickStatus As Boolean = False
    Private BackgroundFilePath_ As String
    Public bolClockAdjust As Boolean = False
    ''' <summary>
    ''' Set once LoadBackgroundImage has created BackgroundPictBox; Text, ForeColor and the
    ''' constructor's handler wiring all test it before touching that box.
    ''' </summary>
    Private IsBackgroundBMP As Boolean

#End Region

#Region "Methods"

    Public Sub New()
        MyBase.New()

        Top = 0
        Left = 0
      ControlsCount = 0
        Height = 50
        Width = 640

      ' Assigning the property here runs LoadBackgroundImage, so BackgroundPictBox exists before
      ' the handler wiring below tests IsBackgroundBMP.
      BackgroundFilePath = "bg_statusBar"
     
        ' Clock is added before any icon; ReLocate later places icons leftward from its width.
        Me.Controls.Add(Clock)
        Clock.BringToFront()
        arrStatusIcolist = Nothing
        ReDim arrStatusIcolist(TotalStatus)
        For i As Integer = 0 To TotalStatus - 1
            arrStatusIcolist(i) = Nothing
        Next
        ' Every slot starts at 255, the never-created state, so the first ShowStatusIco or
        ' AddStatusIco for it builds the control.
        For i As Integer = 0 To TotalStatus - 1
            arrStatusVisible(i) = 255
        Next


        ' Clicks and presses on the background are raised as this control's own events, so a
        ' handler on the bar sees them.
        If IsBackgroundBMP Then
            AddHandler BackgroundPictBox.Click, AddressOf BackgroundPictBox_Click
            AddHandler BackgroundPictBox.MouseDown, AddressOf BackgroundPictBox_MouseDown
            AddHandler BackgroundPictBox.MouseUp, AddressOf BackgroundPictBox_MouseUp
        End If

        'Quick menu
        QuickMenuPictBox = Nothing
        ' Added after the background and brought to front, so it stays above it at the left edge.
        QuickMenuPictBox = New mStretchPictbox
        Me.Controls.Add(QuickMenuPictBox)
        QuickMenuPictBox.Image = clsResources.getBitmap("ico_nakladkaQuickMenu")
        QuickMenuPictBox.Top = 0
        QuickMenuPictBox.Left = 0
        QuickMenuPictBox.Height = 50
        QuickMenuPictBox.Width = 50
        QuickMenuPictBox.Visible = False
        QuickMenuPictBox.BringToFront()


        ' As with the background, the overlay's clicks and presses are raised as this control's
        ' own events.
        AddHandler QuickMenuPictBox.Click, AddressOf QuicMenuPictBox_Click
        AddHandler QuickMenuPictBox.MouseDown, AddressOf QuickMenuPictBox_MouseDown
        AddHandler QuickMenuPictBox.MouseUp, AddressOf QuickMenuPictBox_MouseUp

    End Sub

    ''' <summary>
    ''' Measures Text in the background font and, if it is wider than 550 pixels, drops leading
    ''' segments up to each "/" and prefixes ".../". The number of drops is width/550 rounded, so
    ''' 1200 pixels gives 2.18, two drops, and "a/b/c/d" becomes ".../c/d". Text without "/" makes
    ''' InStr return 0, so Strings.Right keeps it whole and only the prefix is added.
    ''' </summary>
    Private Function CompresText(ByVal Text As String) As String
        Dim shiftTimes As Integer
        Dim g As Graphics = CreateGraphics()
        Dim sizebold As SizeF = g.MeasureString(Text, BackgroundPictBox.MainFont)

        If sizebold.Width > 550 Then
            g.Dispose()
            Dim NewText As String = Text
            shiftTimes = CType(sizebold.Width / 550, Integer)
            For i As Integer = 0 To shiftTimes - 1 Step 1
                Text = Strings.Right(Text, Text.Length - InStr(Text, "/"))
            Next i
            Return ".../" & Text
        Else
            g.Dispose()
            Return Text
        End If

    End Function

    ''' <summary>
    ''' Runs only while no background box exists and a path is set: it loads the bitmap, sizes a new
    ''' box to the whole bar and adds it to Controls. Nothing in this class clears IsBackgroundBMP,
    ''' so the box is built at most once.
    ''' </summary>
    Protected Sub LoadBackgroundImage()
        If IsBackgroundBMP = False Then
            If BackgroundFilePath <> "" Then
                Dim Bkg As Image
                Bkg = clsResources.getBitmap(BackgroundFilePath)
                BackgroundPictBox = Nothing
                BackgroundPictBox = New mStretchPictbox
                BackgroundPictBox.Width = Me.Width
                BackgroundPictBox.Height = Me.Height
                BackgroundPictBox.Left = Me.Left
                BackgroundPictBox.Image = Bkg
                IsBackgroundBMP = True
                Me.Controls.Add(BackgroundPictBox)
                BackgroundPictBox.MainFont = FontFromLogFont(Font_24px_bold)
            End If
        End If
    End Sub

#Region "Status ico"

    ''' <summary>
    ''' Shows the overlay, sets the text panel, shows the Recording and AVRTime icons and the icon
    ''' of the current WorkMode, and shows FlowGauge when it exists. ShowStatusIco creates any of
    ''' these icons on first use, so this can run before any icon exists.
    ''' </summary>
    Public Sub ShowQuickMenuIco()
        QuickMenuPictBox.Visible = True

        '--- Panel tekstowy 
        If bolArchiveSession Then
            StatusBar.Text = "      " & arrLang("mFast_006")
        Else
            Text = ""
        End If

        ShowStatusIco(IcoStatus.Recording)
        ShowStatusIco(IcoStatus.AVRTime)


        If StatusBar.FlowGauge IsNot Nothing Then
            FlowGauge.Visible = True
        End If

        Select Case WorkMode
            Case Work_Mode.Continous
                ShowStatusIco(IcoStatus.Continous)
            Case Work_Mode.Cyclic
                ShowStatusIco(IcoStatus.Cyclic)
            Case Work_Mode.DelayedCyclic
                ShowStatusIco(IcoStatus.DelayedCyclic)
            Case Work_Mode.nPoint
                ShowStatusIco(IcoStatus.nPoint)
            Case Work_Mode.TimeTable
                ShowStatusIco(IcoStatus.TimeTable)
            Case Work_Mode.XL
                ShowStatusIco(IcoStatus.XL)
            Case Work_Mode._3XL
                ShowStatusIco(IcoStatus._3XL)
        End Select

    End Sub

    ''' <summary>
    ''' Hides the same set of icons only through Visible and leaves their arrStatusVisible state as
    ''' it was, so ReLocate still counts them.
    ''' </summary>
    Public Sub HideQuickMenuIco()
        QuickMenuPictBox.Visible = False
        HideStatusIco(IcoStatus.Recording)
        HideStatusIco(IcoStatus.AVRTime)

        If FlowGauge IsNot Nothing Then
            FlowGauge.Visible = False
        End If

        Select Case WorkMode
            Case Work_Mode.Continous
                HideStatusIco(IcoStatus.Continous)
            Case Work_Mode.Cyclic
                HideStatusIco(IcoStatus.Cyclic)
            Case Work_Mode.DelayedCyclic
                HideStatusIco(IcoStatus.DelayedCyclic)
            Case Work_Mode.nPoint
                HideStatusIco(IcoStatus.nPoint)
            Case Work_Mode.TimeTable
                HideStatusIco(IcoStatus.TimeTable)
            Case Work_Mode.XL
                HideStatusIco(IcoStatus.XL)
            Case Work_Mode._3XL
                HideStatusIco(IcoStatus._3XL)
        End Select
    End Sub

    ''' <summary>
    ''' Updates the text in slot 15, swaps the work-mode icon when WorkMode has changed since the
    ''' last call, and passes the summed gas flow to FlowGauge, creating the gauge once
    ''' pMeasureBlocks(33) is present.
    ''' </summary>
    Public Sub RefreshStatusBar()

        If ResultsDisplayMode = DisplayMode.AVRTime Then
            If LastAVRTime <> pBuffers.intAvrTimeNow Then
                arrStatusIcolist(15).Text = pBuffers.intAvrTimeNow.ToString & NazwaJednostki(UnitSS.s)
                LastAVRTime = pBuffers.intAvrTimeNow
            End If
        Else
            ' And evaluates all three operands; AVRtime is shown only when RecPause is True,
            ' session_1ID is non-zero and the mode is SessionTime.
            If RecPause And session_1ID <> 0 And ResultsDisplayMode = DisplayMode.SessionTime Then
                arrStatusIcolist(15).Text = AVRtime.ToString & NazwaJednostki(UnitSS.s)

            Else
                ' Shows whole minutes, then seconds: a duration of 125 s gives TotalMinutes 2.08,
                ' Fix 2, and Seconds 5.
                arrStatusIcolist(15).Text = Fix(Session1Duration.TotalMinutes).ToString & NazwaJednostki(UnitSS.min) & Session1Duration.Seconds.ToString & NazwaJednostki(UnitSS.s)
                LastAVRTime = 0
            End If
        End If

        ' Example: going from Cyclic to XL removes the Cyclic icon (state 0, hidden) and then adds
        ' the XL icon; updating LastWorkMode makes this run once per change.
        If LastWorkMode <> WorkMode Then
            Select Case LastWorkMode
                Case Work_Mode.Continous
                    StatusBar.RemoveStatusIco(IcoStatus.Continous)
                Case Work_Mode.Cyclic
                    StatusBar.RemoveStatusIco(IcoStatus.Cyclic)
                Case Work_Mode.DelayedCyclic
                    StatusBar.RemoveStatusIco(IcoStatus.DelayedCyclic)
                Case Work_Mode.nPoint
                    StatusBar.RemoveStatusIco(IcoStatus.nPoint)
                Case Work_Mode.TimeTable
                    StatusBar.RemoveStatusIco(IcoStatus.TimeTable)
                Case Work_Mode.XL
                    StatusBar.RemoveStatusIco(IcoStatus.XL)
                Case Work_Mode._3XL
                    StatusBar.RemoveStatusIco(IcoStatus._3XL)
            End Select
            Select Case WorkMode
                Case Work_Mode.Continous
                    StatusBar.AddStatusIco(IcoStatus.Continous)
                Case Work_Mode.Cyclic
                    StatusBar.AddStatusIco(IcoStatus.Cyclic)
                Case Work_Mode.DelayedCyclic
                    StatusBar.AddStatusIco(IcoStatus.DelayedCyclic)
                Case Work_Mode.nPoint
                    StatusBar.AddStatusIco(IcoStatus.nPoint)
                Case Work_Mode.TimeTable
                    StatusBar.AddStatusIco(IcoStatus.TimeTable)
                Case Work_Mode.XL
                    StatusBar.AddStatusIco(IcoStatus.XL)
                Case Work_Mode._3XL
                    StatusBar.AddStatusIco(IcoStatus._3XL)
            End Select
            LastWorkMode = WorkMode
        End If
        ' setFlow clamps the sum to the gauge range; without a gauge, AddStatusIco builds one only
        ' if pMeasureBlocks(33) exists, which this ElseIf has just checked.
        If FlowGauge IsNot Nothing Then
            FlowGauge.setFlow(GasFlow + GasFlow2)
        ElseIf pMeasureBlocks(33) IsNot Nothing Then
            AddStatusIco(IcoStatus.FlowGauge)
            FlowGauge.setFlow(GasFlow + GasFlow2)
        End If

    End Sub

    ''' <summary>
    ''' Both toggle switches act only on icons in state 1; never-created (255) and removed (0) icons
    ''' are left alone.
    ''' </summary>
    Public Sub DisableToggle(ByVal IcoName As IcoStatus)
        If arrStatusVisible(IcoName) = 255 Then Return
        If arrStatusVisible(IcoName) = 0 Then Return

        arrStatusIcolist(IcoName).EnableToggle = False

    End Sub

    Public Sub EnableToggle(ByVal IcoName As IcoStatus)
        If arrStatusVisible(IcoName) = 255 Then Return
        If arrStatusVisible(IcoName) = 0 Then Return

        arrStatusIcolist(IcoName).EnableToggle = True
    End Sub

    ''' <summary>
    ''' Calls Toggle on an icon in state 1, which does nothing unless its EnableToggle is set; for
    ''' the two-image recording icon it swaps between the two bitmaps.
    ''' </summary>
    Public Sub RefreshStatusIco(ByVal IcoName As IcoStatus)
        If arrStatusVisible(IcoName) = 255 Then Return
        If arrStatusVisible(IcoName) = 0 Then Return
        arrStatusIcolist(IcoName).Toggle()
    End Sub

    ''' <summary>
    ''' Hides without changing state, unlike RemoveStatusIco; a removed icon (state 0) still passes
    ''' the check and is simply hidden again.
    ''' </summary>
    Public Sub HideStatusIco(ByVal IcoName As IcoStatus)
        If arrStatusVisible(IcoName) = 255 OrElse arrStatusIcolist(IcoName) Is Nothing Then Return
        arrStatusIcolist(IcoName).Visible = False
    End Sub

    ''' <summary>
    ''' A never-created icon is built through AddStatusIco; otherwise only Visible is set, so an
    ''' icon in state 0 becomes visible while ReLocate still skips it.
    ''' </summary>
    Public Sub ShowStatusIco(ByVal IcoName As IcoStatus)
        If arrStatusVisible(IcoName) = 255 Then
            AddStatusIco(IcoName)
        Else
            arrStatusIcolist(IcoName).Visible = True

        End If
    End Sub

    ''' <summary>
    ''' Only the recording icon reacts: ResetIcos with its default of 0 shows the first image,
    ''' loaded from ico_statusBar_REC_Off.
    ''' </summary>
    Public Sub ResetStatusIco(ByVal IcoName As IcoStatus, Optional ByVal StatusPhase As Integer = 0)
        Select Case IcoName
            Case IcoStatus.Recording
                arrStatusIcolist(IcoStatus.Recording).ResetIcos()
            Case IcoStatus.nPoint
            Case IcoStatus.Continous
            Case IcoStatus.Warming
            Case IcoStatus.XL

        End Select
    End Sub

    ''' <summary>
    ''' On the first call (state 255), each case builds its icon, fixes its Left, adds it to
    ''' Controls on top and wires its click through AddStatusHandler. Later calls set state 1 and
    ''' show the icon again. Every call, including one that does nothing, raises ControlsCount.
    ''' </summary>
    Public Sub AddStatusIco(ByVal IcoName As IcoStatus)
        Select Case IcoName
            Case IcoStatus.FlowGauge
                ' And evaluates both sides; with no gauge and pMeasureBlocks(33) absent, neither
                ' branch runs and the gauge stays Nothing.
                If arrStatusVisible(IcoStatus.FlowGauge) = 255 And pMeasureBlocks(33) IsNot Nothing Then

                    FlowGauge = New clsFlowGauge
                    Me.Controls.Add(FlowGauge)

                    FlowGauge.BringToFront()
                    arrStatusVisible(IcoStatus.FlowGauge) = 1

                ElseIf FlowGauge IsNot Nothing Then
                    arrStatusVisible(IcoStatus.FlowGauge) = 1
                End If
            Case IcoStatus.Recording

                If arrStatusVisible(IcoStatus.Recording) = 255 Then
                    ' Two images: slot 0 is the off bitmap and slot 1 the on bitmap, and ResetIcos
                    ' shows slot 0 first.
                    arrStatusIcolist(IcoStatus.Recording) = New StatusControl(2)
                    arrStatusIcolist(IcoStatus.Recording).AddIco(0, "ico_statusBar_REC_Off", 50)
                    arrStatusIcolist(IcoStatus.Recording).AddIco(1, "ico_statusBar_REC_On", 50)
                    arrStatusIcolist(IcoStatus.Recording).Left = 374
                    arrStatusIcolist(IcoStatus.Recording).ResetIcos()
                    Me.Controls.Add(arrStatusIcolist(IcoStatus.Recording))
                    arrStatusIcolist(IcoStatus.Recording).BringToFront()

                    arrStatusVisible(IcoStatus.Recording) = 1
                    AddStatusHandler(IcoStatus.Recording)

                Else
                    arrStatusVisible(IcoStatus.Recording) = 1
                    arrStatusIcolist(IcoStatus.Recording).Visible = True
                End If

            Case IcoStatus.nPoint

                If arrStatusVisible(IcoStatus.nPoint) = 255 Then
                    ' All work-mode icons share Left 514 and overlap; RefreshStatusBar removes the
                    ' previous mode's icon before adding the next.
                    arrStatusIcolist(IcoStatus.nPoint) = New StatusControl(1)
                    arrStatusIcolist(IcoStatus.nPoint).AddIco(0, ico_status_nPoint, 50)

                    arrStatusIcolist(IcoStatus.nPoint).Left = 514
                    arrStatusIcolist(IcoStatus.nPoint).ResetIcos()

                    Me.Controls.Add(arrStatusIcolist(IcoStatus.nPoint))
                    arrStatusIcolist(IcoStatus.nPoint).BringToFront()

                    arrStatusVisible(IcoStatus.nPoint) = 1
                    AddStatusHandler(IcoStatus.nPoint)

                Else
                    arrStatusVisible(IcoStatus.nPoint) = 1
                    arrStatusIcolist(IcoStatus.nPoint).Visible = True
                End If
            Case IcoStatus.Continous

                If arrStatusVisible(IcoStatus.Continous) = 255 Then
                    arrStatusIcolist(IcoStatus.Continous) = New StatusControl(1)
                    arrStatusIcolist(IcoStatus.Continous).AddIco(0, "ico_statusBar_ciagle", 50)

                    arrStatusIcolist(IcoStatus.Continous).Left = 514
                    arrStatusIcolist(IcoStatus.Continous).ResetIcos()

                    Me.Controls.Add(arrStatusIcolist(IcoStatus.Continous))
                    arrStatusIcolist(IcoStatus.Continous).BringToFront()

                    arrStatusVisible(IcoStatus.Continous) = 1
                    AddStatusHandler(IcoStatus.Continous)

                Else
                    arrStatusVisible(IcoStatus.Continous) = 1
                    arrStatusIcolist(IcoStatus.Continous).Visible = True
                End If
            Case IcoStatus.Cyclic

                If arrStatusVisible(IcoStatus.Cyclic) = 255 Then

                    arrStatusIcolist(IcoStatus.Cyclic) = New StatusControl(1)

                    arrStatusIcolist(IcoStatus.Cyclic).AddIco(0, "ico_statusBar_cyklicz", 50)
                    arrStatusIcolist(IcoStatus.Cyclic).Left = 514
                    arrStatusIcolist(IcoStatus.Cyclic).ResetIcos()

                    Me.Controls.Add(arrStatusIcolist(IcoStatus.Cyclic))
                    arrStatusIcolist(IcoStatus.Cyclic).BringToFront()

                    ' Unlike Recording, nPoint and Continous, this case records state 0 after
                    ' creating the icon, as do DelayedCyclic, XL, _3XL, TimeTable and AVRTime, so
                    ' ReLocate passes it over until a later AddStatusIco takes the Else branch.
                    arrStatusVisible(IcoStatus.Cyclic) = 0
                    AddStatusHandler(IcoStatus.Cyclic)
                Else
                    arrStatusVisible(IcoStatus.Cyclic) = 1
                    arrStatusIcolist(IcoStatus.Cyclic).Visible = True
                End If

            Case IcoStatus.DelayedCyclic

                If arrStatusVisible(IcoStatus.DelayedCyclic) = 255 Then

                    arrStatusIcolist(IcoStatus.DelayedCyclic) = New StatusControl(1)

                    arrStatusIcolist(IcoStatus.DelayedCyclic).AddIco(0, "ico_statusBar_cyklicz", 50)
                    arrStatusIcolist(IcoStatus.DelayedCyclic).Left = 514
                    arrStatusIcolist(IcoStatus.DelayedCyclic).ResetIcos()

                    Me.Controls.Add(arrStatusIcolist(IcoStatus.DelayedCyclic))
                    arrStatusIcolist(IcoStatus.DelayedCyclic).BringToFront()

                    arrStatusVisible(IcoStatus.DelayedCyclic) = 0
                    AddStatusHandler(IcoStatus.DelayedCyclic)

                Else
                    arrStatusVisible(IcoStatus.DelayedCyclic) = 1
                    arrStatusIcolist(IcoStatus.DelayedCyclic).Visible = True
                End If

            Case IcoStatus.XL
                If arrStatusVisible(IcoStatus.XL) = 255 Then

                    arrStatusIcolist(IcoStatus.XL) = New StatusControl(1)

                    arrStatusIcolist(IcoStatus.XL).AddIco(0, "ico_statusBar_XL", 50)

                    arrStatusIcolist(IcoStatus.XL).Left = 514
                    arrStatusIcolist(IcoStatus.XL).ResetIcos()

                    Me.Controls.Add(arrStatusIcolist(IcoStatus.XL))
                    arrStatusIcolist(IcoStatus.XL).BringToFront()

                    arrStatusVisible(IcoStatus.XL) = 0
                    AddStatusHandler(IcoStatus.XL)


                Else
                    arrStatusVisible(IcoStatus.XL) = 1
                    arrStatusIcolist(IcoStatus.XL).Visible = True
                End If

            Case IcoStatus._3XL
                If arrStatusVisible(IcoStatus._3XL) = 255 Then

                    arrStatusIcolist(IcoStatus._3XL) = New StatusControl(1)

                    arrStatusIcolist(IcoStatus._3XL).AddIco(0, "ico_statusBar_3XL", 50)

                    arrStatusIcolist(IcoStatus._3XL).Left = 514
                    arrStatusIcolist(IcoStatus._3XL).ResetIcos()

                    Me.Controls.Add(arrStatusIcolist(IcoStatus._3XL))
                    arrStatusIcolist(IcoStatus._3XL).BringToFront()

                    arrStatusVisible(IcoStatus._3XL) = 0
                    AddStatusHandler(IcoStatus._3XL)


                Else
                    arrStatusVisible(IcoStatus._3XL) = 1
                    arrStatusIcolist(IcoStatus._3XL).Visible = True
                End If


            Case IcoStatus.TimeTable
                If arrStatusVisible(IcoStatus.TimeTable) = 255 Then

                    arrStatusIcolist(IcoStatus.TimeTable) = New StatusControl(1)

                    arrStatusIcolist(IcoStatus.TimeTable).AddIco(0, "ico_statusBar_terminarz", 50)



                    arrStatusIcolist(IcoStatus.TimeTable).Left = 514
                    arrStatusIcolist(IcoStatus.TimeTable).ResetIcos()

                    Me.Controls.Add(arrStatusIcolist(IcoStatus.TimeTable))
                    arrStatusIcolist(IcoStatus.TimeTable).BringToFront()

                    arrStatusVisible(IcoStatus.TimeTable) = 0
                    AddStatusHandler(IcoStatus.TimeTable)


                Else
                    arrStatusVisible(IcoStatus.TimeTable) = 1
                    arrStatusIcolist(IcoStatus.TimeTable).Visible = True
                End If
            Case IcoStatus.AVRTime
                If arrStatusVisible(IcoStatus.AVRTime) = 255 Then
                    arrStatusIcolist(IcoStatus.AVRTime) = New StatusControl(1)
                    ' The AVRTime icon is 100 wide, twice the others, and shows its value as text
                    ' over a bitmap; StatusControl.Text writes onto its first image.
                    arrStatusIcolist(IcoStatus.AVRTime).Width = 100
                    arrStatusIcolist(IcoStatus.AVRTime).AddIco(0, "ico_statusBar_pusta", 100)
                    arrStatusIcolist(IcoStatus.AVRTime).Left = 419
                    arrStatusIcolist(IcoStatus.AVRTime).Text = AVRtime.ToString & NazwaJednostki(UnitSS.s)
                    Me.Controls.Add(arrStatusIcolist(IcoStatus.AVRTime))
                    arrStatusIcolist(IcoStatus.AVRTime).BringToFront()
                    arrStatusVisible(IcoStatus.AVRTime) = 0
                    AddStatusHandler(IcoStatus.AVRTime)
                Else
                    arrStatusVisible(IcoStatus.AVRTime) = 1
                    arrStatusIcolist(IcoStatus.AVRTime).Visible = True
                    arrStatusIcolist(IcoStatus.AVRTime).Text = AVRtime.ToString & NazwaJednostki(UnitSS.s)
                End If

        End Select
        ControlsCount = ControlsCount + 1

    End Sub

    ''' <summary>
    ''' Wires a click only at creation, so each icon gets one handler: AVRTime opens the main menu
    ''' at position 16 and the work-mode icons at position 42, while the recording icon gets none.
    ''' </summary>
    Private Sub AddStatusHandler(ByVal IcoName As IcoStatus)
        Select Case IcoName
            Case IcoStatus.AVRTime
                AddHandler arrStatusIcolist(IcoName).Click, AddressOf ShowParameterMenu
            Case IcoStatus.Continous, IcoStatus.Cyclic, IcoStatus.DelayedCyclic, IcoStatus.TimeTable, IcoStatus.XL, IcoStatus._3XL, IcoStatus.nPoint
                AddHandler arrStatusIcolist(IcoName).Click, AddressOf ShowWorkModesMenu
        End Select
    End Sub

    ''' <summary>
    ''' Beeps, hides the quick-menu overlay and its icons, then shows the main menu and moves it to
    ''' a fixed position.
    ''' </summary>
    Private Sub ShowParameterMenu(ByVal sender As Object, ByVal e As System.EventArgs)
        BeepShort()
        HideQuickMenuIco()
        GlobalVariables.MainMenu.Show()
        GlobalVariables.MainMenu.SetMenuOnPosition(16)
    End Sub

    Private Sub ShowWorkModesMenu(ByVal sender As Object, ByVal e As System.EventArgs)
        BeepShort()
        HideQuickMenuIco()
        GlobalVariables.MainMenu.Show()
        GlobalVariables.MainMenu.SetMenuOnPosition(42)
    End Sub


    ''' <summary>
    ''' Only a created icon is hidden and set to state 0; ControlsCount is lowered even when there
    ''' was nothing to remove.
    ''' </summary>
    Public Sub RemoveStatusIco(ByVal IcoName As IcoStatus)

        If arrStatusVisible(IcoName) <> 255 AndAlso arrStatusIcolist(IcoName) IsNot Nothing Then

            arrStatusVisible(IcoName) = 0
            arrStatusIcolist(IcoName).Visible = False

        End If


        ControlsCount = ControlsCount - 1
    End Sub


    ''' <summary>
    ''' Lays out every icon in state 1 from right to left, starting at the clock, in IcoStatus
    ''' order, and each step uses the icon's own width. With Clock.Width 80, a first 50-wide icon
    ''' gets Left 640-80-10-50 = 500 and a second 450. A 100-wide icon in third place gets
    ''' 640-80-10-300 = 250.
    ''' </summary>
    Public Sub ReLocate()
        Dim VisibleIco As Integer = 0
        For i As Integer = 0 To arrStatusVisible.Length - 1 Step 1
            If arrStatusVisible(i) = 1 AndAlso arrStatusIcolist(i) IsNot Nothing Then
                arrStatusIcolist(i).Left = 640 - Clock.Width - 10 - arrStatusIcolist(i).Width * (VisibleIco + 1)
                VisibleIco = VisibleIco + 1
            End If
        Next
    End Sub

    ''' <summary>
    ''' Re-raises the background's click as this control's Click, so subscribers on the bar see taps
    ''' anywhere on it.
    ''' </summary>
    Protected Sub BackgroundPictBox_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        MyBase.OnClick(e)
    End Sub

    Protected Sub BackgroundPictBox_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseDown(e)
    End Sub

    Protected Sub BackgroundPictBox_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseUp(e)
    End Sub

    ''' <summary>
    ''' Beeps before raising this control's Click.
    ''' </summary>
    Protected Sub StatusIco_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        BeepShort()
        MyBase.OnClick(e)
    End Sub


    Protected Sub QuicMenuPictBox_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        MyBase.OnClick(e)
    End Sub


    Protected Sub QuickMenuPictBox_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseDown(e)
    End Sub

    Protected Sub QuickMenuPictBox_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseUp(e)
    End Sub

#End Region

#End Region

End Class
