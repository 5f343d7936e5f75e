' Shows a modal information screen for one module: when opened it reads configuration values from
' the module's memory through pCom, fills the static labels and lists the flash backup files found
' on disk, then a 1.5 s timer polls live channel results and the checksum status until the form
' closes. The constructor builds every control in code through CreateForm. Callers open the form
' through the ShowDialog overload, which must run FillForm first, because FillForm stores the
' module number and decimal places that the timer tick reads and then starts the timer. Backup
' buttons restore module memory from the file path FillForm recorded for them, pausing polling
' while they do.
Imports System.Windows.Forms
Imports System.Drawing
Imports System

Imports mPhoton_S.clsCom
Imports System.IO
Imports mPhoton_S.modMain

Public Class frmIRinfo

#Region "=== Class members ==="
    ''' <summary>
    ''' Six caption labels stacked down the left column; each one hosts the arrLabelInfoTxt label
    ''' with the same index as a child, so index i of both arrays forms one row.
    ''' </summary>
    Private arrLabelInfo(5) As clsLabel2
    Private arrLabelInfoTxt(5) As clsLabel2
    Private lblCheckSum As clsLabel2
    Private lblCheckSumTxt As clsLabel2
    Private lblDefCalib As clsLabel2
    Private lblDefCalibTxt As clsLabel2
    Private lblReults As clsLabel2
    ''' <summary>
    ''' Four value labels and their caption labels sit side by side inside lblReults; indices 0 and
    ''' 1 hold the two channels, and 2 and 3 hold the result pair written by TimerRead_Tick.
    ''' </summary>
    Private arrResults(3) As clsLabel2
    Private arrResultsNames(3) As clsLabel2
    ''' <summary>
    ''' Two restore buttons inside MemBackups; when one is clicked, its Index selects the same slot
    ''' in arrFlashFilePath.
    ''' </summary>
    Private arrBackupFiles(1) As clsButton
    Private SaveOnPen As clsButton
    Private MemBackups As clsLabel2


    Private Font1 As Font = New Font("Arial", 17, FontStyle.Regular)
    Private Font2 As Font = New Font("Arial", 16, FontStyle.Regular)
    Private Font3 As Font = New Font("Arial", 14, FontStyle.Regular)
    Private clrInfoTlo As Color = Color.FromArgb(228, 238, 240)
    Private clrInfoTloEdit As Color = Color.FromArgb(214, 220, 221)
    ''' <summary>
    ''' Backup file paths, filled in FillForm only for files that exist, so a slot stays Nothing
    ''' while its button is disabled.
    ''' </summary>
    Private arrFlashFilePath(1) As String
    Private btn_300x80_inactive, btn_300x80_down, btn_300x80_up As Bitmap
    Private btn_90x30_inactive, btn_90x30_down, btn_90x30_up As Bitmap
    Private Belka_300x94, Belka_300x40, Belka_620x40 As Bitmap
#End Region

#Region "=== Constructor ==="
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        CreateForm()

        ' This status bar text stays while the form is open and is cleared again in FormClose.
        StatusBar.Text = arrLang("frmIRinfo_023")
    End Sub
