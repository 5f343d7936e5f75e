' Shows a full-screen status screen in which seven tab buttons down the left edge choose one of
' four groups of rows: program state, analyzer and modules, system and disk, and storage usage.
' Every tab change goes through SelectGroup, which hides the old group and shows the new one, and
' then FillGroup, which reads the database, GlobalVariables and Win32 calls into the value labels.
' LastClickedTab records the current tab. The Up and Down buttons wrap around tabs 0 to 3.
' Clicking a row starts a short-lived thread that shows a hint in the bottom bar and clears it
' later. CreateForm must run before anything touches the control arrays.
Imports System.Threading
Imports System.Runtime.InteropServices

Partial Public Class frmStatus

    'Buttons on belka for selections
    Private tblTabs() As clsButton

    ''' <summary>
    ''' Each caption row is a 457x38 label that holds a right-aligned child value label from the
    ''' matching *Text array at the same index. Both labels raise the same click handler, so a click
    ''' anywhere on the row shows that row's hint.
    ''' </summary>
    Private tblProgInfo() As clsLabel2
    Private tblProgInfoText() As clsLabel2

    ''' <summary>
    ''' Rows for the system tab (tab 2), filled by FillGroupPC104Info; they are created hidden.
    ''' </summary>
    Private tblPC104Info() As clsLabel2
    Private tblPC104InfoText() As clsLabel2

    ''' <summary>
    ''' Rows for the analyzer tab (tab 1). Only three rows exist, so the module buttons can sit
    ''' below them starting at y=164.
    ''' </summary>
    Private tblAnalyzerInfo() As clsLabel2
    Private tblAnalyzerInfoText() As clsLabel2
    ''' <summary>
    ''' Twelve module buttons laid out as three columns of four. Button i shows
    ''' GlobalVariables.Modules(i), so the module index and the button index must stay equal.
    ''' </summary>
    Private tblModules() As clsButton

    ''' <summary>
    ''' Storage-usage rows for tab 3. FillDataBaseInfo may turn the value labels red on each
    ''' refresh.
    ''' </summary>
    Private tblDataBaseInfo() As clsLabel2
    Private tblDataBaseInfoText() As clsLabel2

    Private btnUp As mGraphicButton
    Private btnDown As mGraphicButton
    Private btnClose As mGraphicButton
    Private btnHelp As mGraphicButton
    Private btnSnapShoot As mGraphicButton
    Private lblInfo As clsLabel2
    ''' <summary>
    ''' Index of the shown tab, as the same string the tab button carries in its Name ("0".."6").
    ''' Handlers convert it with Convert.ToByte to index tblTabs, and SelectGroup reads it to know
    ''' which group to hide.
    ''' </summary>
    Private LastClickedTab As String

    ''' <summary>
    ''' Result of the most recent GetDiskFreeSpaceEx call on Constans.strHardDisk. If it is False,
    ''' FillGroupPC104Info shows a disk error box.
    ''' </summary>
    Dim success As Boolean
    ''' <summary>
    ''' Result of the USB-drive query, or False when GlobalVariables.bolPenDrive is off. It selects
    ''' which text row 5 of the system tab shows.
    ''' </summary>
    Private success2 As Boolean

    ''' <summary>
    ''' These counts are filled by reference from GetDiskFreeSpaceEx. TotalNumberOfBytes is also the
    ''' base for every red threshold in FillDataBaseInfo, so it is first read in the constructor and
    ''' refreshed each time the system tab is filled.
    ''' </summary>
    Dim FreeBytesAvailable As ULong
    Dim TotalNumberOfBytes As ULong
    Dim TotalNumberOfFreeBytes As ULong
    ''' <summary>
    ''' Byte counts for GlobalVariables.strActiveUSB, written only when a pen drive is flagged as
    ''' present.
    ''' </summary>
    Dim FreeBytesAvailablePen As ULong
    Dim TotalNumberOfBytesPen As ULong
    Dim TotalNumberOfFreeBytesPen As ULong

    ''' <summary>
    ''' Estimated bytes per Result row. The storage tab multiplies the result count by it; for
    ''' example, 10000 results give 1200000 bytes, shown as 1.14 MB.
    ''' </summary>
    Const ResultSizeBytes As Integer = 120

    ''' <summary>
    ''' Text written by showHint on the UI thread and read by hintTick on the hint thread, which
    ''' passes it through Invoke.
    ''' </summary>
    Dim strHint As String = ""
    ''' <summary>
    ''' The hint thread currently running, if any. showHint aborts it before starting a new one, and
    ''' the thread clears this field itself only while it still refers to that thread.
    ''' </summary>
    Dim hintTh As Thread
    ''' <summary>
    ''' Back color of a value label before any red marking. FillDataBaseInfo restores it first on
    ''' every fill, so a row that drops below its threshold loses the red.
    ''' </summary>
    Private DataBaseInfoDefaultBackColor As Color

    ''' <summary>
    ''' Bitmaps loaded once in CreateForm and shared by all tab, row and module controls. FormClose
    ''' disposes them just before closing.
    ''' </summary>
    Private Belka_150x54_on As Bitmap
    Private Belka_150x54_off As Bitmap
    Private Belka_150x54_disabled As Bitmap
    Private Belka_457x38 As Bitmap
    Private Belka_150x50_off As Bitmap
    Private Belka_150x50_disabled As Bitmap

    ''' <summary>
    ''' The order matters. CreateForm builds every array, then tab 0 is put in the pressed state,
    ''' LastClickedTab is set to match it, and its rows are filled. The program-info rows are the
    ''' only group created visible, so no SelectGroup call is needed for the first tab.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        CreateForm()


        ' The shown tab is always kept both Active and disabled, so it looks pressed and cannot be
        ' clicked again. Every switch moves this pair of settings from the old tab to the new one.
        tblTabs(0).Active = True
        tblTabs(0).Enabled = False
        LastClickedTab = "0"


        FillGroup("0")
        ' Reads the disk size now so the storage tab has a total to compare against even if the
        ' system tab is never opened first.
        success = modWinAPI.GetDiskFreeSpaceEx(Constans.strHardDisk, FreeBytesAvailable, TotalNumberOfBytes, TotalNumberOfFreeBytes)

    End Sub


    ''' <summary>
    ''' Builds every control in code. The four row groups share one area at x=167 and differ only in
    ''' visibility, and the navigation bar takes the strip at y=380 along the bottom.
    ''' </summary>
    Private Sub CreateForm()
        Belka_150x54_on = clsResources.getBitmap("btn_150x54_Down")
        Belka_150x54_off = clsResources.getBitmap("btn_150x54_Up")
        Belka_150x54_disabled = clsResources.getBitmap("btn_150x54_Disabled")
        Belka_150x50_off = clsResources.getBitmap("btn_150x50_Up")
        Belka_150x50_disabled = clsResources.getBitmap("btn_150x50_Disabled")

        ' Lines below added to set the screen style to full-screen mode.
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None

        ' KeyPreview lets frmStatus_KeyDown see Print Screen before the focused child control
        ' does.
        Me.KeyPreview = True
        Me.Location = New Point(0, 50)
        Me.BackColor = Color.FromArgb(140, 174, 198)

        Me.ResumeLayout(False)

        btnUp = New mGraphicButton
        btnDown = New mGraphicButton
        btnClose = New mGraphicButton
        btnHelp = New mGraphicButton
        btnSnapShoot = New mGraphicButton
        lblInfo = New clsLabel2


        ' Bottom bar layout, each button 50 px wide: Close at x=0, Help at 440, Snapshot at 490,
        ' Up at 540 and Down at 590. lblInfo covers the full 640 px width behind them.
        btnUp.Name = "btnUp"
        btnUp.Text = ""
        btnUp.Location = New Point(540, 380)
        btnUp.Size = New Size(50, 50)
        btnUp.PlacementType = PlacementType.ONLY_ICO
        btnUp.IcoFilePath = "ico_46x46_up"
        AddHandler btnUp.Click, AddressOf btnUp_Click


        btnDown.Name = "btnDown"
        btnDown.Text = ""
        btnDown.Location = New Point(590, 380)
        btnDown.Size = New Size(50, 50)
        btnDown.PlacementType = PlacementType.ONLY_ICO
        btnDown.IcoFilePath = "ico_46x46_down"
        AddHandler btnDown.Click, AddressOf btnDown_Click

        btnHelp.Name = "btnHelp"
        btnHelp.Text = ""
        btnHelp.Location = New Point(440, 380)
        btnHelp.Size = New Size(50, 50)
        btnHelp.PlacementType = PlacementType.ONLY_ICO
        btnHelp.IcoFilePath = "ico_46x46_help"
        ' Help is handled directly by modMain.ShowScreenHelp, not by a method of this form.
        AddHandler btnHelp.Click, AddressOf modMain.ShowScreenHelp

        btnSnapShoot.Name = "btnSnapShoot"
        btnSnapShoot.Text = ""
        btnSnapShoot.Location = New Point(490, 380)
        btnSnapShoot.Size = New Size(50, 50)
        btnSnapShoot.PlacementType = PlacementType.ONLY_ICO
        btnSnapShoot.IcoFilePath = "ico_46x46_snapshot"
        AddHandler btnSnapShoot.Click, AddressOf btnSnapShoot_Click

        btnClose.Name = "btnClose"
        btnClose.Text = ""
        btnClose.Location = New Point(0, 380)
        btnClose.Size = New Size(50, 50)
        btnClose.PlacementType = PlacementType.ONLY_ICO
        btnClose.IcoFilePath = "btn_46x46_cancel"
        AddHandler btnClose.Click, AddressOf FormClose


        lblInfo.Name = "lblInfo"
        lblInfo.Text = ""
        lblInfo.Font = FontFromLogFont(GlobalVariables.Font_12px_bold)
        lblInfo.TextAlign = clsLabel2.TextAlignType.TopLeft
        ' A left margin of 53 starts the hint text just right of the 50 px Close button that
        ' shares the bar.
        lblInfo.TextMarginLeft = 53
        lblInfo.Size = New Size(640, 50)
        lblInfo.Location = New Point(0, 380)
        lblInfo.BackgroundImg = clsResources.getBitmap("bg_naviBar_1_4")

        ' ReDim (7) allocates indices 0 to 7, but the loop creates only 0 to 6. Each tab is 54 px
        ' tall and stacked, so tab 6 sits at y=324, just above the bar.
        ReDim tblTabs(7)
        For Cntr As Integer = 0 To 6
            tblTabs(Cntr) = New clsButton
            tblTabs(Cntr).Size = New Size(150, 54)
            tblTabs(Cntr).Location = New Point(0, (Cntr * 54))

            tblTabs(Cntr).Monostable = False
            tblTabs(Cntr).TabIndex = Cntr
            tblTabs(Cntr).IMG_Active = Belka_150x54_on
            tblTabs(Cntr).IMG_Normal = Belka_150x54_off
            tblTabs(Cntr).IMG_Disabled = Belka_150x54_disabled
            tblTabs(Cntr).Font = FontFromLogFont(GlobalVariables.Font_18px_bold)
            ' The tab's Name is its index as a string. tblTabs_Click reads it back as the new tab,
            ' and Convert.ToByte turns it into an array index.
            tblTabs(Cntr).Name = Cntr.ToString
            Controls.Add(tblTabs(Cntr))
            AddHandler tblTabs(Cntr).Click, AddressOf tblTabs_Click

        Next Cntr
        ' Only tabs 0 to 3 get captions. Tabs 4 to 6 are disabled, and SelectGroup and FillGroup
        ' have empty cases for them.
        tblTabs(0).Text = GlobalVariables.arrLang("frmStatus_002")
        tblTabs(1).Text = GlobalVariables.arrLang("frmStatus_003")
        tblTabs(2).Text = GlobalVariables.arrLang("frmStatus_004")
        tblTabs(3).Text = GlobalVariables.arrLang("frmStatus_005")
        tblTabs(4).Disabled = True
        tblTabs(5).Disabled = True
        tblTabs(6).Disabled = True

        ' ReDim (6) allocates seven slots, and the loop fills the first six.
        ReDim tblProgInfoText(6)
        ReDim tblProgInfo(6)
        Belka_457x38 = clsResources.getBitmap("field_457x38")

        For Cntr As Integer = 0 To 5
            tblProgInfo(Cntr) = New clsLabel2
            tblProgInfo(Cntr).BeepON = True
            tblProgInfo(Cntr).Size = New Size(457, 38)
            ' y = 8 + Cntr*54 centres each 38 px row against the 54 px tab of the same index (8 +
            ' 38 + 8 = 54). Row 2, for example, is at y=116, beside tab 2 at y=108.
            tblProgInfo(Cntr).Location = New Point(167, 8 + (Cntr * 54))
            tblProgInfo(Cntr).Font = FontFromLogFont(GlobalVariables.Font_14px_bold)
            tblProgInfo(Cntr).Enabled = True 'no beep cu blokirana strna za da klikat vo prazno
            tblProgInfo(Cntr).TextAlign = clsLabel2.TextAlignType.MiddleLeft
            tblProgInfo(Cntr).TextMarginLeft = 3

            ' The outer caption label is named "ProgInfoText n" and its child "ProgInfo n", the
            ' reverse of the other groups. tblProgInfo_Click accepts both names, so the two must
            ' stay in step.
            tblProgInfo(Cntr).Name = "ProgInfoText" & Cntr.ToString
            ' Placeholder text; the loop below the rows replaces it with a localized caption.
            tblProgInfo(Cntr).Text = "ProgInfoText" & Cntr.ToString
            tblProgInfo(Cntr).BackgroundImg = Belka_457x38

            AddHandler tblProgInfo(Cntr).Click, AddressOf tblProgInfo_Click


            Controls.Add(tblProgInfo(Cntr))
            ' The value label sits at x=148 inside its row. At 303 px wide it ends at 451 in a 457
            ' px row, and its text is right-aligned against the caption on the left.
            tblProgInfoText(Cntr) = New clsLabel2
            tblProgInfoText(Cntr).BeepON = True
            tblProgInfoText(Cntr).Size = New Size(303, 30)
            tblProgInfoText(Cntr).Location = New Point(148, 5)
            tblProgInfoText(Cntr).Font = FontFromLogFont(GlobalVariables.Font_14px_bold)
            tblProgInfoText(Cntr).Enabled = True 'no beep cu blokirana strna za da klikat vo prazno
            tblProgInfoText(Cntr).TextMarginRight = 3
            tblProgInfoText(Cntr).Name = "ProgInfo" & Cntr.ToString
            tblProgInfoText(Cntr).TextAlign = clsLabel2.TextAlignType.MiddleRight
            AddHandler tblProgInfoText(Cntr).Click, AddressOf tblProgInfo_Click
            tblProgInfo(Cntr).Controls.Add(tblProgInfoText(Cntr))
        Next Cntr
        tblProgInfo(0).Text = GlobalVariables.arrLang("frmStatus_007")
        tblProgInfo(1).Text = GlobalVariables.arrLang("frmStatus_008")
        tblProgInfo(2).Text = GlobalVariables.arrLang("frmStatus_009")
        tblProgInfo(3).Text = GlobalVariables.arrLang("frmStatus_010")
        tblProgInfo(4).Text = GlobalVariables.arrLang("frmStatus_011")
        tblProgInfo(5).Text = GlobalVariables.arrLang("frmStatus_012")

        ' System-tab rows use the same geometry as the program rows but start hidden, because tab
        ' 0 is the first one shown.
        ReDim tblPC104Info(6)
        ReDim tblPC104InfoText(6)

        For Cntr As Integer = 0 To 5
            tblPC104Info(Cntr) = New clsLabel2
            tblPC104Info(Cntr).Size = New Size(457, 38)
            tblPC104Info(Cntr).Location = New Point(167, 8 + (Cntr * 54))
            tblPC104Info(Cntr).Font = FontFromLogFont(GlobalVariables.Font_14px_bold)
            tblPC104Info(Cntr).Enabled = True 'no beep cu blokirana strna za da klikat vo prazno
            tblPC104Info(Cntr).TextAlign = clsLabel2.TextAlignType.MiddleLeft
            tblPC104Info(Cntr).TextMarginLeft = 3

            tblPC104Info(Cntr).Name = "PC104Info" & Cntr.ToString
            tblPC104Info(Cntr).Text = "PC104Info" & Cntr.ToString
            tblPC104Info(Cntr).BackgroundImg = Belka_457x38
            tblPC104Info(Cntr).Visible = False
            tblPC104Info(Cntr).BeepON = True
            AddHandler tblPC104Info(Cntr).Click, AddressOf tblPC104Info_Click


            Controls.Add(tblPC104Info(Cntr))
            tblPC104InfoText(Cntr) = New clsLabel2
            tblPC104InfoText(Cntr).Size = New Size(303, 30)
            tblPC104InfoText(Cntr).Location = New Point(148, 5)
            tblPC104InfoText(Cntr).Font = FontFromLogFont(GlobalVariables.Font_14px_bold)
            tblPC104InfoText(Cntr).Enabled = True 'no beep cu blokirana strna za da klikat vo prazno
            tblPC104InfoText(Cntr).TextMarginRight = 3
            tblPC104InfoText(Cntr).Name = "PC104InfoText" & Cntr.ToString
            tblPC104InfoText(Cntr).BeepON = True
            tblPC104InfoText(Cntr).TextAlign = clsLabel2.TextAlignType.MiddleRight
            AddHandler tblPC104InfoText(Cntr).Click, AddressOf tblPC104Info_Click
            tblPC104Info(Cntr).Controls.Add(tblPC104InfoText(Cntr))
        Next Cntr
        tblPC104Info(0).Text = GlobalVariables.arrLang("frmStatus_027")
        tblPC104Info(1).Text = GlobalVariables.arrLang("frmStatus_028")
        tblPC104Info(2).Text = GlobalVariables.arrLang("frmStatus_029")
        tblPC104Info(3).Text = GlobalVariables.arrLang("frmStatus_030")
        tblPC104Info(4).Text = GlobalVariables.arrLang("frmStatus_031")
        tblPC104Info(5).Text = GlobalVariables.arrLang("frmStatus_032")


        ' Three analyzer rows at y=8, 62 and 116; the module grid fills the space below them.
        ReDim tblAnalyzerInfo(3)
        ReDim tblAnalyzerInfoText(3)

        For Cntr As Integer = 0 To 2
            tblAnalyzerInfo(Cntr) = New clsLabel2
            tblAnalyzerInfo(Cntr).Size = New Size(457, 38)
            tblAnalyzerInfo(Cntr).Location = New Point(167, 8 + (Cntr * 54))
            tblAnalyzerInfo(Cntr).Font = FontFromLogFont(GlobalVariables.Font_14px_bold)
            tblAnalyzerInfo(Cntr).Enabled = True 'no beep cu blokirana strna za da klikat vo prazno
            tblAnalyzerInfo(Cntr).TextAlign = clsLabel2.TextAlignType.MiddleLeft
            tblAnalyzerInfo(Cntr).TextMarginLeft = 3

            tblAnalyzerInfo(Cntr).Name = "AnalyzerInfo" & Cntr.ToString
            tblAnalyzerInfo(Cntr).Text = "AnalyzerInfo" & Cntr.ToString
            tblAnalyzerInfo(Cntr).BackgroundImg = Belka_457x38
            tblAnalyzerInfo(Cntr).Visible = False
            tblAnalyzerInfo(Cntr).BeepON = True
            AddHandler tblAnalyzerInfo(Cntr).Click, AddressOf tblAnalyzerInfo_Click


            Controls.Add(tblAnalyzerInfo(Cntr))
            tblAnalyzerInfoText(Cntr) = New clsLabel2
            tblAnalyzerInfoText(Cntr).Size = New Size(303, 30)
            tblAnalyzerInfoText(Cntr).Location = New Point(148, 5)
            tblAnalyzerInfoText(Cntr).Font = FontFromLogFont(GlobalVariables.Font_14px_bold)
            tblAnalyzerInfoText(Cntr).Enabled = True 'no beep cu blokirana strna za da klikat vo prazno
            tblAnalyzerInfoText(Cntr).TextMarginRight = 3
            tblAnalyzerInfoText(Cntr).Name = "AnalyzerInfoText" & Cntr.ToString
            tblAnalyzerInfoText(Cntr).BeepON = True
            tblAnalyzerInfoText(Cntr).TextAlign = clsLabel2.TextAlignType.MiddleRight
            AddHandler tblAnalyzerInfoText(Cntr).Click, AddressOf tblAnalyzerInfo_Click
            tblAnalyzerInfo(Cntr).Controls.Add(tblAnalyzerInfoText(Cntr))
        Next Cntr
        tblAnalyzerInfo(0).Text = GlobalVariables.arrLang("frmStatus_033")
        tblAnalyzerInfo(1).Text = GlobalVariables.arrLang("frmStatus_034")
        tblAnalyzerInfo(2).Text = GlobalVariables.arrLang("frmStatus_035")

        ' jjj is the column offset. It grows by 153 when Cntr reaches 4 and again at 8, giving
        ' columns at x=167, 320 and 473. The row is 164 + (Cntr Mod 4)*52, so button 6, for
        ' example, lands at (320, 268).
        Dim jjj As Integer = 0
        ReDim tblModules(12)

        For Cntr As Integer = 0 To 11
            tblModules(Cntr) = New clsButton
            If (Cntr Mod 4 = 0 And Cntr <> 0) Then
                jjj = jjj + 153
            End If

            tblModules(Cntr).Size = New Size(150, 50)
            tblModules(Cntr).Location = New Point(167 + jjj, 164 + (Cntr Mod 4) * 52)
            tblModules(Cntr).Font = FontFromLogFont(GlobalVariables.Font_14px_bold)
            tblModules(Cntr).Enabled = True 'no beep cu blokirana strna za da klikat vo prazno
            tblModules(Cntr).IMG_Normal = Belka_150x50_off
            tblModules(Cntr).IMG_Disabled = Belka_150x50_disabled
            tblModules(Cntr).Text_Align = clsButton.TextAlignType.MiddleCenter
            tblModules(Cntr).Name = "tblModules" & Cntr.ToString
            tblModules(Cntr).Visible = False
            AddHandler tblModules(Cntr).Click, AddressOf tblModules_Click
            Controls.Add(tblModules(Cntr))

        Next Cntr
        ' Button 0 starts disabled. FillAnalyzerInfo enables or disables every index, 0 included,
        ' from the module data, and tblModules_Click does nothing for button 0.
        tblModules(0).Disabled = True

        ReDim tblDataBaseInfoText(6)
        ReDim tblDataBaseInfo(6)

        For Cntr As Integer = 0 To 5
            tblDataBaseInfo(Cntr) = New clsLabel2
            tblDataBaseInfo(Cntr).Size = New Size(457, 38)
            tblDataBaseInfo(Cntr).Location = New Point(167, 8 + (Cntr * 54))
            tblDataBaseInfo(Cntr).Font = FontFromLogFont(GlobalVariables.Font_14px_bold)
            tblDataBaseInfo(Cntr).Enabled = True 'no beep cu blokirana strna za da klikat vo prazno
            tblDataBaseInfo(Cntr).TextAlign = clsLabel2.TextAlignType.MiddleLeft
            tblDataBaseInfo(Cntr).TextMarginLeft = 3

            tblDataBaseInfo(Cntr).Name = "DataBaseInfo" & Cntr.ToString
            tblDataBaseInfo(Cntr).Text = "DataBaseInfo" & Cntr.ToString
            tblDataBaseInfo(Cntr).BackgroundImg = Belka_457x38
            tblDataBaseInfo(Cntr).Visible = False
            tblDataBaseInfo(Cntr).BeepON = True
            AddHandler tblDataBaseInfo(Cntr).Click, AddressOf tblDataBaseInfo_Click


            Controls.Add(tblDataBaseInfo(Cntr))
            tblDataBaseInfoText(Cntr) = New clsLabel2
            tblDataBaseInfoText(Cntr).Size = New Size(303, 30)
            tblDataBaseInfoText(Cntr).Location = New Point(148, 5)
            tblDataBaseInfoText(Cntr).Font = FontFromLogFont(GlobalVariables.Font_14px_bold)
            tblDataBaseInfoText(Cntr).Enabled = True 'no beep cu blokirana strna za da klikat vo prazno
            tblDataBaseInfoText(Cntr).TextMarginRight = 3
            tblDataBaseInfoText(Cntr).Name = "DataBaseInfoText" & Cntr.ToString
            tblDataBaseInfoText(Cntr).BeepON = True
            tblDataBaseInfoText(Cntr).TextAlign = clsLabel2.TextAlignType.MiddleRight
            AddHandler tblDataBaseInfoText(Cntr).Click, AddressOf tblDataBaseInfo_Click
            tblDataBaseInfo(Cntr).Controls.Add(tblDataBaseInfoText(Cntr))
        Next Cntr
        ' Taken from value label 0 before any fill, so it is the label's own default color.
        DataBaseInfoDefaultBackColor = tblDataBaseInfoText(0).BackColor
        tblDataBaseInfo(0).Text = GlobalVariables.arrLang("frmStatus_056")
        tblDataBaseInfo(1).Text = GlobalVariables.arrLang("frmStatus_057")
        tblDataBaseInfo(2).Text = GlobalVariables.arrLang("frmStatus_058")
        tblDataBaseInfo(3).Text = GlobalVariables.arrLang("frmStatus_059")
        tblDataBaseInfo(4).Text = GlobalVariables.arrLang("frmStatus_060")
        tblDataBaseInfo(5).Text = GlobalVariables.arrLang("frmStatus_040")


        ' The buttons are added before lblInfo, which shares their strip. WinForms puts
        ' later-added controls lower in the z-order, so the label lies beneath the buttons as the
        ' bar background.
        Controls.Add(btnSnapShoot)
        Controls.Add(btnHelp)
        Controls.Add(btnClose)
        Controls.Add(btnUp)
        Controls.Add(btnDown)
        Controls.Add(lblInfo)

    End Sub

    ''' <summary>
    ''' Moves the selection one tab up and wraps from tab 0 to tab 3, so only tabs 0 to 3 can be
    ''' reached this way. For example, from "2" tab 2 is released and re-enabled, and tab 1 becomes
    ''' pressed and disabled.
    ''' </summary>
    Private Sub btnUp_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim NewTab As String

        If LastClickedTab = "0" Then
            tblTabs(0).Active = False
            tblTabs(0).Enabled = True
            NewTab = "3"
            tblTabs(3).Active = True
            tblTabs(3).Enabled = False
        Else
            Dim TabNumber As Byte = Convert.ToByte(LastClickedTab)
            tblTabs(TabNumber).Active = False
            tblTabs(TabNumber).Enabled = True
            TabNumber = TabNumber - 1
            tblTabs(TabNumber).Active = True
            tblTabs(TabNumber).Enabled = False
            NewTab = TabNumber.ToString
        End If

        ' SelectGroup must run while LastClickedTab still holds the old tab, because it uses that
        ' value to hide the old group. Only then is the field updated.
        SelectGroup(NewTab)
        FillGroup(NewTab)
        LastClickedTab = NewTab
    End Sub

    ''' <summary>
    ''' Mirror of btnUp_Click: moves one tab down and wraps from tab 3 back to tab 0.
    ''' </summary>
    Private Sub btnDown_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim NewTab As String
        If LastClickedTab = "3" Then
            tblTabs(3).Active = False
            tblTabs(3).Enabled = True
            NewTab = "0"
            tblTabs(0).Active = True
            tblTabs(0).Enabled = False
        Else
            Dim TabNumber As Byte = Convert.ToByte(LastClickedTab)
            tblTabs(TabNumber).Active = False
            tblTabs(TabNumber).Enabled = True
            TabNumber = TabNumber + 1
            tblTabs(TabNumber).Active = True
            tblTabs(TabNumber).Enabled = False
            NewTab = TabNumber.ToString
        End If
        SelectGroup(NewTab)
        FillGroup(NewTab)
        LastClickedTab = NewTab
    End Sub

    ''' <summary>
    ''' The shared bitmaps are disposed only here, after which the form closes. Each one is checked
    ''' for Nothing first, because a resource lookup could have left it unset.
    ''' </summary>
    Private Sub FormClose(ByVal sender As Object, ByVal e As System.EventArgs)

        If Not Belka_150x54_on Is Nothing Then Belka_150x54_on.Dispose()
        If Not Belka_150x54_off Is Nothing Then Belka_150x54_off.Dispose()
        If Not Belka_150x54_disabled Is Nothing Then Belka_150x54_disabled.Dispose()
        If Not Belka_457x38 Is Nothing Then Belka_457x38.Dispose()
        If Not Belka_150x50_off Is Nothing Then Belka_150x50_off.Dispose()
        If Not Belka_150x50_disabled Is Nothing Then Belka_150x50_disabled.Dispose()

        Close()
    End Sub

    Private Sub btnSnapShoot_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The Print Screen key in frmStatus_KeyDown calls the same routine with "pendrive" instead
        ' of "device".
        modMain.SnapShot("device", Nothing)
    End Sub


    ''' <summary>
    ''' Maps the clicked caption or value label of a program row to that row's localized hint. The
    ''' hint is wrapped by modMain.textPart with lblInfo's font and 382 before showHint displays it.
    ''' Any other name falls back to the form's Name.
    ''' </summary>
    Private Sub tblProgInfo_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim ButtonName As String = CType(sender, clsLabel2).Name
        If ButtonName = "ProgInfoText0" OrElse ButtonName = "ProgInfo0" Then
            showHint(modMain.textPart(GlobalVariables.arrLang("frmStatus_061"), lblInfo.Font, 382))
        ElseIf ButtonName = "ProgInfoText1" OrElse ButtonName = "ProgInfo1" Then
            showHint(modMain.textPart(GlobalVariables.arrLang("frmStatus_062"), lblInfo.Font, 382))
        ElseIf ButtonName = "ProgInfoText2" OrElse ButtonName = "ProgInfo2" Then
            showHint(modMain.textPart(GlobalVariables.arrLang("frmStatus_063"), lblInfo.Font, 382))
        ElseIf ButtonName = "ProgInfoText3" OrElse ButtonName = "ProgInfo3" Then
            showHint(modMain.textPart(GlobalVariables.arrLang("frmStatus_064"), lblInfo.Font, 382))
        ElseIf ButtonName = "ProgInfoText4" OrElse ButtonName = "ProgInfo4" Then
            showHint(modMain.textPart(GlobalVariables.arrLang("frmStatus_065"), lblInfo.Font, 382))
        ElseIf ButtonName = "ProgInfoText5" OrElse ButtonName = "ProgInfo5" Then
            showHint(modMain.textPart(GlobalVariables.arrLang("frmStatus_066"), lblInfo.Font, 382))
        Else
            showHint(Me.Name)
        End If
    End Sub
    ''' <summary>
    ''' Same mapping for the system rows, using hint keys frmStatus_067 to frmStatus_072.
    ''' </summary>
    Private Sub tblPC104Info_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim ButtonName As String = CType(sender, clsLabel2).Name
        If ButtonName = "PC104InfoText0" OrElse ButtonName = "PC104Info0" Then
            showHint(modMain.textPart(GlobalVariables.arrLang("frmStatus_067"), lblInfo.Font, 382))
        ElseIf ButtonName = "PC104InfoText1" OrElse ButtonName = "PC104Info1" Then
            showHint(modMain.textPart(GlobalVariables.arrLang("frmStatus_068"), lblInfo.Font, 382))
        ElseIf ButtonName = "PC104InfoText2" OrElse ButtonName = "PC104Info2" Then
            showHint(modMain.textPart(GlobalVariables.arrLang("frmStatus_069"), lblInfo.Font, 382))
        ElseIf ButtonName = "PC104InfoText3" OrElse ButtonName = "PC104Info3" Then
            showHint(modMain.textPart(GlobalVariables.arrLang("frmStatus_070"), lblInfo.Font, 382))
        ElseIf ButtonName = "PC104InfoText4" OrElse ButtonName = "PC104Info4" Then
            showHint(modMain.textPart(GlobalVariables.arrLang("frmStatus_071"), lblInfo.Font, 382))
        ElseIf ButtonName = "PC104InfoText5" OrElse ButtonName = "PC104Info5" Then
            showHint(modMain.textPart(GlobalVariables.arrLang("frmStatus_072"), lblInfo.Font, 382))
        Else
            showHint(Me.Name)
        End If
    End Sub

    ''' <summary>
    ''' Chooses a detail dialog from the button's name: button 0 opens nothing, buttons 9 and 10
    ''' open frmSensMultiInfo, and all others open frmIRinfo. The module index comes from the name,
    ''' so "tblModules7" gives 7 and is passed to the dialog's ShowDialog overload.
    ''' </summary>
    Private Sub tblModules_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim ButtonName As String = CType(sender, clsButton).Name
        If ButtonName = "tblModules0" Then
        ElseIf ButtonName = "tblModules10" OrElse ButtonName = "tblModules9" Then
            Dim FormToShow As New frmSensMultiInfo
            Dim ModuleID As String
            FormToShow.TopMost = True
            FormToShow.BringToFront()
            ModuleID = CType(sender, clsButton).Name.Replace("tblModules", "")
            FormToShow.Owner = Me
            ' Modal call: the code below runs only after the dialog closes, and the dialog is then
            ' disposed at once.
            FormToShow.ShowDialog(Convert.ToInt32(ModuleID))
            FormToShow.Dispose()
            FormToShow = Nothing
        Else
            Dim FormToShow As New frmIRinfo
            Dim ModuleID As String
            FormToShow.TopMost = True
            FormToShow.BringToFront()
            ModuleID = CType(sender, clsButton).Name.Replace("tblModules", "")
            FormToShow.Owner = Me
            FormToShow.ShowDialog(Convert.ToInt32(ModuleID))
            FormToShow.Dispose()
            FormToShow = Nothing
        End If
        ' Whichever branch ran, including the empty one for button 0, the status bar is set back
        ' to this screen's caption, the same text ShowDialog sets on entry.
        GlobalVariables.StatusBar.Text = GlobalVariables.arrLang("frmStatus_001")

    End Sub

    ''' <summary>
    ''' Hint mapping for the three analyzer rows, using keys frmStatus_073 to frmStatus_075.
    ''' </summary>
    Private Sub tblAnalyzerInfo_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim ButtonName As String = CType(sender, clsLabel2).Name
        If ButtonName = "AnalyzerInfoText0" OrElse ButtonName = "AnalyzerInfo0" Then
            showHint(modMain.textPart(GlobalVariables.arrLang("frmStatus_073"), lblInfo.Font, 382))
        ElseIf ButtonName = "AnalyzerInfoText1" OrElse ButtonName = "AnalyzerInfo1" Then
            showHint(modMain.textPart(GlobalVariables.arrLang("frmStatus_074"), lblInfo.Font, 382))
        ElseIf ButtonName = "AnalyzerInfoText2" OrElse ButtonName = "AnalyzerInfo2" Then
            showHint(modMain.textPart(GlobalVariables.arrLang("frmStatus_075"), lblInfo.Font, 382))
        Else
            showHint(Me.Name)
        End If
    End Sub
    ''' <summary>
    ''' Hint mapping for the six storage rows, using keys frmStatus_076 to frmStatus_081.
    ''' </summary>
    Private Sub tblDataBaseInfo_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim ButtonName As String = CType(sender, clsLabel2).Name
        If ButtonName = "DataBaseInfoText0" OrElse ButtonName = "DataBaseInfo0" Then
            showHint(modMain.textPart(GlobalVariables.arrLang("frmStatus_076"), lblInfo.Font, 382))
        ElseIf ButtonName = "DataBaseInfoText1" OrElse ButtonName = "DataBaseInfo1" Then
            showHint(modMain.textPart(GlobalVariables.arrLang("frmStatus_077"), lblInfo.Font, 382))
        ElseIf ButtonName = "DataBaseInfoText2" OrElse ButtonName = "DataBaseInfo2" Then
            showHint(modMain.textPart(GlobalVariables.arrLang("frmStatus_078"), lblInfo.Font, 382))
        ElseIf ButtonName = "DataBaseInfoText3" OrElse ButtonName = "DataBaseInfo3" Then
            showHint(modMain.textPart(GlobalVariables.arrLang("frmStatus_079"), lblInfo.Font, 382))
        ElseIf ButtonName = "DataBaseInfoText4" OrElse ButtonName = "DataBaseInfo4" Then
            showHint(modMain.textPart(GlobalVariables.arrLang("frmStatus_080"), lblInfo.Font, 382))
        ElseIf ButtonName = "DataBaseInfoText5" OrElse ButtonName = "DataBaseInfo5" Then
            showHint(modMain.textPart(GlobalVariables.arrLang("frmStatus_081"), lblInfo.Font, 382))
        Else
            showHint(Me.Name)
        End If
    End Sub

    ''' <summary>
    ''' A tab's Name is its index, so it serves directly as the new LastClickedTab. Clicking the tab
    ''' that is already shown returns at once, which also keeps the previous group from being hidden
    ''' and shown again.
    ''' </summary>
    Private Sub tblTabs_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim NewTab As String = CType(sender, clsButton).Name
        If (NewTab = LastClickedTab) Then Exit Sub

        ' The previous tab is released and re-enabled, and the new one is disabled, before the
        ' groups are swapped.
        tblTabs(Convert.ToByte(LastClickedTab)).Active = False
        tblTabs(Convert.ToByte(LastClickedTab)).Enabled = True
        tblTabs(Convert.ToByte(NewTab)).Enabled = False

        SelectGroup(NewTab)
        FillGroup(NewTab)
        LastClickedTab = NewTab
    End Sub

    ''' <summary>
    ''' Hides the group of LastClickedTab and shows the group of NewTab, so it must be called before
    ''' LastClickedTab is updated. Tab 1 covers both the analyzer rows and all twelve module
    ''' buttons, and tabs 4 to 6 have no controls.
    ''' </summary>
    Private Sub SelectGroup(ByVal NewTab As String)
        Dim Cntr As Integer
        Select Case LastClickedTab
            Case "0"
                For Cntr = 0 To 5
                    tblProgInfo(Cntr).Visible = False
                Next Cntr
            Case "1"
                For Cntr = 0 To 2
                    tblAnalyzerInfo(Cntr).Visible = False
                Next Cntr
                For Cntr = 0 To 11
                    tblModules(Cntr).Visible = False
                Next Cntr
            Case "2"
                For Cntr = 0 To 5
                    tblPC104Info(Cntr).Visible = False
                Next Cntr
            Case "3"
                For Cntr = 0 To 5
                    tblDataBaseInfo(Cntr).Visible = False
                Next Cntr
            Case "4"
            Case "5"
            Case "6"
        End Select
        Select Case NewTab
            Case "0"
                For Cntr = 0 To 5
                    tblProgInfo(Cntr).Visible = True
                Next Cntr
            Case "1"
                For Cntr = 0 To 2
                    tblAnalyzerInfo(Cntr).Visible = True
                Next Cntr
                For Cntr = 0 To 11
                    tblModules(Cntr).Visible = True
                Next Cntr
            Case "2"
                For Cntr = 0 To 5
                    tblPC104Info(Cntr).Visible = True
                Next Cntr
            Case "3"
                For Cntr = 0 To 5
                    tblDataBaseInfo(Cntr).Visible = True
                Next Cntr
            Case "4"
            Case "5"
            Case "6"
        End Select
    End Sub

    ''' <summary>
    ''' Re-reads the data each time a tab is shown, so values are as of the latest visit; nothing
    ''' refreshes them while a tab stays open.
    ''' </summary>
    Private Sub FillGroup(ByVal NewTab As String)
        Select Case NewTab
            Case "0"
                FillGroupProgInfo()
            Case "1"
                FillAnalyzerInfo()
            Case "2"
                FillGroupPC104Info()
            Case "3"
                FillDataBaseInfo()
            Case "4"
            Case "5"
            Case "6"
        End Select
    End Sub

    ''' <summary>
    ''' Rows 0 to 3 each take the IndexFile records of one I_TYPE and match them to files in one
    ''' folder, adding up the sizes of the matched files. Each row shows the record count and the
    ''' size in MB, for example "12 (5 ...)" for 5242880 bytes. The row turns red when the size
    ''' exceeds a fraction of the disk total, for example 0.25 of 1000000000 bytes, which is
    ''' 250000000.
    ''' </summary>
    Private Sub FillDataBaseInfo()
        Dim Total As Long
        Dim DB As Collection()

        For Cntr As Integer = 0 To 5
            ' Clears red marks from the previous fill before the thresholds are tested again.
            tblDataBaseInfoText(Cntr).BackColor = DataBaseInfoDefaultBackColor
        Next Cntr


        ' Debug output only; it does not change what is shown.
        System.Diagnostics.Debug.WriteLine("TotalNumberOfBytes = " & TotalNumberOfBytes.ToString)

        Dim dDirecStorageCardInfo As System.IO.DirectoryInfo
        Dim DirecStorageCardInfoFILES() As System.IO.FileInfo

        ' Hard Disk > DATA DIREC > PRINTSCREEN
        DB = clsDataBase.mGetRecords(clsDataBase.TableName.IndexFile, "*", "I_TYPE = 2", "")
        If Not DB Is Nothing And System.IO.Directory.Exists(Constans.strData_Printscreen_Path) Then
            dDirecStorageCardInfo = New System.IO.DirectoryInfo(Constans.strData_Printscreen_Path)
            DirecStorageCardInfoFILES = dDirecStorageCardInfo.GetFiles()

            ' A record counts at most once, because the inner loop stops at its first matching
            ' file. Records with no matching file add nothing, yet the shown count is DB.Length,
            ' meaning all records of that type.
            For i As Integer = 0 To DB.Length - 1
                For j As Integer = 0 To DirecStorageCardInfoFILES.Length - 1
                    If DB(i).Item("I_NAME") = DirecStorageCardInfoFILES(j).Name Then
                        Total += DirecStorageCardInfoFILES(j).Length
                        Exit For
                    End If
                Next j
            Next i
        End If
        ' A Total of 0 covers no records, a missing folder and no matching files, and each of
        ' these shows a fixed zero text instead of the record count.
        If Total > 0 Then
            tblDataBaseInfoText(0).Text = DB.Length.ToString & " (" & Math.Round(Total / 1024 / 1024, 2) & GlobalVariables.arrLang("frmStatus_050") & ")"
            If (TotalNumberOfBytes) * 0.25 < Total Then
                tblDataBaseInfoText(0).BackColor = Color.Red
            End If
        Else
            tblDataBaseInfoText(0).Text = "0 (0" & GlobalVariables.arrLang("frmStatus_050") & ")"
        End If
        Total = 0
        DB = Nothing

        ' Hard Disk > DATA DIREC > PRINTOUTS
        DB = clsDataBase.mGetRecords(clsDataBase.TableName.IndexFile, "*", "I_TYPE = 1", "")
        ' Printouts are matched on the full file path stored in I_PATCH, whereas the other rows
        ' match the file name in I_NAME.
        If Not DB Is Nothing And System.IO.Directory.Exists(Constans.strData_Printouts_Path) Then
            Dim ss As New System.IO.DirectoryInfo(Constans.strData_Printouts_Path)
            Dim FF() As System.IO.FileInfo

            FF = ss.GetFiles

            For i As Integer = 0 To DB.Length - 1
                For j As Integer = 0 To FF.Length - 1
                    If DB(i).Item("I_PATCH") = FF(j).FullName Then  'this adaption is required for the prev version working with patches in printouts folder....

                        Total += FF(j).Length
                        Exit For
                    End If
                Next j
            Next i
        End If
        If Total > 0 Then
            tblDataBaseInfoText(1).Text = DB.Length.ToString & " (" & Math.Round(Total / 1024 / 1024, 2) & GlobalVariables.arrLang("frmStatus_050") & ")"
            If (TotalNumberOfBytes) * 0.25 < Total Then
                tblDataBaseInfoText(1).BackColor = Color.Red
            End If
        Else
            tblDataBaseInfoText(1).Text = "0 (0" & GlobalVariables.arrLang("frmStatus_050") & ")"
        End If
        Total = 0
        DB = Nothing

        ' Hard Disk > DATA DIREC > IMAGES
        DB = clsDataBase.mGetRecords(clsDataBase.TableName.IndexFile, "*", "I_TYPE = 0", "")
        If Not DB Is Nothing And System.IO.Directory.Exists(Constans.strData_Image_Path) Then
            Dim dDirecStorageCardInfo22 As New System.IO.DirectoryInfo(Constans.strData_Image_Path)
            Dim DirecStorageCardInfoFILES22() As System.IO.FileInfo

            DirecStorageCardInfoFILES22 = dDirecStorageCardInfo22.GetFiles

            For i As Integer = 0 To DB.Length - 1
                For j As Integer = 0 To DirecStorageCardInfoFILES22.Length - 1
                    If DB(i).Item("I_NAME") = DirecStorageCardInfoFILES22(j).Name Then
                        Total += DirecStorageCardInfoFILES22(j).Length
                        Exit For
                    End If
                Next j
            Next i

        End If

        If Total > 0 Then
            tblDataBaseInfoText(2).Text = DB.Length.ToString & " (" & Math.Round(Total / 1024 / 1024, 2) & GlobalVariables.arrLang("frmStatus_050") & ")"
            If (TotalNumberOfBytes) * 0.25 < Total Then
                tblDataBaseInfoText(2).BackColor = Color.Red
            End If
        Else
            tblDataBaseInfoText(2).Text = "0 (0" & GlobalVariables.arrLang("frmStatus_050") & ")"
        End If
        Total = 0
        DB = Nothing

        ' Hard Disk > BACK UP > Data.sdf
        DB = clsDataBase.mGetRecords(clsDataBase.TableName.IndexFile, "*", "I_TYPE = 3", "")
        ' Backups are limited to *.sdf files in the backup folder and matched to type-3 records by
        ' name.
        If Not DB Is Nothing And System.IO.Directory.Exists(Constans.strBackup_Path) Then
            Dim dHard_Disk_BACK_UP As New System.IO.DirectoryInfo(Constans.strBackup_Path)
            Dim Hard_Disk_BACK_UP_FILES() As System.IO.FileInfo

            Hard_Disk_BACK_UP_FILES = dHard_Disk_BACK_UP.GetFiles("*.sdf")

            For i As Integer = 0 To DB.Length - 1
                For j As Integer = 0 To Hard_Disk_BACK_UP_FILES.Length - 1
                    If DB(i).Item("I_NAME") = Hard_Disk_BACK_UP_FILES(j).Name Then
                        Total += Hard_Disk_BACK_UP_FILES(j).Length
                        Exit For
                    End If
                Next j
            Next i
        End If
        If Total > 0 Then
            tblDataBaseInfoText(3).Text = DB.Length.ToString & " (" & Math.Round(Total / 1024 / 1024, 2) & GlobalVariables.arrLang("frmStatus_050") & ")"
            If (TotalNumberOfBytes) * 0.25 < Total Then
                tblDataBaseInfoText(3).BackColor = Color.Red
            End If
        Else
            tblDataBaseInfoText(3).Text = "0 (0" & GlobalVariables.arrLang("frmStatus_050") & ")"
        End If
        Total = 0

        ' Hard Disk > BACK UP > *.exe
        DB = Nothing
        ' The *.exe row uses no database records. It counts and sums every .exe in the backup
        ' folder, and its red threshold is half of the disk total rather than a quarter.
        If System.IO.Directory.Exists(Constans.strBackup_Path) Then
            Dim dHard_Disk_BACK_UP As New System.IO.DirectoryInfo(Constans.strBackup_Path)
            Dim Hard_Disk_BACK_UP_FILES() As System.IO.FileInfo
            Hard_Disk_BACK_UP_FILES = dHard_Disk_BACK_UP.GetFiles("*.exe")
            For i As Integer = 0 To Hard_Disk_BACK_UP_FILES.Length - 1
                Total += Hard_Disk_BACK_UP_FILES(i).Length
            Next i
            tblDataBaseInfoText(4).Text = Hard_Disk_BACK_UP_FILES.Length.ToString & " (" & Math.Round(Total / 1024 / 1024, 2) & GlobalVariables.arrLang("frmStatus_050") & ")"
            If (TotalNumberOfBytes) * 0.5 < Total Then
                tblDataBaseInfoText(4).BackColor = Color.Red
            End If
        Else
            tblDataBaseInfoText(4).Text = "0 (0" & GlobalVariables.arrLang("frmStatus_050") & ")"

        End If
        ' Row 5 shows the number of sessions, but its size is an estimate from the Result count
        ' times ResultSizeBytes. For example, 1000000 results give 120000000 bytes, shown as
        ' 114.44 MB, and the row turns red above a tenth of the disk total.
        Dim CountOfSessions As Integer = clsDataBase.mCount(clsDataBase.TableName.Session, "", Nothing)
        Dim CountOfResults As Integer = clsDataBase.mCount(clsDataBase.TableName.Result, "", Nothing)
        CountOfResults = CountOfResults * ResultSizeBytes
        tblDataBaseInfoText(5).Text = CountOfSessions.ToString & " (" & Math.Round(CountOfResults / 1024 / 1024, 2).ToString & GlobalVariables.arrLang("frmStatus_050") & ")"
        If (TotalNumberOfBytes) * 0.1 < CountOfResults Then
            tblDataBaseInfoText(5).BackColor = Color.Red
        End If
    End Sub
    ''' <summary>
    ''' Row 0 names the analyzer type of Modules(0), and rows 1 and 2 show its serial number and
    ''' production date. The same loop enables a module button for each present module.
    ''' </summary>
    Private Sub FillAnalyzerInfo()
        ' With no module 0 the rows show placeholders. If module 0 exists but lacks Name, Firmware
        ' or SerialNo, the loop skips it and the rows keep their earlier text.
        If GlobalVariables.Modules(0) Is Nothing Then
            tblAnalyzerInfoText(1).Text = "---"
            tblAnalyzerInfoText(2).Text = "---"
            tblAnalyzerInfoText(0).Text = GlobalVariables.arrLang("frmStatus_051")
        End If
        Try
            Dim i As Byte
            ' Module index i also indexes tblModules, which holds 12 buttons.
            For i = 0 To GlobalVariables.Modules.Length - 1


                ' A module counts as present only if it and its Name, Firmware and SerialNo are
                ' all set. A present module's button is enabled and shows "Name Firmware" on the
                ' first line and the serial number on the second.
                If Not GlobalVariables.Modules(i) Is Nothing AndAlso Not GlobalVariables.Modules(i).Name Is Nothing AndAlso Not GlobalVariables.Modules(i).Firmware Is Nothing AndAlso Not GlobalVariables.Modules(i).SerialNo Is Nothing Then
                    If i = 0 Then
                        'Update info for frmStatus
                        If GlobalVariables.Modules(i).Type = Constans.Module_Type.CPU_IR Then
                            ' The CPU_IR type shows a fixed model string, the CPU type shows
                            ' frmStatus_049, and any other type shows frmStatus_052.
                            tblAnalyzerInfoText(0).Text = "Photon III"
                        ElseIf GlobalVariables.Modules(i).Type = Constans.Module_Type.CPU Then
                            tblAnalyzerInfoText(0).Text = GlobalVariables.arrLang("frmStatus_049")

                        Else
                            tblAnalyzerInfoText(0).Text = GlobalVariables.arrLang("frmStatus_052")
                        End If

                        tblAnalyzerInfoText(1).Text = GlobalVariables.Modules(0).SerialNo
                        ' The production date is shown in the yyyy-MM-dd format, for example
                        ' 2015-03-09.
                        tblAnalyzerInfoText(2).Text = GlobalVariables.Modules(0).ProductionDate.ToString("yyyy-MM-dd")
                    End If
                    tblModules(i).Disabled = False
                    tblModules(i).Text = GlobalVariables.Modules(i).Name & " " & GlobalVariables.Modules(i).Firmware & vbNewLine & GlobalVariables.Modules(i).SerialNo.ToString
                Else
                    tblModules(i).Disabled = True
                    tblModules(i).Text = ""
                End If
            Next i

        Catch ex As Exception


        End Try


    End Sub

    ''' <summary>
    ''' Rows 0 and 1 show the current and previous version integers from the newest Upgrades record.
    ''' Row 2 shows the file version of the factory firmware, row 3 the physical memory, and row 4
    ''' hard-disk free and total space. Row 5 shows the same for the active USB drive, or a no-drive
    ''' text.
    ''' </summary>
    Private Sub FillGroupPC104Info()

        Dim tmpCollection As Collection
        Dim MemoryStatus As modWinAPI.MEMORYSTATUS
        Dim BIOScurr, BIOSprev As Integer


        ' Sorting by UP_ID DESC makes the single record returned the most recent upgrade.
        tmpCollection = clsDataBase.mGetRecord(clsDataBase.TableName.Upgrades, "*", "", "UP_ID DESC")

        If Not tmpCollection Is Nothing Then
            BIOScurr = tmpCollection.Item("UP_CURRENT")
            ' Splits the integer into four dot-separated parts. "/" is floating division and Int
            ' truncates, so 1234 becomes 1.2.3.4. Values above 9999 keep the extra digits in the
            ' first part, so 12345 becomes 12.3.4.5.
            tblPC104InfoText(0).Text = Int(BIOScurr / 1000) & "." & Int((BIOScurr Mod 1000) / 100) & "." & Int((BIOScurr Mod 100) / 10) & "." & Int((BIOScurr Mod 10))
            BIOSprev = tmpCollection.Item("UP_PREVIOUS")
            tblPC104InfoText(1).Text = Int(BIOSprev / 1000) & "." & Int((BIOSprev Mod 1000) / 100) & "." & Int((BIOSprev Mod 100) / 10) & "." & Int((BIOSprev Mod 10))
        Else
            tblPC104InfoText(0).Text = "---"
            tblPC104InfoText(1).Text = "---"
        End If

        ' If the file is missing or getVersion returns False, row 2 keeps whatever it showed
        ' before. The four parts are read from clsFileVersion after a successful getVersion call.
        If System.IO.File.Exists(Constans.strFactoryFirmware_Path) Then
            If clsFileVersion.getVersion(Constans.strFactoryFirmware_Path) Then
                tblPC104InfoText(2).Text = clsFileVersion.MajorVersion & "." & clsFileVersion.MinorVersion & "." & clsFileVersion.BuildNumber & "." & clsFileVersion.RevisionNumber
            End If
        End If

        tmpCollection = Nothing

        MemoryStatus = New modWinAPI.MEMORYSTATUS()
        modWinAPI.GlobalMemoryStatus(MemoryStatus)
        ' Total physical memory in MB with one decimal; for example, 536870912 bytes show as 512.
        tblPC104InfoText(3).Text = (Math.Round((MemoryStatus.dwTotalPhys / 1024 ^ 2), 1)).ToString & GlobalVariables.arrLang("frmStatus_050")
        MemoryStatus = New modWinAPI.MEMORYSTATUS()
        ' Refreshes the shared disk counts, which FillDataBaseInfo also uses later as its
        ' threshold base. The row turns red when free space is below a quarter of the total, for
        ' example under 250000000 of 1000000000 bytes.
        success = modWinAPI.GetDiskFreeSpaceEx(Constans.strHardDisk, FreeBytesAvailable, TotalNumberOfBytes, TotalNumberOfFreeBytes)
        tblPC104InfoText(4).Text = (Math.Round((FreeBytesAvailable / 1024 ^ 2), 1)).ToString & GlobalVariables.arrLang("frmStatus_050") & " " & GlobalVariables.arrLang("frmStatus_042") & (Math.Round((TotalNumberOfBytes / 1024 ^ 2), 1)).ToString & GlobalVariables.arrLang("frmStatus_050") & " " & GlobalVariables.arrLang("frmStatus_043")
        If (TotalNumberOfBytes) * 0.25 > FreeBytesAvailable Then
            tblPC104InfoText(4).BackColor = Color.Red
        End If
        ' On failure the text above was already built from the counts left by the previous call,
        ' and the error box is shown afterwards.
        If Not success Then

            modMain.MyMsgBox(cDecisionIco.EXCLAMATION, GlobalVariables.arrLang("mDecision_016"), "Disk Error")
        End If
        ' The USB drive is queried only when GlobalVariables.bolPenDrive is True. Otherwise
        ' success2 is forced to False, so row 5 shows the frmStatus_044 text.
        If GlobalVariables.bolPenDrive = True Then
            success2 = modWinAPI.GetDiskFreeSpaceEx(GlobalVariables.strActiveUSB, FreeBytesAvailablePen, TotalNumberOfBytesPen, TotalNumberOfFreeBytesPen)
        Else
            success2 = False
        End If

        If Not success2 Then
            tblPC104InfoText(5).Text = GlobalVariables.arrLang("frmStatus_044")
        Else
            tblPC104InfoText(5).Text = (Math.Round((FreeBytesAvailablePen / 1024 ^ 2), 1)).ToString & GlobalVariables.arrLang("frmStatus_050") & " " & GlobalVariables.arrLang("frmStatus_042") & (Math.Round((TotalNumberOfBytesPen / 1024 ^ 2), 1)).ToString & GlobalVariables.arrLang("frmStatus_050") & " " & GlobalVariables.arrLang("frmStatus_043")
        End If

    End Sub

    ''' <summary>
    ''' Fills six rows: row 0 is the active user's full name, row 1 the active object's name, and
    ''' row 2 the work mode with its phase. Row 3 is the dryer status from frmMain, row 4 the
    ''' session state, and row 5 the probe type plus its temperature source.
    ''' </summary>
    Private Sub FillGroupProgInfo()

        Dim tmpCollection As Collection

        tmpCollection = clsDataBase.mGetRecord(clsDataBase.TableName.Person, "P_FIRST_NAME, P_LAST_NAME", "P_ID = " & GlobalVariables.ActiveUserID.ToString, "")
        tblProgInfoText(0).Text = tmpCollection.Item("P_FIRST_NAME") & " " & tmpCollection.Item("P_LAST_NAME")
        tmpCollection = Nothing
        ' An ActiveObjectID of -1 means no object is selected, and the row shows "---" without a
        ' database query.
        If Not (GlobalVariables.ActiveObjectID = -1) Then

            tmpCollection = clsDataBase.mGetRecord(clsDataBase.TableName.Object_tab, "O_NAME", "O_ID = " & GlobalVariables.ActiveObjectID.ToString, "")
            tblProgInfoText(1).Text = tmpCollection.Item("O_NAME")
            tmpCollection = Nothing
        Else

            tblProgInfoText(1).Text = "---"
        End If


        ' Row 2 is built as "mode/phase". In XL mode during WaitForStart, for example, it is the
        ' frmStatus_018 text, then "/", then the frmStatus_023 text. The nPoint, TimeTable and
        ' Cyclic modes add no phase, so they end with "/". A mode not listed leaves the previous
        ' text.
        Select Case GlobalVariables.WorkMode
            Case Constans.Work_Mode.Continous

                tblProgInfoText(2).Text = GlobalVariables.arrLang("frmStatus_015") & "/"
                Select Case GlobalVariables.ContinousPhase
                    Case Constans.Continous.Measurements
                        tblProgInfoText(2).Text &= GlobalVariables.arrLang("frmStatus_022")
                    Case Constans.Continous.Warming
                        tblProgInfoText(2).Text &= GlobalVariables.arrLang("frmStatus_024")
                    Case Constans.Continous.Zeroing
                        tblProgInfoText(2).Text &= GlobalVariables.arrLang("frmStatus_021")
                End Select
            Case Constans.Work_Mode.Cyclic 'Not used anymore, changed to DelayedCyclic
                tblProgInfoText(2).Text = GlobalVariables.arrLang("frmStatus_016") & "/"

            Case Constans.Work_Mode.DelayedCyclic
                tblProgInfoText(2).Text = GlobalVariables.arrLang("frmStatus_016") & "/"
                Select Case GlobalVariables.DelayedCyclicPhase
                    Case Constans.DelayedCyclic.BeforeStandby, Constans.DelayedCyclic.Standby
                        tblProgInfoText(2).Text &= GlobalVariables.arrLang("frmStatus_025")
                    Case Constans.DelayedCyclic.Measurements
                        tblProgInfoText(2).Text &= GlobalVariables.arrLang("frmStatus_022")
                    Case Constans.DelayedCyclic.Zeroing
                        tblProgInfoText(2).Text &= GlobalVariables.arrLang("frmStatus_021")
                End Select

            Case Constans.Work_Mode.nPoint
                tblProgInfoText(2).Text = GlobalVariables.arrLang("frmStatus_020") & "/"

            Case Constans.Work_Mode.TimeTable
                tblProgInfoText(2).Text = GlobalVariables.arrLang("frmStatus_017") & "/"

            Case Constans.Work_Mode.XL
                tblProgInfoText(2).Text = GlobalVariables.arrLang("frmStatus_018") & "/"
                Select Case GlobalVariables.XLPhase
                    Case Constans.XLMeasurement.Zeroing
                        tblProgInfoText(2).Text &= GlobalVariables.arrLang("frmStatus_021")
                    Case Constans.XLMeasurement.XLMeasurement
                        tblProgInfoText(2).Text &= GlobalVariables.arrLang("frmStatus_022")
                    Case Constans.XLMeasurement.WaitForStart
                        tblProgInfoText(2).Text &= GlobalVariables.arrLang("frmStatus_023")
                    Case Constans.XLMeasurement.WaitForEnd
                        tblProgInfoText(2).Text &= GlobalVariables.arrLang("frmStatus_026")
                End Select
            Case Constans.Work_Mode._3XL
                tblProgInfoText(2).Text = GlobalVariables.arrLang("frmStatus_019") & "/"
                Select Case GlobalVariables._3XLPhase
                    Case Constans._3XLMeasurement.Defining, Constans._3XLMeasurement.WaitForStart
                        tblProgInfoText(2).Text &= GlobalVariables.arrLang("frmStatus_023")
                    Case Constans._3XLMeasurement.Measurement
                        tblProgInfoText(2).Text &= GlobalVariables.arrLang("frmStatus_022")
                    Case Constans._3XLMeasurement.Zeroing
                        tblProgInfoText(2).Text &= GlobalVariables.arrLang("frmStatus_021")
                    Case Constans._3XLMeasurement.WaitForEnd
                        tblProgInfoText(2).Text &= GlobalVariables.arrLang("frmStatus_026")
                End Select

            Case Constans.Work_Mode.Emergency
                ' Emergency shows a single menu string with no "/" separator.
                tblProgInfoText(2).Text = GlobalVariables.arrLang("mMenuStr_142")

        End Select


        tblProgInfoText(3).Text = frmMain.GetDryerStatus()

        ' Comparing with Nothing in VB tests against the default value of session_1ID's type. Any
        ' other value selects frmStatus_013, and the default selects frmStatus_014.
        If GlobalVariables.session_1ID <> Nothing Then
            tblProgInfoText(4).Text = GlobalVariables.arrLang("frmStatus_013")
        Else
            tblProgInfoText(4).Text = GlobalVariables.arrLang("frmStatus_014")
        End If

        ' Row 5 first gets the probe type. The next Select then appends the bracketed source, so a
        ' probe value not listed here appends the bracket to the earlier text.
        Select Case GlobalVariables.AnalyserProbeType
            Case Constans.Analyser_Probe_Type.E__NiCr_Ni
                tblProgInfoText(5).Text = GlobalVariables.arrLang("mMenuStr_090")
            Case Constans.Analyser_Probe_Type.J__Fe_CuNi
                tblProgInfoText(5).Text = GlobalVariables.arrLang("mMenuStr_092")
            Case Constans.Analyser_Probe_Type.K__Ni_CrNi
                tblProgInfoText(5).Text = GlobalVariables.arrLang("mMenuStr_089")
            Case Constans.Analyser_Probe_Type.S__PtRh_Pt
                tblProgInfoText(5).Text = GlobalVariables.arrLang("mMenuStr_091")
            Case Constans.Analyser_Probe_Type.none
                tblProgInfoText(5).Text = "---"
        End Select

        ' The two "First" modes depend on a measure block being present. AnalyserFirst shows the
        ' frmStatus_053 label while pMeasureBlocks(30) is set and falls back to frmStatus_054.
        ' DryerFirst shows frmStatus_054 while pMeasureBlocks(31) is set and falls back to
        ' frmStatus_053.
        Select Case GlobalVariables.MainTgasSens
            Case Constans.Main_Temp_Sens.Analyser 'Local Analyser TGAS
                tblProgInfoText(5).Text &= " [" & GlobalVariables.arrLang("frmStatus_053") & "]"
            Case Constans.Main_Temp_Sens.AnalyserFirst 'Local Analyser TGAS FIRST
                If Not GlobalVariables.pMeasureBlocks(30) Is Nothing Then
                    tblProgInfoText(5).Text &= " [" & GlobalVariables.arrLang("frmStatus_053") & "]"
                Else
                    tblProgInfoText(5).Text &= " [" & GlobalVariables.arrLang("frmStatus_054") & "]"
                End If
            Case Constans.Main_Temp_Sens.Dryer 'Local Dryer Tact
                tblProgInfoText(5).Text &= " [" & GlobalVariables.arrLang("frmStatus_054") & "]"
            Case Constans.Main_Temp_Sens.DryerFirst 'Local Dryer Tact FIRST
                If Not GlobalVariables.pMeasureBlocks(31) Is Nothing Then
                    tblProgInfoText(5).Text &= " [" & GlobalVariables.arrLang("frmStatus_054") & "]"
                Else
                    tblProgInfoText(5).Text &= " [" & GlobalVariables.arrLang("frmStatus_053") & "]"
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Only one hint thread runs at a time. Aborting the old one stops it during its sleep, so its
    ''' later clearing Invoke cannot wipe the new hint. strHint is set before the new thread starts,
    ''' and the thread reads it there.
    ''' </summary>
    Private Sub showHint(ByVal hint As String)
        strHint = hint
        If Not hintTh Is Nothing Then hintTh.Abort()
        hintTh = New Thread(AddressOf hintTick)
        hintTh.Start()
    End Sub

    ''' <summary>
    ''' Runs on the UI thread through Invoke from hintTick, because lblInfo must be changed on the
    ''' thread that created it.
    ''' </summary>
    Private Sub setHint(ByVal hint As String)
        lblInfo.Text = hint
    End Sub

    ''' <summary>
    ''' Shows strHint, waits, then clears the bar. Cntr starts at 1 and the loop runs until it
    ''' reaches 16, so there are 15 sleeps of 250 ms, about 3.75 seconds in total.
    ''' </summary>
    Private Sub hintTick()
        Dim Cntr As Integer = 1
        Dim d As New GlobalVariables.Dlg_StrArg(AddressOf setHint)
        Try
            Me.Invoke(d, strHint)

            Do
                Cntr = Cntr + 1
                Thread.Sleep(250)
            Loop While Cntr < 16
            Me.Invoke(d, "") 'this invalidates Me
            ' Clears hintTh only if it still refers to this thread, so a newer thread that
            ' showHint has already stored is not lost.
            Interlocked.CompareExchange(hintTh, Nothing, Thread.CurrentThread)
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Hides the base parameterless ShowDialog. It sets this screen's status-bar caption and
    ''' TopMost before the modal display begins.
    ''' </summary>
    Overloads Sub ShowDialog()
        GlobalVariables.StatusBar.Text = GlobalVariables.arrLang("frmStatus_001")
        Me.TopMost = True
        MyBase.ShowDialog()
    End Sub
    ''' <summary>
    ''' Records this screen's identifier in GlobalVariables.strScreenName each time the form gains
    ''' focus, including after a module dialog closes.
    ''' </summary>
    Private Sub frmStatus_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.GotFocus
        GlobalVariables.strScreenName = "scr_Status"
    End Sub
    ''' <summary>
    ''' Print Screen saves a snapshot with the "pendrive" target. Only this key is handled, and
    ''' KeyPreview makes sure it arrives here before the focused control gets it.
    ''' </summary>
    Private Sub frmStatus_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyCode
            Case Keys.PrintScreen
                modMain.SnapShot("pendrive", Nothing)
        End Select
    End Sub

End Class
