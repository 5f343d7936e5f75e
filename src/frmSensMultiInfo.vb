' Shows a diagnostic panel for one sensor module: its serial number, the kind of default
' calibration, the checksum state, flash backup files that can be restored, and per-channel
' settings and live readings for channels 0 to 12. Callers open it through the ShowDialog
' overload, which runs FillForm so that module data is read over GlobalVariables.pCom before the
' dialog appears. FillForm stores the module number that every later read uses and fills the
' static fields. It then calls FillResult for the channel configuration and FillResultsOnly for
' the live values and checksum, and starts TimerRead, whose ticks repeat FillResultsOnly every
' 1500 ms. The arrow buttons change iChannel and redo both fills with the timer paused, and
' closing the form stops the timer.
Imports System.IO.Ports
Imports System.IO

Public Class frmSensMultiInfo
    Private lblCheckSum As clsLabel2
    Private lblCheckSumTxt As clsLabel2
    Private lblDefCalib As clsLabel2
    Private lblDefCalibTxt As clsLabel2
    ''' <summary>
    ''' Two restore buttons. Their Index values 0 and 1 select the matching entry of
    ''' arrFlashFilePath when one is clicked.
    ''' </summary>
    Private arrBackupFiles(1) As clsButton
    Private SaveOnPen As clsButton
    Private MemBackups As clsLabel2

    Private lblSerial As clsLabel2
    Private lblSerialTxt As clsLabel2
    Private lblResult As clsLabel2
    Private lblResultTxt As clsLabel2
    ''' <summary>
    ''' Seven result rows. Each is a caption label holding a right-aligned value label from
    ''' lblResultsValTxt at the same index.
    ''' </summary>
    Private lblResultsVal() As clsLabel2
    Private lblResultsValTxt() As clsLabel2
    Private btnArrowRight As clsButton
    Private btnArrowLeft As clsButton
    Private lblChannelName As clsLabel2

    Private Font1 As New System.Drawing.Font("Arial", 17, FontStyle.Regular)
    Private Font2 As New System.Drawing.Font("Arial", 16, FontStyle.Regular)
    Private Font3 As New System.Drawing.Font("Arial", 14, FontStyle.Regular)

    Private clrInfoTlo As Color = Color.FromArgb(228, 238, 240)
    Private clrInfoTloEdit As Color = Color.FromArgb(214, 220, 221)

    ''' <summary>
    ''' Backup file paths for the two restore buttons. FillForm sets an entry only when that file
    ''' exists and disables the button at that index otherwise.
    ''' </summary>
    Private arrFlashFilePath(1) As String

    Private Belka_300x40 As Bitmap
    Private Belka_620x40 As Bitmap
    Private belka_290x30 As Bitmap

    ''' <summary>
    ''' InitializeComponent must run before CreateForm, because CreateForm adds its runtime controls
    ''' onto the designed form.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        CreateForm()

        GlobalVariables.StatusBar.Text = arrLang("frmIRinfo_022")
    End Sub

    ''' <summary>
    ''' Builds every control in code at fixed pixel positions: a 640-pixel navigation bar at y 380,
    ''' the information column at x 10 and the result panel at x 330. Texts are left as placeholders
    ''' here, and FillForm sets the real ones.
    ''' </summary>
    Private Sub CreateForm()

        ' TimerRead stays disabled after creation until FillForm sets its interval and enables it.
        TimerRead = New Timer()

        ' KeyPreview lets frmSensMultiInfo_KeyDown receive the Snapshot key even when a child
        ' control has focus.
        Me.KeyPreview = True

        Me.Location = New Drawing.Point(0, 50)

        Me.BackColor = Color.FromArgb(140, 174, 198)

        Me.ResumeLayout(False)

        ' The bottom bar buttons are 50 by 50 and sit side by side at y 380: close at x 0, log at
        ' 390, help at 440, snapshot at 490, scroll down at 540 and scroll up at 590.
        Dim btnClose As New mGraphicButton
        btnClose.Name = "btnClose"
        btnClose.Text = ""

        btnClose.Location = New Point(0, 380)
        btnClose.Size = New Size(50, 50)

        btnClose.PlacementType = PlacementType.ONLY_ICO

        btnClose.IcoFilePath = "btn_46x46_cancel"

        Me.Controls.Add(btnClose)
        AddHandler btnClose.Click, AddressOf FormClose

        Dim btnShowLog As New mGraphicButton
        btnShowLog.Name = "btnShowLog"
        btnShowLog.Text = ""

        btnShowLog.Location = New Point(390, 380)
        btnShowLog.Size = New Size(50, 50)

        btnShowLog.PlacementType = PlacementType.ONLY_ICO

        btnShowLog.IcoFilePath = "btn_46x46_eye"
        btnShowLog.GreyedIcoFilePath = "btn_46x46_eye_off"

        btnShowLog.Enabled = True

        Me.Controls.Add(btnShowLog)
        AddHandler btnShowLog.Click, AddressOf ShowLog

        Dim btnScrollUp As New mGraphicButton
        btnScrollUp.Name = "btnScrollUp"
        btnScrollUp.Text = ""

        btnScrollUp.Location = New Point(590, 380)
        btnScrollUp.Size = New Size(50, 50)

        btnScrollUp.PlacementType = PlacementType.ONLY_ICO

        btnScrollUp.IcoFilePath = "ico_46x46_up"
        btnScrollUp.GreyedIcoFilePath = "ico_46x46_up_OFF"

        ' Both scroll buttons start disabled, so they show their greyed icons.
        btnScrollUp.Enabled = False

        Me.Controls.Add(btnScrollUp)

        Dim btnScrollDown As New mGraphicButton
        btnScrollDown.Name = "btnScrollDown"
        btnScrollDown.Text = ""

        btnScrollDown.Location = New Point(540, 380)
        btnScrollDown.Size = New Size(50, 50)

        btnScrollDown.PlacementType = PlacementType.ONLY_ICO

        btnScrollDown.IcoFilePath = "ico_46x46_down"
        btnScrollDown.GreyedIcoFilePath = "ico_46x46_down_OFF"

        btnScrollDown.Enabled = False

        Me.Controls.Add(btnScrollDown)


        Dim btnSnapShot As New mGraphicButton
        btnSnapShot.Name = "btnSnapShot"
        btnSnapShot.Text = ""

        btnSnapShot.Location = New Point(490, 380)
        btnSnapShot.Size = New Size(50, 50)

        btnSnapShot.PlacementType = PlacementType.ONLY_ICO

        btnSnapShot.IcoFilePath = "ico_46x46_snapshot"

        Me.Controls.Add(btnSnapShot)
        AddHandler btnSnapShot.Click, AddressOf SnapShotMe

        Dim btnHelpShow As New mGraphicButton
        btnHelpShow.Name = "btnHelpShow"
        btnHelpShow.Text = ""

        btnHelpShow.Location = New Point(440, 380)
        btnHelpShow.Size = New Size(50, 50)

        btnHelpShow.PlacementType = PlacementType.ONLY_ICO

        btnHelpShow.IcoFilePath = "ico_46x46_help"

        AddHandler btnHelpShow.Click, AddressOf ShowScreenHelp

        Me.Controls.Add(btnHelpShow)

        ' The bar label is added after the buttons, so it lies behind them in the WinForms
        ' z-order. Its left margin of 53 keeps its text clear of the 50-pixel close button.
        Dim lblInfo As New clsLabel2()
        lblInfo.Name = "lblInfo"
        lblInfo.Text = ""
        lblInfo.Font = FontFromLogFont(GlobalVariables.Font_12px_bold)
        lblInfo.TextAlign = clsLabel2.TextAlignType.TopLeft
        lblInfo.TextMarginLeft = 53
        lblInfo.Size = New Size(640, 50)
        lblInfo.Location = New Point(0, 380)
        lblInfo.BackgroundImg = clsResources.getBitmap("bg_naviBar_1_5")
        lblInfo.BringToFront()

        Me.Controls.Add(lblInfo)

        ' One bitmap serves as the shared background of the three 300x40 field labels.
        Belka_300x40 = clsResources.getBitmap("frmIRInfo_field_300x40")

        lblSerial = New clsLabel2()
        lblSerial.Size = New Size(300, 40)
        lblSerial.Location = New Point(10, 8)
        lblSerial.Font = FontFromLogFont(GlobalVariables.Font_14px_bold)
        lblSerial.TextAlign = clsLabel2.TextAlignType.MiddleLeft
        lblSerial.TextMarginLeft = 4
        lblSerial.Name = "lblSerial"
        lblSerial.Text = "lblSerial"
        lblSerial.BackgroundImg = Belka_300x40
        Me.Controls.Add(lblSerial)

        ' The value label is nested in the field at x 187 with width 109, so it covers the right
        ' end of the 300-pixel field (187 + 109 = 296) while the caption stays at the left.
        lblSerialTxt = New clsLabel2()
        lblSerialTxt.Size = New Size(109, 30)
        lblSerialTxt.Location = New Point(187, 6)
        lblSerialTxt.Font = FontFromLogFont(GlobalVariables.Font_14px_bold)
        lblSerialTxt.TextMarginRight = 3
        lblSerialTxt.Name = "lblSerialTxt"
        lblSerialTxt.Text = ""
        lblSerialTxt.TextAlign = clsLabel2.TextAlignType.MiddleRight
        lblSerial.Controls.Add(lblSerialTxt)


        ' Field rows are 53 pixels apart: serial at y 8, default calibration at 61 and checksum at
        ' 114.
        lblCheckSum = New clsLabel2()
        lblCheckSum.Size = New Size(300, 40)
        lblCheckSum.Location = New Point(10, 114)
        lblCheckSum.Font = FontFromLogFont(GlobalVariables.Font_14px_bold)
        lblCheckSum.TextAlign = clsLabel2.TextAlignType.MiddleLeft
        lblCheckSum.TextMarginLeft = 4
        lblCheckSum.Name = "lblCheckSum"
        lblCheckSum.Text = "lblCheckSum"
        lblCheckSum.BackgroundImg = Belka_300x40
        Me.Controls.Add(lblCheckSum)

        lblCheckSumTxt = New clsLabel2()
        lblCheckSumTxt.Size = New Size(109, 30)
        lblCheckSumTxt.Location = New Point(187, 6)
        lblCheckSumTxt.Font = FontFromLogFont(GlobalVariables.Font_14px_bold)
        lblCheckSumTxt.TextMarginRight = 3
        lblCheckSumTxt.Name = "lblCheckSumTxt"
        lblCheckSumTxt.Text = ""
        lblCheckSumTxt.TextAlign = clsLabel2.TextAlignType.MiddleRight
        lblCheckSum.Controls.Add(lblCheckSumTxt)


        lblDefCalib = New clsLabel2()
        lblDefCalib.Size = New Size(300, 40)
        lblDefCalib.Location = New Point(10, 61)
        lblDefCalib.Font = FontFromLogFont(GlobalVariables.Font_14px_bold)
        lblDefCalib.TextAlign = clsLabel2.TextAlignType.MiddleLeft
        lblDefCalib.TextMarginLeft = 4
        lblDefCalib.Name = "lblDefCalib"
        lblDefCalib.Text = "lblDefCalib"
        lblDefCalib.BackgroundImg = Belka_300x40
        Me.Controls.Add(lblDefCalib)

        lblDefCalibTxt = New clsLabel2()
        lblDefCalibTxt.Size = New Size(109, 30)
        lblDefCalibTxt.Location = New Point(187, 6)
        lblDefCalibTxt.Font = FontFromLogFont(GlobalVariables.Font_14px_bold)
        lblDefCalibTxt.TextMarginRight = 3
        lblDefCalibTxt.Name = "lblDefCalibTxt"
        lblDefCalibTxt.Text = ""
        lblDefCalibTxt.TextAlign = clsLabel2.TextAlignType.MiddleRight
        lblDefCalib.Controls.Add(lblDefCalibTxt)

        ' This button writes the status log to the removable drive through SaveOnPen_Click.
        SaveOnPen = New clsButton
        SaveOnPen.Size = New Size(300, 80)
        SaveOnPen.Location = New Point(10, 273)
        SaveOnPen.Font = FontFromLogFont(GlobalVariables.Font_14px_bold)
        SaveOnPen.Enabled = True
        SaveOnPen.Disabled = False
        SaveOnPen.IMG_Normal = clsResources.getBitmap("btn_300x80_up")
        SaveOnPen.IMG_Active = clsResources.getBitmap("btn_300x80_down")
        SaveOnPen.IMG_Disabled = clsResources.getBitmap("btn_300x80_inactive")
        SaveOnPen.Text_Align = clsButton.TextAlignType.MiddleCenter
        SaveOnPen.Name = "SaveOnPen"
        AddHandler SaveOnPen.Click, AddressOf SaveOnPen_Click
        Me.Controls.Add(SaveOnPen)

        ' Box for the two backup restore buttons, which sit below the two-line caption that
        ' FillForm sets.
        MemBackups = New clsLabel2()
        MemBackups.Size = New Size(300, 94)
        MemBackups.Location = New Point(10, 167)
        MemBackups.Font = FontFromLogFont(GlobalVariables.Font_14px_bold)
        MemBackups.Enabled = True
        MemBackups.TextAlign = clsLabel2.TextAlignType.TopCenter
        MemBackups.TextMarginLeft = 4
        MemBackups.Name = "MemBackups"
        MemBackups.Text = ""
        MemBackups.BackgroundImg = clsResources.getBitmap("field_300x94")
        Me.Controls.Add(MemBackups)

        ' ReDim with bound 1 gives indexes 0 and 1, so the loop builds two buttons inside
        ' MemBackups, at x 40 and x 170.
        ReDim arrBackupFiles(1)

        For x As Integer = 0 To arrBackupFiles.Length - 1
            arrBackupFiles(x) = New clsButton
            arrBackupFiles(x).Index = x
            arrBackupFiles(x).Size = New Size(90, 30)
            arrBackupFiles(x).Location = New Point(40 + (130 * x), 54)
            arrBackupFiles(x).Font = FontFromLogFont(GlobalVariables.Font_12px_bold)
            arrBackupFiles(x).Enabled = True
            arrBackupFiles(x).Disabled = False
            arrBackupFiles(x).IMG_Normal = clsResources.getBitmap("btn_90x30_up")
            arrBackupFiles(x).IMG_Disabled = clsResources.getBitmap("btn_90x30_inactive")
            arrBackupFiles(x).IMG_Active = clsResources.getBitmap("btn_90x30_down")
            arrBackupFiles(x).Text_Align = clsButton.TextAlignType.MiddleCenter
            arrBackupFiles(x).Name = "arrBackupFiles" & (x + 1).ToString
            AddHandler arrBackupFiles(x).Click, AddressOf arrBackupFiles_Click
            MemBackups.Controls.Add(arrBackupFiles(x))
        Next

        ' Result panel on the right. The arrows at x 5 and x 250 flank the channel name label, and
        ' the seven rows start below them.
        lblResult = New clsLabel2()
        lblResult.Size = New Size(300, 343)
        lblResult.Location = New Point(330, 8)
        lblResult.Font = FontFromLogFont(GlobalVariables.Font_14px_bold)
        lblResult.TextAlign = clsLabel2.TextAlignType.TopCenter
        lblResult.TextMarginLeft = 4
        lblResult.Name = "lblResult"
        lblResult.Text = "lblResult"
        lblResult.BackgroundImg = clsResources.getBitmap("frmSensMultiInfo_field_300x343")

        Me.Controls.Add(lblResult)

        btnArrowRight = New clsButton
        btnArrowRight.Size = New Size(46, 46)
        btnArrowRight.Location = New Point(250, 40)
        btnArrowRight.Font = FontFromLogFont(GlobalVariables.Font_14px_bold)
        btnArrowRight.Enabled = True
        btnArrowRight.Disabled = False
        btnArrowRight.IMG_Normal = clsResources.getBitmap("btn_46x46_arrowRight_up")
        btnArrowRight.IMG_Active = clsResources.getBitmap("btn_46x46_arrowRight_down")
        btnArrowRight.IMG_Disabled = clsResources.getBitmap("btn_46x46_arrowRight_disabled")
        btnArrowRight.Text_Align = clsButton.TextAlignType.MiddleCenter
        btnArrowRight.Name = "btnArrowRight"
        AddHandler btnArrowRight.Click, AddressOf btnArrowRight_Click
        lblResult.Controls.Add(btnArrowRight)

        btnArrowLeft = New clsButton
        btnArrowLeft.Size = New Size(46, 46)
        btnArrowLeft.Location = New Point(5, 40)
        btnArrowLeft.Font = FontFromLogFont(GlobalVariables.Font_14px_bold)
        btnArrowLeft.Enabled = True
        btnArrowLeft.Disabled = False
        btnArrowLeft.IMG_Normal = clsResources.getBitmap("btn_46x46_arrowLeft_up")
        btnArrowLeft.IMG_Active = clsResources.getBitmap("btn_46x46_arrowLeft_down")
        btnArrowLeft.IMG_Disabled = clsResources.getBitmap("btn_46x46_arrowLeft_disabled")
        btnArrowLeft.Text_Align = clsButton.TextAlignType.MiddleCenter
        btnArrowLeft.Name = "btnArrowLeft"
        AddHandler btnArrowLeft.Click, AddressOf btnArrowLeft_Click
        lblResult.Controls.Add(btnArrowLeft)

        lblChannelName = New clsLabel2()
        lblChannelName.Size = New Size(150, 46)
        lblChannelName.Location = New Point(75, 40)
        lblChannelName.Font = FontFromLogFont(GlobalVariables.Font_14px_bold)
        lblChannelName.TextAlign = clsLabel2.TextAlignType.MiddleCenter
        lblChannelName.TextMarginLeft = 4
        lblChannelName.Name = "lblChannelName"
        lblChannelName.Text = "lblChannelName"
        lblChannelName.BackgroundImg = clsResources.getBitmap("frmSensMultiInfo_field_150x46")
        lblResult.Controls.Add(lblChannelName)

        ' Upper bound 6 gives seven rows. Row x sits at y 95 + 35x, so the last row starts at 305
        ' and ends at 335, inside the 343-pixel panel.
        ReDim lblResultsValTxt(6)
        ReDim lblResultsVal(6)

        belka_290x30 = clsResources.getBitmap("frmSensMultiInfo_field_290x30")

        For x As Integer = 0 To 6
            lblResultsVal(x) = New clsLabel2()
            lblResultsVal(x).Size = New Size(290, 30)
            lblResultsVal(x).Location = New Point(5, 95 + (x * 35))
            lblResultsVal(x).Font = FontFromLogFont(GlobalVariables.Font_14px_bold)
            lblResultsVal(x).TextMarginLeft = 4
            lblResultsVal(x).Name = "lblResultsVal" & x.ToString
            lblResultsVal(x).Text = "lblResultsVal" & x.ToString
            lblResultsVal(x).TextAlign = clsLabel2.TextAlignType.MiddleLeft
            lblResultsVal(x).BackgroundImg = belka_290x30

            lblResult.Controls.Add(lblResultsVal(x))

            ' Right-hand value label of each row, filled by FillResult and FillResultsOnly.
            lblResultsValTxt(x) = New clsLabel2()
            lblResultsValTxt(x).Size = New Size(106, 24)
            lblResultsValTxt(x).Location = New Point(177, 3)
            lblResultsValTxt(x).Font = FontFromLogFont(GlobalVariables.Font_14px_bold)

            lblResultsValTxt(x).TextMarginRight = 3
            lblResultsValTxt(x).Name = "lblResultsValTxt" & x.ToString
            lblResultsValTxt(x).Text = ""
            lblResultsValTxt(x).TextAlign = clsLabel2.TextAlignType.MiddleRight

            lblResultsVal(x).Controls.Add(lblResultsValTxt(x))
        Next

    End Sub


    '------------------------------------------------------------------------------------------------------
    '------------------------------------------------------------------------------------------------------
    Private iModuleNumber As Integer
    '------------------------------------------------------------------------------------------------------

    Private iChannel As Integer

    '------------------------------------------------------------------------------------------------------

    Private Sub TimerRead_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimerRead.Tick
        ' Each tick refreshes only the live values and the checksum. The configuration rows keep
        ' whatever FillResult last wrote.
        Me.FillResultsOnly()
    End Sub

    ''' <summary>
    ''' Steps back one channel and wraps from 0 to 12, so 13 channels can be reached. Turning the
    ''' timer off and on again restarts its interval count, so the next tick comes a full 1500 ms
    ''' after this refresh.
    ''' </summary>
    Private Sub btnArrowLeft_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        iChannel -= 1
        If iChannel < 0 Then iChannel = 12
        Me.TimerRead.Enabled = False

        ' FillResult must run first. It sets the channel name and configuration rows and, for an
        ' empty slot, resets every value to ---.
        Me.FillResult()
        Me.FillResultsOnly()
        Me.TimerRead.Enabled = True
    End Sub

    ''' <summary>
    ''' Steps forward with wraparound: from 12 the value becomes 13, which exceeds 12 and is set to
    ''' 0.
    ''' </summary>
    Private Sub btnArrowRight_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        iChannel += 1
        If iChannel > 12 Then iChannel = 0
        Me.TimerRead.Enabled = False

        Me.FillResult()
        Me.FillResultsOnly()

        Me.TimerRead.Enabled = True
    End Sub

    ''' <summary>
    ''' The sender's Index picks the path that FillForm stored for that button. The restore uses
    ''' iModuleNumber, and periodic reads are paused around the call.
    ''' </summary>
    Private Sub arrBackupFiles_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim strPath As String = Me.arrFlashFilePath(DirectCast(sender, clsButton).Index)
        Me.TimerRead.Enabled = False
        clsCRC16.RestoreModuleMemory_new(iModuleNumber, strPath)
        Me.TimerRead.Enabled = True
    End Sub

    ''' <summary>
    ''' Exceptions from creating the log are caught and only written to debug output. The short beep
    ''' therefore sounds only when creating the log raised no exception.
    ''' </summary>
    Private Sub SaveOnPen_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            modMain.CreateStatusLogOnPen()

            modMain.BeepShort()
        Catch ex As Exception
            System.Diagnostics.Debug.WriteLine("frmSensMultiInfo.SaveOnPen err: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Clears the status bar text set in the constructor and stops the timer before closing, so no
    ''' further tick reads the module.
    ''' </summary>
    Public Sub FormClose(ByVal sender As Object, ByVal e As System.EventArgs)

        GlobalVariables.StatusBar.Text = ""

        Me.TimerRead.Enabled = False
        Me.Close()
    End Sub
    ''' <summary>
    ''' Saves a screen snapshot with target "device". The Snapshot key saves with "pendrive"
    ''' instead.
    ''' </summary>
    Private Sub SnapShotMe(ByVal sender As Object, ByVal e As System.EventArgs)
        modMain.SnapShot("device", Nothing)
    End Sub

    ''' <summary>
    ''' Loads everything for module iModulNo. ShowDialog calls it before the form is shown.
    ''' </summary>
    Private Sub FillForm(ByVal iModulNo As Integer)
        Dim arrTemp() As Byte
        Dim iMemAddr As Integer = 0

        ' Stored first because FillResult, FillResultsOnly and the restore buttons all read
        ' iModuleNumber.
        Me.iModuleNumber = iModulNo

        Me.lblSerial.Text = arrLang("frmIRinfo_010")
        Me.lblCheckSum.Text = arrLang("frmIRinfo_014")
        Me.lblDefCalib.Text = arrLang("frmIRinfo_004")
        Me.SaveOnPen.Text = arrLang("frmIRinfo_001")

        MemBackups.Text = arrLang("frmIRinfo_002") & vbNewLine & arrLang("frmIRinfo_003")

        Me.lblResult.Text = arrLang("frmIRinfo_018")
        ' Captions for rows 1, 2 and 4 use the voltage unit name with a "u" prefix. Rows 0 and 3
        ' get the channel's own unit later, in FillResultsOnly and FillResult.
        Me.lblResultsVal(1).Text = arrLang("frmIRinfo_013") & "[u" & NazwaJednostki(mPhoton_S.Constans.UnitSS.V) & "]:"
        Me.lblResultsVal(2).Text = arrLang("frmIRinfo_024") & "[u" & NazwaJednostki(mPhoton_S.Constans.UnitSS.V) & "]:"
        Me.lblResultsVal(4).Text = arrLang("frmIRinfo_020") & "[u" & NazwaJednostki(mPhoton_S.Constans.UnitSS.V) & "]:"
        Me.lblResultsVal(5).Text = arrLang("frmIRinfo_011")
        Me.lblResultsVal(6).Text = arrLang("frmIRinfo_012")
        Me.lblResultsVal(0).Text = arrLang("frmIRinfo_018")


        ' Reads module EEPROM at address 5. If byte 3 equals &H55 the label shows Auto, otherwise
        ' if byte 7 equals &HAA it shows Factory, and otherwise None. When the read returns
        ' Nothing, the label keeps its previous text.
        arrTemp = GlobalVariables.pCom.ReadMemory_EE(iModulNo, 5, clsCom.Sensor_MemType.EEPROM, clsCom.TRANSMISSION_ROUTE.CS3_IR_CPU, True, Nothing)
        If arrTemp IsNot Nothing Then
            If arrTemp(3) = &H55 Then 'byl automatyczny:
                Me.lblDefCalibTxt.Text = ("Auto")
            ElseIf arrTemp(7) = &HAA Then 'byl fabryczny
                Me.lblDefCalibTxt.Text = "Factory"
            Else
                Me.lblDefCalibTxt.Text = "None"
            End If
        End If
        'DIG Serial
        lblSerialTxt.Text = GlobalVariables.Modules(iModulNo).SerialNo


        ' When CheckCRCsAviable is true, the two buttons offer the .bf and .br files. Otherwise
        ' only a single .bin file can be offered, on button 0, labelled with its last write date
        ' and time.
        If CheckCRCsAviable(iModulNo) = True Then
            ' Path pattern is strData_Flash_Path, then "flash_", serial, "_", name and the
            ' extension. For example, a module with serial 123 and name AB gives flash_123_AB.bf.
            Dim strPath As String = strData_Flash_Path & "flash_" & GlobalVariables.Modules(iModulNo).SerialNo & "_" & GlobalVariables.Modules(iModulNo).Name & ".bf"

            If System.IO.File.Exists(strPath) = True Then
                Me.arrBackupFiles(0).Enabled = True
                Me.arrBackupFiles(0).Disabled = False
                Me.arrBackupFiles(0).Text = "Factory" & vbCrLf & "flash bkp."
                Me.arrFlashFilePath(0) = strPath
            Else
                Me.arrBackupFiles(0).Enabled = False
                Me.arrBackupFiles(0).Disabled = True
                Me.arrBackupFiles(0).Text = "---"
            End If

            strPath = strData_Flash_Path & "flash_" & GlobalVariables.Modules(iModulNo).SerialNo & "_" & GlobalVariables.Modules(iModulNo).Name & ".br"

            If System.IO.File.Exists(strPath) = True Then
                Me.arrBackupFiles(1).Enabled = True
                Me.arrBackupFiles(1).Disabled = False
                Me.arrBackupFiles(1).Text = "Current" & vbCrLf & "flash bkp."
                Me.arrFlashFilePath(1) = strPath
            Else
                Me.arrBackupFiles(1).Enabled = False
                Me.arrBackupFiles(1).Disabled = True
                Me.arrBackupFiles(1).Text = "---"
            End If

        Else

            ' In the .bin case, button 1 is disabled whether or not the file exists.
            Dim strPath As String = strData_Flash_Path & "flash_" & GlobalVariables.Modules(iModulNo).SerialNo & "_" & GlobalVariables.Modules(iModulNo).Name & ".bin"

            If System.IO.File.Exists(strPath) = True Then
                Me.arrBackupFiles(0).Enabled = True
                Me.arrBackupFiles(0).Disabled = False
                Me.arrBackupFiles(0).Text = System.IO.File.GetLastWriteTime(strPath).ToString(GlobalVariables.strDateFormat) & vbCrLf & System.IO.File.GetLastWriteTime(strPath).ToString(GlobalVariables.strTimeFormat)
                Me.arrFlashFilePath(0) = strPath
                Me.arrBackupFiles(1).Enabled = False
                Me.arrBackupFiles(1).Disabled = True
                Me.arrBackupFiles(1).Text = "---"
            Else
                Me.arrBackupFiles(0).Enabled = False
                Me.arrBackupFiles(0).Disabled = True
                Me.arrBackupFiles(0).Text = "---"
                Me.arrBackupFiles(1).Enabled = False
                Me.arrBackupFiles(1).Disabled = True
                Me.arrBackupFiles(1).Text = "---"
            End If
        End If

        ' Each opening starts at channel 0. FillResult goes before FillResultsOnly, which does not
        ' set the channel name, and then the timer repeats FillResultsOnly every 1500 ms.
        Me.iChannel = 0
        Me.FillResult()
        Me.FillResultsOnly()
        Me.TimerRead.Interval = 1500
        Me.TimerRead.Enabled = True

    End Sub

    ''' <summary>
    ''' Reads the 16-byte configuration block of the current channel at EEPROM address 256 + 16 ×
    ''' iChannel, so channel 3 starts at 304. It fills the channel name, the values of rows 2 to 5
    ''' and the caption of row 3.
    ''' </summary>
    Private Sub FillResult()

        Dim arrTemp() As Byte
        Dim FLOAT_LOGGER As Integer
        Dim uUnit As Unit

        'more info
        arrTemp = GlobalVariables.pCom.ReadMemory_EE(iModuleNumber, 256 + (iChannel * 16), clsCom.Sensor_MemType.EEPROM, clsCom.TRANSMISSION_ROUTE.CS3_IR_CPU, True, Nothing)
        If arrTemp IsNot Nothing Then
            ' A byte 3 of &H0 or &HFF marks the slot as empty and takes the Else branch. If the
            ' first read returns Nothing, neither branch runs and the texts of the previous
            ' channel remain.
            If arrTemp(3) <> &H0 And arrTemp(3) <> &HFF Then
                ' The unit and FLOAT_LOGGER must be taken now, before the following reads
                ' overwrite arrTemp. FLOAT_LOGGER is the power of ten that divides the 16-bit
                ' value below.
                uUnit = getUnit(arrTemp(5), Nothing)
                FLOAT_LOGGER = arrTemp(6)
                Me.lblChannelName.Text = "#" & iChannel.ToString() & " " & getBlockName(getBlockNo(arrTemp(3)))

                ' At block offset 9, bytes 3 to 5 form a little-endian 24-bit number minus 8388608
                ' (256*256*128), which gives a range of -8388608 to 8388607. For example, bytes 00
                ' 00 80 give 0 and bytes 01 00 80 give 1. The Integer reaches Text by implicit
                ' conversion.
                arrTemp = GlobalVariables.pCom.ReadMemory_EE(iModuleNumber, 256 + 9 + (iChannel * 16), clsCom.Sensor_MemType.EEPROM, clsCom.TRANSMISSION_ROUTE.CS3_IR_CPU, True, Nothing)
                If arrTemp IsNot Nothing Then
                    Me.lblResultsValTxt(2).Text = ((CInt(arrTemp(5)) * 256 * 256) + (CInt(arrTemp(4)) * 256) + CInt(arrTemp(3))) - (256 * 256 * 128)
                End If

                Me.lblResultsVal(3).Text = arrLang("frmIRinfo_019") & " [" & uUnit.Name & "]:"

                ' At offset 2, bytes 3 and 4 form a 16-bit value minus 32768, divided by
                ' 10^FLOAT_LOGGER. For example, bytes 16 and 129 give 16 + 33024 - 32768 = 272,
                ' shown as 27.2 when FLOAT_LOGGER is 1.
                arrTemp = GlobalVariables.pCom.ReadMemory_EE(iModuleNumber, 256 + 2 + (iChannel * 16), clsCom.Sensor_MemType.EEPROM, clsCom.TRANSMISSION_ROUTE.CS3_IR_CPU, True, Nothing)
                If arrTemp IsNot Nothing Then
                    Me.lblResultsValTxt(3).Text = ((CInt(arrTemp(3)) + (CLng(arrTemp(4)) * 256)) - (256 * 128)) / 10 ^ FLOAT_LOGGER
                End If

                ' Offset 5 uses the same 24-bit decoding as offset 9.
                arrTemp = GlobalVariables.pCom.ReadMemory_EE(iModuleNumber, 256 + 5 + (iChannel * 16), clsCom.Sensor_MemType.EEPROM, clsCom.TRANSMISSION_ROUTE.CS3_IR_CPU, True, Nothing)
                If arrTemp IsNot Nothing Then
                    Me.lblResultsValTxt(4).Text = ((CInt(arrTemp(5)) * 256 * 256) + (CInt(arrTemp(4)) * 256) + CInt(arrTemp(3))) - (256 * 256 * 128)
                End If

                ' At offset 12, byte 5 (low) and byte 6 (high) form a day count for
                ' Date.FromOADate. The count runs from 0 to 65535, and the result is shown as
                ' yyyy-MM-dd.
                arrTemp = GlobalVariables.pCom.ReadMemory_EE(iModuleNumber, 256 + 12 + (iChannel * 16), clsCom.Sensor_MemType.EEPROM, clsCom.TRANSMISSION_ROUTE.CS3_IR_CPU, True, Nothing)
                If arrTemp IsNot Nothing Then
                    Me.lblResultsValTxt(5).Text = Date.FromOADate((CInt(arrTemp(6)) << 8) Or arrTemp(5)).ToString("yyyy-MM-dd")
                End If

            Else
                ' For an empty slot, the captions of rows 0 and 3 get an empty unit and every
                ' value becomes ---. FillResultsOnly leaves these in place because it skips empty
                ' slots as well.
                Me.lblChannelName.Text = "#" & iChannel.ToString() + " " & arrLang("frmIRinfo_007")
                Me.lblResultsVal(0).Text = arrLang("frmIRinfo_018") & " []:"
                Me.lblResultsVal(3).Text = arrLang("frmIRinfo_019") & " []:"

                For x As Integer = 0 To 6
                    Me.lblResultsValTxt(x).Text = "---"
                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' Refreshes the live readings of the current channel and the module checksum state. It
    ''' re-reads the configuration block only to learn whether the slot is used, its unit and its
    ''' decimal count. It runs on every timer tick and after each channel change.
    ''' </summary>
    Public Sub FillResultsOnly()
        Dim arrTemp() As Byte
        Dim FLOAT_LOGGER As Integer
        Dim uUnit As Unit

        'more info
        arrTemp = GlobalVariables.pCom.ReadMemory_EE(iModuleNumber, 256 + (iChannel * 16), clsCom.Sensor_MemType.EEPROM, clsCom.TRANSMISSION_ROUTE.CS3_IR_CPU, True, Nothing)
        If arrTemp IsNot Nothing Then
            If arrTemp(3) <> &H0 And arrTemp(3) <> &HFF Then
                uUnit = getUnit(arrTemp(5), Nothing)
                FLOAT_LOGGER = arrTemp(6)

                ' The live reading in microvolts is decoded like the 24-bit EEPROM fields: bytes 3
                ' to 5, little-endian, minus 8388608.
                arrTemp = GlobalVariables.pCom.GetResult_uVDig(iModuleNumber, iChannel, True, Nothing)
                If arrTemp IsNot Nothing Then
                    Me.lblResultsValTxt(1).Text = ((CInt(arrTemp(5)) * 256 * 256) + (CInt(arrTemp(4)) * 256) + CInt(arrTemp(3))) - (256 * 256 * 128)
                End If

                ' The reading in the channel's unit is decoded like the 16-bit EEPROM field: (byte
                ' 3 + 256 × byte 4 − 32768) / 10^FLOAT_LOGGER.
                arrTemp = GlobalVariables.pCom.GetResult_Unit(iModuleNumber, iChannel, True, Nothing)
                If arrTemp IsNot Nothing Then
                    Me.lblResultsValTxt(0).Text = (((CInt(arrTemp(4)) * 256) + CInt(arrTemp(3))) - (256 * 128)) / 10 ^ FLOAT_LOGGER
                End If

                Me.lblResultsVal(0).Text = arrLang("frmIRinfo_018") & " [" & uUnit.Name & "]:"
            End If
        End If

        ' Checksum state is shown only when CheckCRCsAviable is true. A zero in status byte 7
        ' shows a green OK, and any other value shows a red message. If GetStatus returns Nothing,
        ' the label keeps its last text.
        If CheckCRCsAviable(iModuleNumber) = True Then
            arrTemp = GlobalVariables.pCom.GetStatus(iModuleNumber, True, Nothing)
            If arrTemp IsNot Nothing Then

                If arrTemp(7) = 0 Then
                    Me.lblCheckSumTxt.ForeColor = Color.Green
                    Me.lblCheckSumTxt.Text = "OK"
                Else
                    Me.lblCheckSumTxt.ForeColor = Color.Red
                    Me.lblCheckSumTxt.Text = arrLang("mDecision_016")
                End If
            End If
        Else
            ' ForeColor is not changed on this path, so it keeps its last colour.
            Me.lblCheckSumTxt.Text = arrLang("frmIRinfo_017")
        End If
    End Sub

    ''' <summary>
    ''' Callers must use this overload so that FillForm runs before the modal loop starts; the base
    ''' ShowDialog alone would show only the placeholder texts. Module 0 is used when no number is
    ''' passed.
    ''' </summary>
    Public Overloads Sub ShowDialog(Optional ByVal iModulNo As Integer = 0)
        FillForm(iModulNo)
        MyBase.ShowDialog()
    End Sub

    ''' <summary>
    ''' Opens StatusLog.txt from the active removable drive in pword.exe. When the file is missing,
    ''' it creates the log instead and does not open it.
    ''' </summary>
    Private Sub ShowLog(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim strPath As String

        strPath = GlobalVariables.strActiveUSB & "StatusLog.txt"

        If File.Exists(strPath) Then

            ' TopMost is cleared on this form and on its owner so that neither stays above the
            ' started viewer.
            Me.TopMost = False
            Me.Owner.TopMost = False

            System.Diagnostics.Process.Start("\Windows\pword.exe", strPath)

        Else
            modMain.CreateStatusLogOnPen()
        End If

    End Sub

    ''' <summary>
    ''' Handles the Snapshot key, which KeyPreview routes here, and saves with target "pendrive"
    ''' rather than the button's "device".
    ''' </summary>
    Private Sub frmSensMultiInfo_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Dim keyCode As Integer = e.KeyCode
        Select Case keyCode
            Case Keys.Snapshot

                modMain.SnapShot("pendrive", Nothing)
        End Select
    End Sub

End Class