#End Region

    ''' <summary>
    ''' Created in CreateForm rather than by the designer; because it is WithEvents, the Handles
    ''' clause on TimerRead_Tick binds once the field is assigned, so CreateForm must run before
    ''' FillForm enables it.
    ''' </summary>
    Friend WithEvents TimerRead As System.Windows.Forms.Timer
    ''' <summary>
    ''' Module number, decimal places and unit are stored by FillForm and reused by every timer tick
    ''' and backup click, so they only hold meaningful values after FillForm has run.
    ''' </summary>
    Private iModuleNumber As Integer
    Private DP As Integer
    Private Unit_ As Unit
    ''' <summary>
    ''' Reads every static value from the module once, fills the labels, then arms polling. Each
    ''' read returns Nothing on failure and leaves its label unchanged. Byte positions of the
    ''' payload differ per request, so each read picks its own indices.
    ''' </summary>
    Private Sub FillForm(ByVal iModuleNo As Integer)
        'var
        Dim data() As Byte
        Dim i As Integer = 0
        Dim iGain As Integer
        Dim iOffset As Integer

        iModuleNumber = iModuleNo

        Dim iCRCAviable As Integer
        ' The result of checkSerialEE chooses the read path: below 1, values come from
        ' ReadMemory_EE by address; otherwise Read4BFromSerEE is used by record number. The same
        ' test is repeated for the unit, gain/offset and row 2 reads.
        iCRCAviable = checkSerialEE(iModuleNo)

        arrLabelInfo(0).Text = arrLang("frmIRinfo_008")
        arrLabelInfo(1).Text = arrLang("frmIRinfo_009")
        arrLabelInfo(2).Text = arrLang("frmIRinfo_015")
        arrLabelInfo(3).Text = arrLang("frmIRinfo_010")
        arrLabelInfo(4).Text = arrLang("frmIRinfo_011")
        arrLabelInfo(5).Text = arrLang("frmIRinfo_012")

        lblCheckSum.Text = arrLang("frmIRinfo_014")
        lblDefCalib.Text = arrLang("frmIRinfo_004")

        lblReults.Text = arrLang("frmIRinfo_013")
        SaveOnPen.Text = arrLang("frmIRinfo_001")
        MemBackups.Text = arrLang("frmIRinfo_002") & vbCrLf & arrLang("frmIRinfo_003")

        ' On both paths the unit code is in byte 5 and the decimal places in byte 6.
        If iCRCAviable < 1 Then
            data = pCom.ReadMemory_EE(iModuleNo, &H100, 0, TRANSMISSION_ROUTE.CS3_IR_CPU, True, Nothing)
        Else
            data = pCom.Read4BFromSerEE(iModuleNo, 14, True, Nothing)
        End If
        If Not data Is Nothing Then
            arrLabelInfoTxt(1).Text = NazwaJednostki(data(5))
            Unit_ = getUnit(data(5), Nothing)
            DP = data(6) 'liczba miejsc po przecinku
        End If
        ' If the unit read failed, DP keeps its previous value (0 on a fresh form) and Unit_ keeps
        ' its earlier contents.
        Unit_.DP = DP
        'input channel name
        arrResultsNames(0).Text = "Ch0[u" & NazwaJednostki(Constans.UnitSS.V) & "]"
        arrResultsNames(1).Text = "Ch1[u" & NazwaJednostki(Constans.UnitSS.V) & "]"
        arrResultsNames(2).Text = arrLang("mMenuStr_099") & "[u" & NazwaJednostki(Constans.UnitSS.V) & "]"
        arrResultsNames(3).Text = arrLang("frmIRinfo_016") & "[" & Unit_.Name & "]"

        If iCRCAviable < 1 Then
            data = pCom.ReadMemory_EE(iModuleNo, 14, 0, TRANSMISSION_ROUTE.CS3_IR_CPU, True, Nothing)
            'levelSTM32F107VC.sensor.gain
            If Not data Is Nothing Then
                ' Little-endian 16-bit word times 250: bytes 200 and 1 give 200 + 256 = 456, so
                ' the gain is 114000.
                iGain = ((data(3) + data(4) * 256) * 250)
            End If
            data = pCom.ReadMemory_EE(iModuleNo, 15, 0, TRANSMISSION_ROUTE.CS3_IR_CPU, True, Nothing)
            'levelSTM32F107VC.sensor.offset
            If Not data Is Nothing Then
                iOffset = (data(3) + data(4) * 256)
            End If
        Else
            data = pCom.Read4BFromSerEE(iModuleNo, 2, True, Nothing)
            If Not data Is Nothing Then
                iGain = ((data(5) + data(6) * 256) * 250)
                iOffset = (data(7) + data(8) * 256)
            End If
        End If
        ' VB "/" divides in floating point: gain 114000, offset 1000 and DP 2 give 114000 / 1000 /
        ' 100 = 1.14, formatted with the unit's format string. If both reads failed, both values
        ' are 0 and the result is NaN rather than an exception.
        arrLabelInfoTxt(0).Text = (iGain / iOffset / 10 ^ DP).ToString(Unit_.Format)

        i = 0
        data = pCom.ReadMemory_EE(iModuleNo, 268, 0, TRANSMISSION_ROUTE.CS3_IR_CPU, True, Nothing)
        'levelSTM32F107VC.sensor.tsvcCalib !
        If Not data Is Nothing Then
            ' A word with both bytes 255 is shown as "---"; otherwise the little-endian word is
            ' treated as an OLE Automation day number and shown as a date.
            If data(5) = 255 And data(6) = 255 Then
                arrLabelInfoTxt(4).Text = "---"
            Else
                ' CInt is needed before the shift, because shifting a Byte masks the shift count
                ' to three bits, so a Byte shifted by 8 would not move at all.
                arrLabelInfoTxt(4).Text = Date.FromOADate(CInt(data(6)) << 8 Or data(5)).ToString("yyyy-MM-dd")
            End If
        End If

        data = pCom.ReadMemory_EE(iModuleNo, 1, 0, TRANSMISSION_ROUTE.CS3_IR_CPU, True, Nothing)
        'levelSTM32F107VC.tsvc
        If Not data Is Nothing Then
            ' Same encoding as the sensor calibration date, but here the payload sits in bytes 3
            ' and 4.
            If data(3) = 255 And data(4) = 255 Then
                arrLabelInfoTxt(5).Text = "---"
            Else
                arrLabelInfoTxt(5).Text = Date.FromOADate(CInt(data(4)) << 8 Or data(3)).ToString("yyyy-MM-dd")
            End If
        End If

        ' Row 2 is shown as an unsigned little-endian 16-bit number, e.g. bytes 44 and 1 give 44 +
        ' 256 = 300.
        If iCRCAviable < 1 Then
            data = pCom.ReadMemory_EE(iModuleNo, 264, 0, TRANSMISSION_ROUTE.CS3_IR_CPU, True, Nothing)
            If Not data Is Nothing Then
                arrLabelInfoTxt(2).Text = (data(3) + data(4) * 256).ToString()
            End If
        Else
            data = pCom.Read4BFromSerEE(iModuleNo, 12, True, Nothing)
            If Not data Is Nothing Then
                arrLabelInfoTxt(2).Text = (data(5) + data(6) * 256).ToString()
            End If
        End If

        data = pCom.ReadMemory_EE(iModuleNo, 5, 0, TRANSMISSION_ROUTE.CS3_IR_CPU, True, Nothing)
        'levelSTM32F107VC.header.defCal
        If Not data Is Nothing Then
            ' Byte 85 (0x55) shows "Auto", byte 170 (0xAA) shows "Factory", and any other value
            ' shows "None".
            If data(3) = 85 Then
                lblDefCalibTxt.Text = "Auto"
            ElseIf data(3) = 170 Then
                lblDefCalibTxt.Text = "Factory"
            Else
                lblDefCalibTxt.Text = "None"
            End If
        End If
        ' Taken from the shared Modules table, not read from the device.
        arrLabelInfoTxt(3).Text = Modules(iModuleNo).SerialNo



        'Check if there is a flash backup on the device
        Dim FlashFilePath As String
        ' CheckCRCsAviable decides the backup scheme. With CRC support there are two files, .bf
        ' for the factory image and .br for the current one, and each enables its own button.
        ' Without it, a single .bin file goes to button 0, labelled with its last write date and
        ' time, and button 1 is disabled in both branches. File names join the module's serial
        ' number and name under strData_Flash_Path.
        If CheckCRCsAviable(iModuleNo) Then
            FlashFilePath = strData_Flash_Path & "flash_" & Modules(iModuleNo).SerialNo & "_" & Modules(iModuleNo).Name & ".bf"
            'There is a flash backup
            If (System.IO.File.Exists(FlashFilePath) = True) Then
                arrBackupFiles(0).Enabled = True
                ' Enabled and Disabled are always set as an opposite pair on the clsButton
                ' controls in this form.
                arrBackupFiles(0).Disabled = False
                arrBackupFiles(0).Text = "Factory" & vbNewLine & "flash bkp."
                arrFlashFilePath(0) = FlashFilePath
            Else
                arrBackupFiles(0).Enabled = False
                arrBackupFiles(0).Disabled = True
                arrBackupFiles(0).Text = "---"
            End If

            FlashFilePath = strData_Flash_Path & "flash_" & Modules(iModuleNo).SerialNo & "_" & Modules(iModuleNo).Name & ".br"
            'There is a flash backup
            If (System.IO.File.Exists(FlashFilePath) = True) Then
                arrBackupFiles(1).Enabled = True
                arrBackupFiles(1).Disabled = False
                arrBackupFiles(1).Text = "Current" & vbNewLine & "flash bkp."
                arrFlashFilePath(1) = FlashFilePath
            Else
                arrBackupFiles(1).Enabled = False
                arrBackupFiles(1).Disabled = True
                arrBackupFiles(1).Text = "---"
            End If
        Else
            FlashFilePath = strData_Flash_Path & "flash_" & Modules(iModuleNo).SerialNo & "_" & Modules(iModuleNo).Name & ".bin"
            'There is a flash backup
            If (System.IO.File.Exists(FlashFilePath) = True) Then
                arrBackupFiles(0).Enabled = True
                arrBackupFiles(0).Disabled = False
                arrBackupFiles(0).Text = System.IO.File.GetLastWriteTime(FlashFilePath).ToString(strDateFormat) & vbNewLine & System.IO.File.GetLastWriteTime(FlashFilePath).ToString(strTimeFormat)
                arrFlashFilePath(0) = FlashFilePath
                arrBackupFiles(1).Enabled = False
                arrBackupFiles(1).Disabled = True
                arrBackupFiles(1).Text = "---"
            Else
                arrBackupFiles(0).Enabled = False
                arrBackupFiles(0).Disabled = True
                arrBackupFiles(0).Text = "---"
                arrBackupFiles(1).Enabled = False
                arrBackupFiles(1).Disabled = True
                arrBackupFiles(1).Text = "---"
            End If
        End If


        ' Polling starts only after all static reads, once every 1500 ms; FormClose stops it.
        TimerRead.Interval = 1500
        TimerRead.Enabled = True
    End Sub

    ''' <summary>
    ''' Polls three requests per tick on the UI thread. Each request is independent, so one that
    ''' returns Nothing leaves only its own labels showing old values.
    ''' </summary>
    Private Sub TimerRead_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimerRead.Tick
        'var
        Dim data() As Byte

        '1. CH0
        data = pCom.GetResult_uVDig(iModuleNumber, 0, True, Nothing)
        If Not data Is Nothing Then
            ' Raw 24-bit little-endian value in bytes 3 to 5, offset by 2^23 to give a signed
            ' result: bytes 0, 0, 128 give 8388608 − 8388608 = 0, and bytes 0, 0, 0 give −8388608.
            arrResults(0).Text = (data(5) * 256 * 256 + data(4) * 256 + data(3) - 8388608).ToString
        End If

        '2. Result in units
        data = pCom.GetResult_Unit(iModuleNumber, 0, True, Nothing)
        If Not data Is Nothing Then
            ' Bytes 5 to 7 carry the same offset 24-bit form. Bytes 3 and 4 carry a 16-bit value
            ' offset by 32768 and scaled by DP: 32868 − 32768 = 100, which with DP 2 shows as 1.
            arrResults(2).Text = (data(7) * 256 * 256 + data(6) * 256 + data(5) - 8388608).ToString
            arrResults(3).Text = ((data(4) * 256 + data(3) - 32768) / 10 ^ DP).ToString
        End If

        '3. CH1
        data = pCom.GetResult_uVDig(iModuleNumber, 1, True, Nothing)
        If Not data Is Nothing Then
            arrResults(1).Text = (data(5) * 256 * 256 + data(4) * 256 + data(3) - 8388608).ToString
        End If

        '4. Check if there is a CRC error on the module flash
        If modMain.CheckCRCsAviable(iModuleNumber) = True Then
            data = pCom.GetStatus(iModuleNumber, True, Nothing)
            If Not data Is Nothing Then
                If data(7) = 0 Then
                    lblCheckSumTxt.ForeColor = Color.Green 'OK
                    lblCheckSumTxt.Text = "OK"
                Else
                    lblCheckSumTxt.ForeColor = Color.Red 'BAD
                    lblCheckSumTxt.Text = arrLang("mDecision_016")
                End If
            End If
        Else
            lblCheckSumTxt.Text = arrLang("frmIRinfo_017")
        End If
    End Sub

    ''' <summary>
    ''' Builds the whole layout in code and creates the timer. Left rows step 54 px from y 8, so row
    ''' 2 sits at y 116 and row 5 at y 278; lblCheckSum and lblDefCalib in the right column use
    ''' exactly these y values to line up with those rows.
    ''' </summary>
    Private Sub CreateForm()
        Me.TimerRead = New System.Windows.Forms.Timer()


        ' KeyPreview lets frmIRinfo_KeyDown see PrintScreen even when a child control has focus.
        Me.KeyPreview = True


        '--- 1. Form properties ---
        'With the next line we avoid having a second 'battery line'
        Me.Location = New System.Drawing.Point(0, 50)
        Me.BackColor = Color.FromArgb(140, 174, 198)
        Me.ResumeLayout(False)


        '--- 2. MUST be first => Close button  ---
        Dim btnClose As mGraphicButton
        btnClose = New mGraphicButton
        btnClose.Name = "btnClose"
        btnClose.Text = ""
        btnClose.Location = New System.Drawing.Point(0, 380)
        btnClose.Size = New System.Drawing.Size(50, 50)
        btnClose.PlacementType = PlacementType.ONLY_ICO
        btnClose.IcoFilePath = "btn_46x46_cancel"
        Me.Controls.Add(btnClose)
        AddHandler btnClose.Click, AddressOf FormClose


        '--- 3. CREATE THE GRAPHIC BUTTONS ---
        Dim btnShowLog As mGraphicButton
        btnShowLog = New mGraphicButton
        btnShowLog.Name = "btnShowLog"
        btnShowLog.Text = ""
        btnShowLog.Location = New System.Drawing.Point(390, 380) 'default place for Navigation Bar:  390
        btnShowLog.Size = New System.Drawing.Size(50, 50)
        btnShowLog.PlacementType = PlacementType.ONLY_ICO
        btnShowLog.IcoFilePath = "btn_46x46_eye"
        btnShowLog.GreyedIcoFilePath = "btn_46x46_eye_off"
        Me.Controls.Add(btnShowLog)
        AddHandler btnShowLog.Click, AddressOf ShowLog


        ' Both scroll buttons are added disabled and get no click handler.
        Dim btnScrollUp As mGraphicButton
        btnScrollUp = New mGraphicButton
        btnScrollUp.Name = "btnScrollUp"
        btnScrollUp.Text = ""
        btnScrollUp.Location = New System.Drawing.Point(590, 380) 'default place for Navigation Bar:  590
        btnScrollUp.Size = New System.Drawing.Size(50, 50)
        btnScrollUp.PlacementType = PlacementType.ONLY_ICO
        btnScrollUp.IcoFilePath = "ico_46x46_up"
        btnScrollUp.GreyedIcoFilePath = "ico_46x46_up_OFF"
        btnScrollUp.Enabled = False
        Me.Controls.Add(btnScrollUp)

        Dim btnScrollDown As mGraphicButton
        btnScrollDown = New mGraphicButton
        btnScrollDown.Name = "btnScrollDown"
        btnScrollDown.Text = ""
        btnScrollDown.Location = New System.Drawing.Point(540, 380) 'default place for Navigation Bar:  540
        btnScrollDown.Size = New System.Drawing.Size(50, 50)
        btnScrollDown.PlacementType = PlacementType.ONLY_ICO
        btnScrollDown.IcoFilePath = "ico_46x46_down"
        btnScrollDown.GreyedIcoFilePath = "ico_46x46_down_OFF"
        btnScrollDown.Enabled = False
        Me.Controls.Add(btnScrollDown)


        Dim btnSnapShot As mGraphicButton
        btnSnapShot = New mGraphicButton
        btnSnapShot.Name = "btnSnapShot"
        btnSnapShot.Text = ""
        btnSnapShot.Location = New System.Drawing.Point(490, 380) 'default place for Navigation Bar:  490
        btnSnapShot.Size = New System.Drawing.Size(50, 50)
        btnSnapShot.PlacementType = PlacementType.ONLY_ICO
        btnSnapShot.IcoFilePath = "ico_46x46_snapshot"
        Me.Controls.Add(btnSnapShot)
        AddHandler btnSnapShot.Click, AddressOf SnapShotMe

        Dim btnHelpShow As mGraphicButton
        btnHelpShow = New mGraphicButton
        btnHelpShow.Name = "btnHelpShow"
        btnHelpShow.Text = ""
        btnHelpShow.Location = New System.Drawing.Point(440, 380) 'default place for Navigation Bar: 440
        btnHelpShow.Size = New System.Drawing.Size(50, 50)
        btnHelpShow.PlacementType = PlacementType.ONLY_ICO
        btnHelpShow.IcoFilePath = "ico_46x46_help"
        AddHandler btnHelpShow.Click, AddressOf ShowScreenHelp
        Me.Controls.Add(btnHelpShow)


        '--- 4. Info Label ---
        Dim lblInfo As clsLabel2
        lblInfo = New clsLabel2()
        lblInfo.Name = "lblInfo"
        lblInfo.Text = ""
        lblInfo.Font = FontFromLogFont(Font_12px_bold)
        lblInfo.TextAlign = clsLabel2.TextAlignType.TopLeft
        lblInfo.TextMarginLeft = 55
        lblInfo.Size = New System.Drawing.Size(640, 50)
        lblInfo.Location = New System.Drawing.Point(0, 380)
        lblInfo.BackgroundImg = clsResources.getBitmap("bg_naviBar_1_5")
        lblInfo.BringToFront()
        ' Added after the navigation buttons, which therefore stay in front of this background
        ' strip in z-order even though it covers the same y 380 band.
        Controls.Add(lblInfo)


        '--- 5. all fields ---
        Belka_300x40 = CType(clsResources.getBitmap("frmIRInfo_field_300x40"), Bitmap)

        Dim i As Int32 = 0
        While i <= 5
            arrLabelInfo(i) = New clsLabel2()
            arrLabelInfo(i).Size = New System.Drawing.Size(300, 40)
            ' Row i is placed at y = 8 + 54·i, so the six rows sit at y 8, 62, 116, 170, 224 and
            ' 278.
            arrLabelInfo(i).Location = New System.Drawing.Point(10, 8 + i * 54)
            arrLabelInfo(i).Font = FontFromLogFont(Font_14px_bold)
            arrLabelInfo(i).TextAlign = clsLabel2.TextAlignType.MiddleLeft
            arrLabelInfo(i).TextMarginLeft = 4
            arrLabelInfo(i).Name = "arrLabelInfo" & i.ToString
            arrLabelInfo(i).Text = "arrLabelInfo" & i.ToString
            arrLabelInfo(i).BackgroundImg = Belka_300x40
            Me.Controls.Add(arrLabelInfo(i))

            arrLabelInfoTxt(i) = New clsLabel2()
            arrLabelInfoTxt(i).Size = New System.Drawing.Size(109, 30)
            ' Placed at x 187 inside its 300-wide parent, so with width 109 the right edge is at
            ' 296 and the text is right-aligned.
            arrLabelInfoTxt(i).Location = New System.Drawing.Point(187, 6)
            arrLabelInfoTxt(i).Font = FontFromLogFont(Font_14px_bold)
            arrLabelInfoTxt(i).TextMarginRight = 3
            arrLabelInfoTxt(i).Name = "arrLabelInfoTxt" & i.ToString
            arrLabelInfoTxt(i).Text = ""
            arrLabelInfoTxt(i).TextAlign = clsLabel2.TextAlignType.MiddleRight
            arrLabelInfo(i).Controls.Add(arrLabelInfoTxt(i))
            i += 1
        End While

        Belka_620x40 = CType(clsResources.getBitmap("frmIRInfo_field_620x40"), Bitmap)
        lblReults = New clsLabel2()
        lblReults.Size = New System.Drawing.Size(620, 40)
        lblReults.Location = New System.Drawing.Point(10, 332)
        lblReults.Font = FontFromLogFont(Font_14px_bold)
        lblReults.TextAlign = clsLabel2.TextAlignType.MiddleLeft
        lblReults.TextMarginLeft = 3
        lblReults.Name = "lblResults"
        lblReults.Text = "lblResults"
        lblReults.BackgroundImg = Belka_620x40
        Controls.Add(lblReults)
        ' ReDim replaces both arrays with fresh four-slot arrays before the loop fills them.
        ReDim arrResults(3) : ReDim arrResultsNames(3)

        Dim j As Int32 = 0
        While j <= 3
            arrResults(j) = New clsLabel2()
            arrResults(j).Size = New System.Drawing.Size(109, 15)
            ' x = 164 + 114·j gives 164, 278, 392 and 506 for j = 0 to 3, so the last label ends
            ' at 615, inside the 620-wide strip; values sit at y 21, under their names at y 6.
            arrResults(j).Location = New System.Drawing.Point(164 + (109 * j) + (5 * j), 21)
            arrResults(j).Font = FontFromLogFont(Font_14px_bold)
            arrResults(j).TextMarginLeft = 3
            arrResults(j).Name = "arrResults" & j.ToString
            arrResults(j).Text = ""
            arrResults(j).TextAlign = clsLabel2.TextAlignType.MiddleRight
            lblReults.Controls.Add(arrResults(j))

            arrResultsNames(j) = New clsLabel2()
            arrResultsNames(j).Size = New System.Drawing.Size(109, 15)
            arrResultsNames(j).Location = New System.Drawing.Point(164 + (109 * j) + (5 * j), 6)
            arrResultsNames(j).Font = FontFromLogFont(Font_14px_normal)
            arrResultsNames(j).TextMarginRight = 3
            arrResultsNames(j).Name = "arrResultsNames" & j.ToString
            arrResultsNames(j).Text = ""
            arrResultsNames(j).TextAlign = clsLabel2.TextAlignType.MiddleLeft
            lblReults.Controls.Add(arrResultsNames(j))
            j += 1
        End While


        lblCheckSum = New clsLabel2()
        lblCheckSum.Size = New System.Drawing.Size(300, 40)
        lblCheckSum.Location = New System.Drawing.Point(330, 116)
        lblCheckSum.Font = FontFromLogFont(Font_14px_bold)
        lblCheckSum.TextAlign = clsLabel2.TextAlignType.MiddleLeft
        lblCheckSum.TextMarginLeft = 3
        lblCheckSum.Name = "lblCheckSum"
        lblCheckSum.Text = "lblCheckSum"
        lblCheckSum.BackgroundImg = Belka_300x40
        Controls.Add(lblCheckSum)
        '
        lblCheckSumTxt = New clsLabel2()
        lblCheckSumTxt.Size = New System.Drawing.Size(109, 30)
        lblCheckSumTxt.Location = New System.Drawing.Point(187, 6)
        lblCheckSumTxt.Font = FontFromLogFont(Font_14px_bold)
        lblCheckSumTxt.TextMarginRight = 3
        lblCheckSumTxt.Name = "lblCheckSumTxt"
        lblCheckSumTxt.Text = ""
        lblCheckSumTxt.TextAlign = clsLabel2.TextAlignType.MiddleRight
        lblCheckSum.Controls.Add(lblCheckSumTxt)
        '
        lblDefCalib = New clsLabel2()
        lblDefCalib.Size = New System.Drawing.Size(300, 40)
        lblDefCalib.Location = New System.Drawing.Point(330, 278)
        lblDefCalib.Font = FontFromLogFont(Font_14px_bold)
        lblDefCalib.TextAlign = clsLabel2.TextAlignType.MiddleLeft
        lblDefCalib.TextMarginLeft = 3
        lblDefCalib.Name = "lblDefCalib"
        lblDefCalib.Text = "lblDefCalib"
        lblDefCalib.BackgroundImg = Belka_300x40
        Controls.Add(lblDefCalib)
        '
        lblDefCalibTxt = New clsLabel2()
        lblDefCalibTxt.Size = New System.Drawing.Size(109, 30)
        lblDefCalibTxt.Location = New System.Drawing.Point(187, 6)
        lblDefCalibTxt.Font = FontFromLogFont(Font_14px_bold)
        lblDefCalibTxt.TextMarginRight = 3
        lblDefCalibTxt.Name = "lblDefCalibTxt"
        lblDefCalibTxt.Text = ""
        lblDefCalibTxt.TextAlign = clsLabel2.TextAlignType.MiddleRight
        lblDefCalib.Controls.Add(lblDefCalibTxt)


        btn_300x80_up = CType(clsResources.getBitmap("btn_300x80_up"), Bitmap)
        btn_300x80_down = CType(clsResources.getBitmap("btn_300x80_down"), Bitmap)
        btn_300x80_inactive = CType(clsResources.getBitmap("btn_300x80_inactive"), Bitmap)

        SaveOnPen = New clsButton()
        SaveOnPen.Size = New System.Drawing.Size(300, 80)
        SaveOnPen.Location = New System.Drawing.Point(330, 178)
        SaveOnPen.Font = FontFromLogFont(Font_14px_bold)
        SaveOnPen.Enabled = True
        SaveOnPen.Disabled = False
        SaveOnPen.IMG_Normal = btn_300x80_up
        SaveOnPen.IMG_Active = btn_300x80_down
        SaveOnPen.IMG_Disabled = btn_300x80_inactive
        SaveOnPen.Text_Align = clsButton.TextAlignType.MiddleCenter
        SaveOnPen.Name = "SaveOnPen"
        AddHandler SaveOnPen.Click, AddressOf SaveOnPen_Click
        Me.Controls.Add(SaveOnPen)


        Belka_300x94 = CType(clsResources.getBitmap("field_300x94"), Bitmap)
        MemBackups = New clsLabel2()
        MemBackups.Size = New System.Drawing.Size(300, 94)
        MemBackups.Location = New System.Drawing.Point(330, 8)
        MemBackups.Font = FontFromLogFont(Font_14px_bold)
        MemBackups.TextAlign = clsLabel2.TextAlignType.TopCenter
        MemBackups.TextMarginLeft = 3
        MemBackups.Name = "MemBackups"
        MemBackups.Text = ""
        MemBackups.BackgroundImg = Belka_300x94
        Controls.Add(MemBackups)

        btn_90x30_inactive = CType(clsResources.getBitmap("btn_90x30_inactive"), Bitmap)
        btn_90x30_up = CType(clsResources.getBitmap("btn_90x30_up"), Bitmap)
        btn_90x30_down = CType(clsResources.getBitmap("btn_90x30_down"), Bitmap)

        ReDim arrBackupFiles(1)
        Dim k As Int32 = 0
        While k <= arrBackupFiles.Length - 1
            arrBackupFiles(k) = New clsButton()
            arrBackupFiles(k).Index = k
            arrBackupFiles(k).Size = New System.Drawing.Size(90, 30)
            ' Two buttons at x 40 and 170 inside MemBackups, below its two-line caption.
            arrBackupFiles(k).Location = New System.Drawing.Point(40 + 130 * k, 54)
            arrBackupFiles(k).Font = FontFromLogFont(Font_12px_bold)
            arrBackupFiles(k).Enabled = True
            arrBackupFiles(k).Disabled = False
            arrBackupFiles(k).IMG_Normal = btn_90x30_up
            arrBackupFiles(k).IMG_Disabled = btn_90x30_inactive
            arrBackupFiles(k).IMG_Active = btn_90x30_down
            arrBackupFiles(k).Text_Align = clsButton.TextAlignType.MiddleCenter
            arrBackupFiles(k).Name = ""
            ' Both buttons share one handler, which tells them apart by Index.
            AddHandler arrBackupFiles(k).Click, AddressOf arrBackupFiles_Click
            MemBackups.Controls.Add(arrBackupFiles(k))
            k += 1
        End While
    End Sub

    ''' <summary>
    ''' Restores module memory from the path recorded for the clicked button. The timer is paused
    ''' first so no poll is sent to the module during the restore, and it is resumed afterwards.
    ''' </summary>
    Private Sub arrBackupFiles_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim FlashFilePath As String = arrFlashFilePath(CType(sender, clsButton).Index)
        TimerRead.Enabled = False
        clsCRC16.RestoreModuleMemory_new(iModuleNumber, FlashFilePath)
        TimerRead.Enabled = True
    End Sub

    ''' <summary>
    ''' Writes the status log to the USB drive, then beeps; on an exception only a debug line is
    ''' written and no beep sounds.
    ''' </summary>
    Private Sub SaveOnPen_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            CreateStatusLogOnPen()
            BeepShort()
        Catch ex As Exception
            Debug.WriteLine("frmIRinfo.SaveOnPen err: " & ex.Message)
        End Try

    End Sub

    '=== Top Level Event handlers ===
    Public Sub FormClose(ByVal sender As Object, ByVal e As EventArgs)
        ' Stops polling before closing, so no tick runs after the form is gone.
        StatusBar.Text = ""
        TimerRead.Enabled = False
        Me.Close()
    End Sub

    Private Sub SnapShotMe(ByVal sender As Object, ByVal e As EventArgs)
        ' The button snapshot uses the "device" target, while PrintScreen in frmIRinfo_KeyDown
        ' uses "pendrive".
        SnapShot("device", Nothing)
    End Sub

    '=== Help functions of the FORM ===
    Public Overloads Sub ShowDialog(Optional ByVal iModulNo As Integer = 0)

        ' FillForm must run before MyBase.ShowDialog, which blocks until the form closes; the
        ' module number defaults to 0.
        FillForm(iModulNo)
        MyBase.ShowDialog()
    End Sub

    Private Sub ShowLog(ByVal sender As Object, ByVal e As System.EventArgs)
        ' If the log exists, TopMost is cleared on both this form and its owner so the external
        ' viewer's window can come to the front. Otherwise the log is only created, and it is not
        ' opened in this click.
        If (System.IO.File.Exists(strActiveUSB & "StatusLog.txt") = True) Then
            Me.TopMost = False
            Me.Owner.TopMost = False
            System.Diagnostics.Process.Start("\Windows\pword.exe", strActiveUSB & "StatusLog.txt")
        Else
            'There is no file on pen, so create it
            modMain.CreateStatusLogOnPen()
        End If
    End Sub

    Private Sub frmIRinfo_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            ' PrintScreen takes a snapshot to the "pendrive" target.
            Case Keys.PrintScreen
                SnapShot("pendrive", Nothing)
        End Select
    End Sub

End Class
