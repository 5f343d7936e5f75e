<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCalibrationIR
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Font1.Dispose()
        Font2.Dispose()
        Font4.Dispose()
        Dim fntList As System.Drawing.Font = Nothing
        Dim fntInfo As System.Drawing.Font = Nothing
        If disposing AndAlso Me.cbCorrectionsList IsNot Nothing Then fntList = Me.cbCorrectionsList.Font
        If disposing AndAlso Me.lblInfo IsNot Nothing Then fntInfo = Me.lblInfo.Font
        MyBase.Dispose(disposing)
        If fntList IsNot Nothing Then fntList.Dispose()
        If fntInfo IsNot Nothing Then fntInfo.Dispose()
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TimerRead = New System.Windows.Forms.Timer
        Me.bgHistoryList = New clsLabel2
        Me.bgRefGas = New clsLabel2
        Me.txtRefGas = New clsLabel2
        Me.labLegendCr1 = New clsLabel2
        Me.labLegendCr2 = New clsLabel2
        Me.labLegendCr3 = New clsLabel2
        Me.btnRestore = New clsButton
        Me.btnCalibrate = New clsButton
        Me.btnClose = New mGraphicButton
        Me.btnClearHistory = New mGraphicButton
        Me.btnZeroing = New mGraphicButton
        Me.btnSnapShot = New mGraphicButton
        Me.btnHelpShow = New mGraphicButton
        Me.lblInfo = New clsLabel2
        Me.bgGraph = New mStretchPictbox
        Me.SuspendLayout()
        '
        'bgCorrectionInfo
        '
        Me.bgCorrectionInfo = New clsLabel2
        Me.bgCorrectionInfo.Location = New System.Drawing.Point(535, 58)
        Me.bgCorrectionInfo.Size = New System.Drawing.Size(95, 264)
        Me.bgCorrectionInfo.Font = Font4
        Me.bgCorrectionInfo.Text = arrLang("frmCalibIR_014")
        Me.bgCorrectionInfo.TextAlign = clsLabel2.TextAlignType.TopLeft
        Me.bgCorrectionInfo.TextMarginLeft = 2
        Me.bgCorrectionInfo.TextMarginTop = 0
        Me.bgCorrectionInfo.BackgroundImg = clsResources.getBitmap("frm_KalibIR_info_bg")

        ' labels
        labTmp = New clsLabel2
        labTmp.Location = New Point(2, 20)
        labTmp.Size = New Size(90, 15)
        labTmp.Font = Font2
        labTmp.TextAlign = clsLabel2.TextAlignType.MiddleLeft
        labTmp.Text = arrLang("frmCalibIR_015") 'Zero gas:
        Me.bgCorrectionInfo.Controls.Add(labTmp)


        labZeroGas = New clsLabel2
        labZeroGas.Location = New Point(2, 37)
        labZeroGas.Size = New Size(90, 15)
        labZeroGas.Font = Font4
        labZeroGas.TextAlign = clsLabel2.TextAlignType.MiddleLeft
        labZeroGas.TextMarginLeft = 3
        labZeroGas.Text = "---"
        Me.bgCorrectionInfo.Controls.Add(labZeroGas)

        labTmp = New clsLabel2
        labTmp.Location = New Point(2, 59)
        labTmp.Size = New Size(90, 15)
        labTmp.Font = Font2
        labTmp.TextAlign = clsLabel2.TextAlignType.MiddleLeft
        labTmp.Text = arrLang("frmCalibIR_016") 'Zero signal:
        Me.bgCorrectionInfo.Controls.Add(labTmp)

        labZeroSignal = New clsLabel2
        labZeroSignal.Location = New Point(2, 76)
        labZeroSignal.Size = New Size(90, 15)
        labZeroSignal.Font = Font4
        labZeroSignal.TextAlign = clsLabel2.TextAlignType.MiddleLeft
        labZeroSignal.TextMarginLeft = 3
        labZeroSignal.Text = "---"
        Me.bgCorrectionInfo.Controls.Add(labZeroSignal)

        labTmp = New clsLabel2
        labTmp.Location = New Point(2, 98)
        labTmp.Size = New Size(90, 15)
        labTmp.Font = Font2
        labTmp.TextAlign = clsLabel2.TextAlignType.MiddleLeft
        labTmp.Text = arrLang("frmCalibIR_017") 'Ref gas:
        Me.bgCorrectionInfo.Controls.Add(labTmp)

        labRefGas = New clsLabel2
        labRefGas.Location = New Point(2, 115)
        labRefGas.Size = New Size(90, 15)
        labRefGas.Font = Font4
        labRefGas.TextAlign = clsLabel2.TextAlignType.MiddleLeft
        labRefGas.TextMarginLeft = 3
        labRefGas.Text = "---"
        Me.bgCorrectionInfo.Controls.Add(labRefGas)

        labTmp = New clsLabel2
        labTmp.Location = New Point(2, 136)
        labTmp.Size = New Size(90, 15)
        labTmp.Font = Font2
        labTmp.TextAlign = clsLabel2.TextAlignType.MiddleLeft
        labTmp.Text = arrLang("frmCalibIR_018") 'Ref signal:
        Me.bgCorrectionInfo.Controls.Add(labTmp)

        labRefSignal = New clsLabel2
        labRefSignal.Location = New Point(2, 153)
        labRefSignal.Size = New Size(90, 15)
        labRefSignal.Font = Font4
        labRefSignal.TextAlign = clsLabel2.TextAlignType.MiddleLeft
        labRefSignal.TextMarginLeft = 3
        labRefSignal.Text = "---"
        Me.bgCorrectionInfo.Controls.Add(labRefSignal)

        labTmp = New clsLabel2
        labTmp.Location = New Point(2, 175)
        labTmp.Size = New Size(90, 15)
        labTmp.Font = Font2
        labTmp.TextAlign = clsLabel2.TextAlignType.MiddleLeft
        labTmp.Text = arrLang("frmCalibIR_019") 'Date:
        Me.bgCorrectionInfo.Controls.Add(labTmp)

        labCorrectionDate = New clsLabel2
        labCorrectionDate.Location = New Point(2, 192)
        labCorrectionDate.Size = New Size(90, 30)
        labCorrectionDate.Font = Font4
        labCorrectionDate.TextAlign = clsLabel2.TextAlignType.MiddleLeft
        labCorrectionDate.TextMarginLeft = 3
        labCorrectionDate.Text = "---"
        Me.bgCorrectionInfo.Controls.Add(labCorrectionDate)

        labTmp = New clsLabel2
        labTmp.Location = New Point(2, 231)
        labTmp.Size = New Size(90, 15)
        labTmp.Font = Font2
        labTmp.TextAlign = clsLabel2.TextAlignType.MiddleLeft
        labTmp.Text = arrLang("frmCalibIR_020") 'Operator:
        Me.bgCorrectionInfo.Controls.Add(labTmp)

        labOperator = New clsLabel2
        labOperator.Location = New Point(2, 248)
        labOperator.Size = New Size(90, 15)
        labOperator.Font = Font4
        labOperator.TextAlign = clsLabel2.TextAlignType.MiddleLeft
        labOperator.TextMarginLeft = 3
        labOperator.Text = "---"
        Me.bgCorrectionInfo.Controls.Add(labOperator)


        '
        'cbCorrectionsList
        '
        Me.cbCorrectionsList = New System.Windows.Forms.ComboBox
        Me.cbCorrectionsList.Location = New Point(14, 10)
        Me.cbCorrectionsList.Size = New Size(512, 40)
        Me.cbCorrectionsList.Font = FontFromLogFont(Font_28px_normal)
        '
        'bgHistoryList
        '
        Me.bgHistoryList.Font = Font1
        Me.bgHistoryList.Location = New Point(10, 4)
        Me.bgHistoryList.Name = "bgHistoryList"
        Me.bgHistoryList.Size = New Size(522, 50)
        Me.bgHistoryList.Text = ""
        Me.bgHistoryList.TextAlign = clsLabel2.TextAlignType.MiddleLeft
        Me.bgHistoryList.TextMarginLeft = 5
        Me.bgHistoryList.BackgroundImg = clsResources.getBitmap("frm_KalibIR_lab2bg")
        '
        'bgRefGas
        '
        Me.bgRefGas.Font = Font1
        Me.bgRefGas.Location = New Point(10, 326)
        Me.bgRefGas.Name = "bgRefGas"
        Me.bgRefGas.Size = New Size(522, 50)
        Me.bgRefGas.Text = "---"
        Me.bgRefGas.TextAlign = clsLabel2.TextAlignType.MiddleLeft
        Me.bgRefGas.TextMarginLeft = 5
        Me.bgRefGas.BackgroundImg = clsResources.getBitmap("frm_KalibIR_lab1bg")
        '
        'txtRefGas
        '
        Me.txtRefGas.BeepON = True
        Me.txtRefGas.Font = Font1
        Me.txtRefGas.Location = New Point(408, 5)
        Me.txtRefGas.Name = "labGasCalib"
        Me.txtRefGas.Text = "---"
        Me.txtRefGas.Size = New Size(110, 40)
        Me.txtRefGas.TextAlign = clsLabel2.TextAlignType.MiddleRight
        Me.txtRefGas.TextMarginRight = 2
        Me.bgRefGas.Controls.Add(txtRefGas)

        '
        'btnRestore
        '
        Me.btnRestore.Font = Font1
        Me.btnRestore.Location = New Point(535, 4)
        Me.btnRestore.ForeColor = ColorFromRgb(&HA00000) 'red
        Me.btnRestore.Name = "btnFactoryCalib"
        Me.btnRestore.Size = New Size(95, 50)
        Me.btnRestore.Text = arrLang("frmCalibIR_013") 'Factory calib
        Me.btnRestore.Text_Align = clsButton.TextAlignType.MiddleCenter
        Me.btnRestore.IMG_Normal = clsResources.getBitmap("frm_KalibPdif_btn_up")
        Me.btnRestore.IMG_Normal_over = clsResources.getBitmap("frm_KalibPdif_btn_down")
        Me.btnRestore.IMG_Disabled = clsResources.getBitmap("frm_KalibPdif_btn_dissable")
        Me.btnRestore.Disabled = True
        '
        'btnCalibrate
        '
        Me.btnCalibrate.Font = Font1
        Me.btnCalibrate.Location = New Point(535, 326)
        Me.btnCalibrate.Name = "btnCalib"
        Me.btnCalibrate.Size = New Size(95, 50)
        Me.btnCalibrate.Text = arrLang("frmCalibPdif_009") 'Calib
        Me.btnCalibrate.Text_Align = clsButton.TextAlignType.MiddleCenter
        Me.btnCalibrate.IMG_Normal = clsResources.getBitmap("frm_KalibPdif_btn_up")
        Me.btnCalibrate.IMG_Normal_over = clsResources.getBitmap("frm_KalibPdif_btn_down")
        Me.btnCalibrate.IMG_Disabled = clsResources.getBitmap("frm_KalibPdif_btn_dissable")
        Me.btnCalibrate.Disabled = True
        '
        '------------------------------------------- NAVIGATION
        '
        'btnClose
        '
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Text = ""
        Me.btnClose.Location = New Point(0, 380)
        Me.btnClose.Size = New Size(50, 50)
        Me.btnClose.PlacementType = PlacementType.ONLY_ICO
        Me.btnClose.IcoFilePath = "btn_46x46_cancel"
        AddHandler Me.btnClose.Click, AddressOf FormClose
        '
        'btnZeroing
        '
        Me.btnZeroing.Name = "btnZeroing"
        Me.btnZeroing.Text = ""
        Me.btnZeroing.Location = New Point(590, 380)
        Me.btnZeroing.Size = New Size(50, 50)
        Me.btnZeroing.PlacementType = PlacementType.ONLY_ICO
        Me.btnZeroing.IcoFilePath = "ico_46x46_zeroing"
        Me.btnZeroing.GreyedIcoFilePath = "ico_46x46_zeroing_Off"

        Dim cleanRight As Integer = 640

        'btnChangeRange
        '
        If IsSecondRng > -1 Then
            cleanRight = 590
            Me.btnChangeRange = New mGraphicButton
            Me.btnChangeRange.Name = "btnChangeRange"
            Me.btnChangeRange.Text = ""
            Me.btnChangeRange.Location = New Point(cleanRight - 50, 380)
            Me.btnChangeRange.Size = New Size(50, 50)
            Me.btnChangeRange.PlacementType = PlacementType.ONLY_ICO
            Me.btnChangeRange.IcoFilePath = "btn_46x46_range"
            Me.btnChangeRange.GreyedIcoFilePath = "btn_46x46_range_off"

        Else
            Me.btnChangeRange = Nothing
        End If

        'btnClearHistory
        '
        Me.btnClearHistory.Name = "btnClearHistory"
        Me.btnClearHistory.Text = ""
        Me.btnClearHistory.Location = New Point(cleanRight - 100, 380)
        Me.btnClearHistory.Size = New Size(50, 50)
        Me.btnClearHistory.PlacementType = PlacementType.ONLY_ICO
        If (bolLevel2Pswd) Then

            Me.btnClearHistory.IcoFilePath = "btn_46x46_delete"
            Me.btnClearHistory.GreyedIcoFilePath = "btn_46x46_delete_off"
            Me.btnClearHistory.Enabled = True

        Else

            Me.btnClearHistory.IcoFilePath = "btn_46x46_delete_off"
            Me.btnClearHistory.GreyedIcoFilePath = "btn_46x46_delete_off"
            Me.btnClearHistory.Enabled = False

        End If


        'btnSnapShot
        '
        Me.btnSnapShot.Name = "btnSnapShot"
        Me.btnSnapShot.Text = ""
        Me.btnSnapShot.Location = New Point(cleanRight - 150, 380)
        Me.btnSnapShot.Size = New Size(50, 50)
        Me.btnSnapShot.PlacementType = PlacementType.ONLY_ICO
        Me.btnSnapShot.IcoFilePath = "ico_46x46_snapshot"
        AddHandler Me.btnSnapShot.Click, AddressOf SnapShotMe

        'btnHelpShow
        '
        Me.btnHelpShow.Name = "btnHelpShow"
        Me.btnHelpShow.Text = ""
        Me.btnHelpShow.Location = New Point(cleanRight - 200, 380)
        Me.btnHelpShow.Size = New Size(50, 50)
        Me.btnHelpShow.PlacementType = PlacementType.ONLY_ICO
        Me.btnHelpShow.IcoFilePath = "ico_46x46_help"
        AddHandler Me.btnHelpShow.Click, AddressOf ShowScreenHelp

        '
        'lblInfo
        '
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Text = ""
        Me.lblInfo.Font = FontFromLogFont(Font_12px_bold)
        Me.lblInfo.TextAlign = clsLabel2.TextAlignType.TopLeft
        Me.lblInfo.TextMarginLeft = 53
        Me.lblInfo.Size = New Size(640, 50)
        Me.lblInfo.Location = New Point(0, 380)
        Me.lblInfo.BackgroundImg = clsResources.getBitmap(CStr(IIf(IsSecondRng > -1, "bg_naviBar_1_5", "bg_naviBar_1_4")))
        '
        'bgGraph
        '
        Me.bgGraph.Name = "graphBG"
        Me.bgGraph.Location = New Point(10, 58)
        Me.bgGraph.Size = New Size(522, 264)
        Me.bgGraph.Image = clsResources.getBitmap("frm_KalibIR_graph_bg")
        '
        'labRange
        '
        Me.labRange = New clsLabel2
        Me.labRange.Font = Font2
        Me.labRange.ForeColor = ColorFromRgb(&HEDF1F6)
        Me.labRange.BackColor = ColorFromRgb(&HB0B5B5) 'gray
        Me.labRange.Location = New Point(467, 302)
        Me.labRange.Name = "labRange"
        Me.labRange.Size = New Size(60, 15)
        Me.labRange.Text = "---"
        Me.labRange.TextAlign = clsLabel2.TextAlignType.MiddleRight

        '
        'labLegendCr1
        '
        Me.labLegendCr1.Font = Font2
        Me.labLegendCr1.ForeColor = ColorFromRgb(&HFF0000)
        Me.labLegendCr1.BackColor = ColorFromRgb(&HB0B5B5) 'gray
        Me.labLegendCr1.Location = New Point(17, 66)
        Me.labLegendCr1.Name = "labLegendCr1"
        Me.labLegendCr1.Size = New Size(100, 15)
        Me.labLegendCr1.Text = arrLang("frmCalibIR_010") 'Current curve
        Me.labLegendCr1.TextAlign = clsLabel2.TextAlignType.MiddleLeft

        '
        'labLegendCr2
        '
        Me.labLegendCr2.Font = Font2
        Me.labLegendCr2.ForeColor = ColorFromRgb(&HFFFF)
        Me.labLegendCr2.BackColor = ColorFromRgb(&HB0B5B5) 'gray
        Me.labLegendCr2.Location = New Point(17, 83)
        Me.labLegendCr2.Name = "labLegendCr2"
        Me.labLegendCr2.Size = New Size(100, 15)
        Me.labLegendCr2.Text = arrLang("frmCalibIR_011") 'New curve
        Me.labLegendCr2.TextAlign = clsLabel2.TextAlignType.MiddleLeft

        '
        'labLegendCr3
        '
        Me.labLegendCr3.Font = Font2
        Me.labLegendCr3.ForeColor = ColorFromRgb(&HFF)
        Me.labLegendCr3.BackColor = ColorFromRgb(&HB0B5B5) 'gray
        Me.labLegendCr3.Location = New Point(17, 100)
        Me.labLegendCr3.Name = "labLegendCr3"
        Me.labLegendCr3.Size = New Size(100, 15)
        Me.labLegendCr3.Text = arrLang("frmCalibIR_012") 'Factory curve
        Me.labLegendCr3.TextAlign = clsLabel2.TextAlignType.MiddleLeft
        '
        'frmCalibrationIR
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.BackColor = System.Drawing.Color.FromArgb(113, 147, 174)
        Me.ClientSize = New System.Drawing.Size(640, 430)
        Me.ControlBox = False
        Me.Controls.Add(Me.cbCorrectionsList)
        Me.Controls.Add(Me.labLegendCr1)
        Me.Controls.Add(Me.labLegendCr2)
        Me.Controls.Add(Me.labLegendCr3)
        Me.Controls.Add(Me.labRange)
        Me.Controls.Add(Me.gArea)
        Me.Controls.Add(Me.bgCorrectionInfo)
        Me.Controls.Add(Me.btnCalibrate)
        Me.Controls.Add(Me.btnRestore)
        Me.Controls.Add(Me.bgRefGas)
        Me.Controls.Add(Me.bgHistoryList)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.btnClearHistory)
        If Not Me.btnChangeRange Is Nothing Then Me.Controls.Add(Me.btnChangeRange)
        Me.Controls.Add(Me.btnZeroing)
        Me.Controls.Add(Me.btnSnapShot)
        Me.Controls.Add(Me.btnHelpShow)
        Me.Controls.Add(Me.lblInfo)
        Me.Controls.Add(Me.bgGraph)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(0, 50)
        Me.Name = "frmCalibrationIR"
        Me.Text = "frmCalibrationIR"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TimerRead As System.Windows.Forms.Timer

    ' labels with calibration info
    Friend bgHistoryList As clsLabel2
    Friend bgRefGas As clsLabel2
    Friend bgCorrectionInfo As clsLabel2

    Friend labTmp As clsLabel2

    Friend labZeroGas As clsLabel2
    Friend labZeroSignal As clsLabel2
    Friend labRefGas As clsLabel2
    Friend labRefSignal As clsLabel2
    Friend labCorrectionDate As clsLabel2
    Friend labOperator As clsLabel2

    Friend WithEvents txtRefGas As clsLabel2
    'edit boxes
    Friend WithEvents cbCorrectionsList As System.Windows.Forms.ComboBox
    Friend labRange As clsLabel2
    Friend WithEvents labLegendCr1 As clsLabel2
    Friend WithEvents labLegendCr2 As clsLabel2
    Friend WithEvents labLegendCr3 As clsLabel2

    Friend WithEvents btnRestore As clsButton
    Friend WithEvents btnCalibrate As clsButton
    'next button
    Friend WithEvents btnClose As mGraphicButton
    Friend WithEvents btnChangeRange As mGraphicButton
    Friend WithEvents btnClearHistory As mGraphicButton
    Friend WithEvents btnZeroing As mGraphicButton
    Friend WithEvents btnSnapShot As mGraphicButton
    Friend WithEvents btnHelpShow As mGraphicButton
    Friend WithEvents lblInfo As clsLabel2
    'graphicBackground
    Friend WithEvents bgGraph As mStretchPictbox

End Class
