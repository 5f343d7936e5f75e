<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCalibrationFlow
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to release the fonts.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)

        Dim infoFont As System.Drawing.Font = Me.lblInfo.Font
        Font1.Dispose()
        Font4.Dispose()
        MyBase.Dispose(disposing)
        infoFont.Dispose()
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TimerRead = New System.Windows.Forms.Timer
        Me.labCaption_1 = New mPhoton_S.clsLabel2
        Me.labCaption_2 = New mPhoton_S.clsLabel2
        Me.labCaption_3 = New mPhoton_S.clsLabel2
        Me.labCaption_4 = New mPhoton_S.clsLabel2
        Me.labPumpBg = New mPhoton_S.clsLabel2
        Me.labPompNow = New mPhoton_S.clsLabel2
        Me.labDateCalib = New mPhoton_S.clsLabel2
        Me.labDateFactory = New mPhoton_S.clsLabel2
        Me.labCaption_7 = New mPhoton_S.clsLabel2
        Me.labCaption_8 = New mPhoton_S.clsLabel2
        Me.labFlowNew_val = New mPhoton_S.clsLabel2
        Me.labSignalZero = New mPhoton_S.clsLabel2
        Me.labFlowNow = New mPhoton_S.clsLabel2
        Me.labSignalNow = New mPhoton_S.clsLabel2
        Me.labFlowCalib = New mPhoton_S.clsLabel2
        Me.labSignalCalib = New mPhoton_S.clsLabel2
        Me.labFlowFactory = New mPhoton_S.clsLabel2
        Me.labSignalFactory = New mPhoton_S.clsLabel2
        Me.btnFactoryCalib = New mPhoton_S.clsButton
        Me.btnZeroing = New mPhoton_S.clsButton
        Me.btnCalib = New mPhoton_S.clsButton
        Me.btnClose = New mPhoton_S.mGraphicButton
        Me.btnScrollUp = New mPhoton_S.mGraphicButton
        Me.btnScrollDown = New mPhoton_S.mGraphicButton
        Me.btnSnapShot = New mPhoton_S.mGraphicButton
        Me.btnHelpShow = New mPhoton_S.mGraphicButton
        Me.btnPlus_Pump = New mPhoton_S.clsButton
        Me.btnMinus_Pump = New mPhoton_S.clsButton
        Me.lblInfo = New mPhoton_S.clsLabel2
        Me.SuspendLayout()
        '
        'labCaption_1
        '
        Me.labCaption_1.Font = Me.Font1
        Me.labCaption_1.Location = New System.Drawing.Point(267, 11)
        Me.labCaption_1.Name = "labCaption_1"
        Me.labCaption_1.Size = New System.Drawing.Size(120, 54)
        Me.labCaption_1.Text = CType(GlobalVariables.arrLang.Item("frmCalibPdif_001"), String)
        Me.labCaption_1.TextAlign = mPhoton_S.clsLabel2.TextAlignType.MiddleCenter
        Me.labCaption_1.BackgroundImg = Global.mPhoton_S.clsResources.getBitmap("frm_KalibPdif_lab1bg")
        '
        'labCaption_2
        '
        Me.labCaption_2.Font = Me.Font1
        Me.labCaption_2.Location = New System.Drawing.Point(387, 11)
        Me.labCaption_2.Name = "labCaption_2"
        Me.labCaption_2.Size = New System.Drawing.Size(120, 54)
        Me.labCaption_2.Text = CType(GlobalVariables.arrLang.Item("frmCalibPdif_002"), String)
        Me.labCaption_2.TextAlign = mPhoton_S.clsLabel2.TextAlignType.MiddleCenter
        Me.labCaption_2.BackgroundImg = Global.mPhoton_S.clsResources.getBitmap("frm_KalibPdif_lab1bg")
        '
        'labCaption_3
        '
        Me.labCaption_3.Font = Me.Font1
        Me.labCaption_3.Location = New System.Drawing.Point(15, 65)
        Me.labCaption_3.Name = "labCaption_3"
        Me.labCaption_3.Size = New System.Drawing.Size(612, 50)
        Me.labCaption_3.Text = CType(GlobalVariables.arrLang.Item("frmCalibFlow_001"), String)
        Me.labCaption_3.TextAlign = mPhoton_S.clsLabel2.TextAlignType.MiddleLeft
        Me.labCaption_3.TextMarginLeft = 15
        Me.labCaption_3.BackgroundImg = Global.mPhoton_S.clsResources.getBitmap("frm_KalibPdif_lab2bg")
        '
        'labCaption_4
        '
        Me.labCaption_4.Font = Me.Font1
        Me.labCaption_4.Location = New System.Drawing.Point(15, 115)
        Me.labCaption_4.Name = "labCaption_4"
        Me.labCaption_4.Size = New System.Drawing.Size(612, 50)
        Me.labCaption_4.Text = CType(GlobalVariables.arrLang.Item("frmCalibFlow_002"), String)
        Me.labCaption_4.TextAlign = mPhoton_S.clsLabel2.TextAlignType.MiddleLeft
        Me.labCaption_4.TextMarginLeft = 15
        Me.labCaption_4.BackgroundImg = Global.mPhoton_S.clsResources.getBitmap("frm_KalibPdif_lab2bg")
        '
        'labDateCalib
        '
        Me.labDateCalib.Font = Me.Font4
        Me.labDateCalib.Location = New System.Drawing.Point(387, 165)
        Me.labDateCalib.Name = "labDateCalib"
        Me.labDateCalib.Size = New System.Drawing.Size(120, 41)
        Me.labDateCalib.TextAlign = mPhoton_S.clsLabel2.TextAlignType.MiddleCenter
        Me.labDateCalib.BackgroundImg = Global.mPhoton_S.clsResources.getBitmap("frm_KalibPdif_lab3bg")
        '
        'labDateFactory
        '
        Me.labDateFactory.Font = Me.Font4
        Me.labDateFactory.Location = New System.Drawing.Point(507, 165)
        Me.labDateFactory.Name = "labDateFactory"
        Me.labDateFactory.Size = New System.Drawing.Size(120, 41)
        Me.labDateFactory.TextAlign = mPhoton_S.clsLabel2.TextAlignType.MiddleCenter
        Me.labDateFactory.BackgroundImg = Global.mPhoton_S.clsResources.getBitmap("frm_KalibPdif_lab3bg")
        '
        'labPumpBg
        '
        Me.labPumpBg.Font = Me.Font1
        Me.labPumpBg.Location = New System.Drawing.Point(13, 210)
        Me.labPumpBg.Name = "labPumpBg"
        Me.labPumpBg.Size = New System.Drawing.Size(493, 50)
        Me.labPumpBg.Text = CType(GlobalVariables.arrLang.Item("frmDryerSettings_002"), String)
        Me.labPumpBg.TextAlign = mPhoton_S.clsLabel2.TextAlignType.MiddleLeft
        Me.labPumpBg.TextMarginLeft = 15
        Me.labPumpBg.BackgroundImg = Global.mPhoton_S.clsResources.getBitmap("frm_KalibPdif_lab4bg")
        '
        'labPompNow
        '
        Me.labPompNow.BeepON = True
        Me.labPompNow.BackColor = System.Drawing.Color.FromArgb(CType(CType(214, Byte), Integer), CType(CType(220, Byte), Integer), CType(CType(221, Byte), Integer))
        Me.labPompNow.Font = Me.Font4
        Me.labPompNow.Location = New System.Drawing.Point(393, 215)
        Me.labPompNow.Name = "labPompNow"
        Me.labPompNow.Size = New System.Drawing.Size(107, 38)
        Me.labPompNow.TextAlign = mPhoton_S.clsLabel2.TextAlignType.MiddleCenter
        '
        'btnMinus_Pump
        '
        Me.btnMinus_Pump.IMG_Normal = Global.mPhoton_S.clsResources.getBitmap("btn_46x46_arrowDown_Up")
        Me.btnMinus_Pump.IMG_Normal_over = Global.mPhoton_S.clsResources.getBitmap("btn_46x46_arrowDown_Down")
        Me.btnMinus_Pump.Location = New System.Drawing.Point(506, 212)
        Me.btnMinus_Pump.Name = "btnMinus_Pomp"
        Me.btnMinus_Pump.Size = New System.Drawing.Size(46, 46)
        Me.btnMinus_Pump.TabIndex = 26
        '
        'btnPlus_Pump
        '
        Me.btnPlus_Pump.IMG_Normal = Global.mPhoton_S.clsResources.getBitmap("btn_arrowUp_Up")
        Me.btnPlus_Pump.IMG_Normal_over = Global.mPhoton_S.clsResources.getBitmap("btn_arrowUp_Down")
        Me.btnPlus_Pump.Location = New System.Drawing.Point(554, 212)
        Me.btnPlus_Pump.Name = "btnPlus_Pomp"
        Me.btnPlus_Pump.Size = New System.Drawing.Size(46, 46)
        Me.btnPlus_Pump.TabIndex = 28
        '
        'labCaption_7
        '
        Me.labCaption_7.Font = Me.Font1
        Me.labCaption_7.Location = New System.Drawing.Point(13, 260)
        Me.labCaption_7.Name = "labCaption_7"
        Me.labCaption_7.Size = New System.Drawing.Size(493, 50)
        Me.labCaption_7.Text = CType(GlobalVariables.arrLang.Item("frmCalibFlow_003"), String)
        Me.labCaption_7.TextAlign = mPhoton_S.clsLabel2.TextAlignType.MiddleLeft
        Me.labCaption_7.TextMarginLeft = 15
        Me.labCaption_7.BackgroundImg = Global.mPhoton_S.clsResources.getBitmap("frm_KalibPdif_lab4bg")
        '
        'labSignalZero
        '
        Me.labSignalZero.Font = Me.Font4
        Me.labSignalZero.BackColor = System.Drawing.Color.FromArgb(CType(CType(176, Byte), Integer), CType(CType(181, Byte), Integer), CType(CType(181, Byte), Integer))
        Me.labSignalZero.Location = New System.Drawing.Point(394, 268)
        Me.labSignalZero.Name = "labSignalZero"
        Me.labSignalZero.Size = New System.Drawing.Size(105, 35)
        Me.labSignalZero.TextAlign = mPhoton_S.clsLabel2.TextAlignType.MiddleRight
        Me.labSignalZero.TabIndex = 9
        '
        'btnZeroing
        '
        Me.btnZeroing.Font = Me.Font1
        Me.btnZeroing.Location = New System.Drawing.Point(507, 260)
        Me.btnZeroing.Name = "btnZeroing"
        Me.btnZeroing.Size = New System.Drawing.Size(120, 50)
        Me.btnZeroing.Text = CType(GlobalVariables.arrLang.Item("frmCalibPdif_008"), String)
        Me.btnZeroing.Text_Align = mPhoton_S.clsButton.TextAlignType.MiddleCenter
        Me.btnZeroing.IMG_Normal = Global.mPhoton_S.clsResources.getBitmap("frm_KalibPdif_Klawisz2_off")
        Me.btnZeroing.IMG_Normal_over = Global.mPhoton_S.clsResources.getBitmap("frm_KalibPdif_Klawisz2_on")
        AddHandler Me.btnZeroing.Click, AddressOf Me.Zeroing
        '
        'labCaption_8
        '
        Me.labCaption_8.Font = Me.Font1
        Me.labCaption_8.Location = New System.Drawing.Point(13, 310)
        Me.labCaption_8.Name = "labCaption_8"
        Me.labCaption_8.Size = New System.Drawing.Size(493, 50)
        Me.labCaption_8.Text = CType(GlobalVariables.arrLang.Item("frmCalibFlow_004"), String)
        Me.labCaption_8.TextAlign = mPhoton_S.clsLabel2.TextAlignType.MiddleLeft
        Me.labCaption_8.TextMarginLeft = 15
        Me.labCaption_8.BackgroundImg = Global.mPhoton_S.clsResources.getBitmap("frm_KalibPdif_lab4bg")
        '
        'labFlowNew_val
        '
        Me.labFlowNew_val.BeepON = True
        Me.labFlowNew_val.Font = Me.Font4
        Me.labFlowNew_val.BackColor = System.Drawing.Color.FromArgb(CType(CType(214, Byte), Integer), CType(CType(220, Byte), Integer), CType(CType(221, Byte), Integer))
        Me.labFlowNew_val.Location = New System.Drawing.Point(393, 315)
        Me.labFlowNew_val.Name = "labFlowNew_val"
        Me.labFlowNew_val.Size = New System.Drawing.Size(107, 38)
        Me.labFlowNew_val.TextAlign = mPhoton_S.clsLabel2.TextAlignType.MiddleRight
        AddHandler Me.labFlowNew_val.Click, AddressOf Me.ClickValue
        '
        'btnCalib
        '
        Me.btnCalib.Font = Me.Font1
        Me.btnCalib.Location = New System.Drawing.Point(507, 310)
        Me.btnCalib.Name = "btnCalib"
        Me.btnCalib.Size = New System.Drawing.Size(120, 50)
        Me.btnCalib.Text = CType(GlobalVariables.arrLang.Item("frmCalibPdif_009"), String)
        Me.btnCalib.Text_Align = mPhoton_S.clsButton.TextAlignType.MiddleCenter
        Me.btnCalib.IMG_Normal = Global.mPhoton_S.clsResources.getBitmap("frm_KalibPdif_Klawisz2_off")
        Me.btnCalib.IMG_Normal_over = Global.mPhoton_S.clsResources.getBitmap("frm_KalibPdif_Klawisz2_on")
        AddHandler Me.btnCalib.Click, AddressOf Me.SaveCalibration
        '
        'labFlowNow
        '
        Me.labFlowNow.Font = Me.Font4
        Me.labFlowNow.BackColor = System.Drawing.Color.FromArgb(CType(CType(176, Byte), Integer), CType(CType(181, Byte), Integer), CType(CType(181, Byte), Integer))
        Me.labFlowNow.Location = New System.Drawing.Point(275, 74)
        Me.labFlowNow.Name = "labFlowNow"
        Me.labFlowNow.Size = New System.Drawing.Size(105, 35)
        Me.labFlowNow.TextAlign = mPhoton_S.clsLabel2.TextAlignType.MiddleRight
        Me.labFlowNow.TabIndex = 10
        '
        'labSignalNow
        '
        Me.labSignalNow.Font = Me.Font4
        Me.labSignalNow.BackColor = System.Drawing.Color.FromArgb(CType(CType(176, Byte), Integer), CType(CType(181, Byte), Integer), CType(CType(181, Byte), Integer))
        Me.labSignalNow.Location = New System.Drawing.Point(275, 124)
        Me.labSignalNow.Name = "labSignalNow"
        Me.labSignalNow.Size = New System.Drawing.Size(105, 35)
        Me.labSignalNow.TextAlign = mPhoton_S.clsLabel2.TextAlignType.MiddleRight
        Me.labSignalNow.TabIndex = 11
        '
        'labFlowCalib
        '
        Me.labFlowCalib.Font = Me.Font4
        Me.labFlowCalib.BackColor = System.Drawing.Color.FromArgb(CType(CType(176, Byte), Integer), CType(CType(181, Byte), Integer), CType(CType(181, Byte), Integer))
        Me.labFlowCalib.Location = New System.Drawing.Point(394, 74)
        Me.labFlowCalib.Name = "labFlowCalib"
        Me.labFlowCalib.Size = New System.Drawing.Size(105, 35)
        Me.labFlowCalib.TextAlign = mPhoton_S.clsLabel2.TextAlignType.MiddleRight
        Me.labFlowCalib.TabIndex = 12
        '
        'labSignalCalib
        '
        Me.labSignalCalib.Font = Me.Font4
        Me.labSignalCalib.BackColor = System.Drawing.Color.FromArgb(CType(CType(176, Byte), Integer), CType(CType(181, Byte), Integer), CType(CType(181, Byte), Integer))
        Me.labSignalCalib.Location = New System.Drawing.Point(394, 124)
        Me.labSignalCalib.Name = "labSignalCalib"
        Me.labSignalCalib.Size = New System.Drawing.Size(105, 35)
        Me.labSignalCalib.TextAlign = mPhoton_S.clsLabel2.TextAlignType.MiddleRight
        Me.labSignalCalib.TabIndex = 13
        '
        'labFlowFactory
        '
        Me.labFlowFactory.Font = Me.Font4
        Me.labFlowFactory.BackColor = System.Drawing.Color.FromArgb(CType(CType(176, Byte), Integer), CType(CType(181, Byte), Integer), CType(CType(181, Byte), Integer))
        Me.labFlowFactory.Location = New System.Drawing.Point(515, 74)
        Me.labFlowFactory.Name = "labFlowFactory"
        Me.labFlowFactory.Size = New System.Drawing.Size(105, 35)
        Me.labFlowFactory.TextAlign = mPhoton_S.clsLabel2.TextAlignType.MiddleRight
        Me.labFlowFactory.TabIndex = 14
        '
        'labSignalFactory
        '
        Me.labSignalFactory.Font = Me.Font4
        Me.labSignalFactory.BackColor = System.Drawing.Color.FromArgb(CType(CType(176, Byte), Integer), CType(CType(181, Byte), Integer), CType(CType(181, Byte), Integer))
        Me.labSignalFactory.Location = New System.Drawing.Point(515, 124)
        Me.labSignalFactory.Name = "labSignalFactory"
        Me.labSignalFactory.Size = New System.Drawing.Size(105, 35)
        Me.labSignalFactory.TextAlign = mPhoton_S.clsLabel2.TextAlignType.MiddleRight
        Me.labSignalFactory.TabIndex = 15
        '
        'btnFactoryCalib
        '
        Me.btnFactoryCalib.Font = Me.Font1
        Me.btnFactoryCalib.Location = New System.Drawing.Point(507, 11)
        Me.btnFactoryCalib.Name = "btnFactoryCalib"
        Me.btnFactoryCalib.Size = New System.Drawing.Size(120, 54)
        Me.btnFactoryCalib.Text = CType(GlobalVariables.arrLang.Item("frmCalibPdif_007"), String)
        Me.btnFactoryCalib.Text_Align = mPhoton_S.clsButton.TextAlignType.MiddleCenter
        Me.btnFactoryCalib.IMG_Normal = Global.mPhoton_S.clsResources.getBitmap("frm_KalibPdif_Klawisz_Off")
        Me.btnFactoryCalib.IMG_Normal_over = Global.mPhoton_S.clsResources.getBitmap("frm_KalibPdif_Klawisz_On")
        AddHandler Me.btnFactoryCalib.Click, AddressOf Me.restoreFactory
        '
        'btnClose
        '
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Text = ""
        Me.btnClose.Location = New System.Drawing.Point(0, 380)
        Me.btnClose.Size = New System.Drawing.Size(50, 50)
        Me.btnClose.PlacementType = PlacementType.ONLY_ICO
        Me.btnClose.IcoFilePath = "btn_46x46_cancel"
        AddHandler btnClose.Click, AddressOf Me.FormClose
        '
        'btnScrollUp
        '
        Me.btnScrollUp.Name = "btnScrollUp"
        Me.btnScrollUp.Text = ""
        Me.btnScrollUp.Location = New System.Drawing.Point(590, 380)
        Me.btnScrollUp.Size = New System.Drawing.Size(50, 50)
        Me.btnScrollUp.PlacementType = PlacementType.ONLY_ICO
        Me.btnScrollUp.IcoFilePath = "ico_46x46_up"
        Me.btnScrollUp.GreyedIcoFilePath = "ico_46x46_up_OFF"
        Me.btnScrollUp.Enabled = False
        '
        'btnScrollDown
        '
        Me.btnScrollDown.Name = "btnScrollDown"
        Me.btnScrollDown.Text = ""
        Me.btnScrollDown.Location = New System.Drawing.Point(540, 380)
        Me.btnScrollDown.Size = New System.Drawing.Size(50, 50)
        Me.btnScrollDown.PlacementType = PlacementType.ONLY_ICO
        Me.btnScrollDown.IcoFilePath = "ico_46x46_down"
        Me.btnScrollDown.GreyedIcoFilePath = "ico_46x46_down_OFF"
        Me.btnScrollDown.Enabled = False
        '
        'btnSnapShot
        '
        Me.btnSnapShot.Name = "btnSnapShot"
        Me.btnSnapShot.Text = ""
        Me.btnSnapShot.Location = New System.Drawing.Point(490, 380)
        Me.btnSnapShot.Size = New System.Drawing.Size(50, 50)
        Me.btnSnapShot.PlacementType = PlacementType.ONLY_ICO
        Me.btnSnapShot.IcoFilePath = "ico_46x46_snapshot"
        AddHandler btnSnapShot.Click, AddressOf Me.SnapShotMe
        '
        'btnHelpShow
        '
        Me.btnHelpShow.Name = "btnHelpShow"
        Me.btnHelpShow.Text = ""
        Me.btnHelpShow.Location = New System.Drawing.Point(440, 380)
        Me.btnHelpShow.Size = New System.Drawing.Size(50, 50)
        Me.btnHelpShow.PlacementType = PlacementType.ONLY_ICO
        Me.btnHelpShow.IcoFilePath = "ico_46x46_help"
        AddHandler btnHelpShow.Click, AddressOf ShowScreenHelp
        '
        'lblInfo
        '
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Text = ""
        Me.lblInfo.Font = FontFromLogFont(GlobalVariables.Font_12px_bold)
        Me.lblInfo.TextAlign = clsLabel2.TextAlignType.TopLeft
        Me.lblInfo.TextMarginLeft = 53
        Me.lblInfo.Size = New System.Drawing.Size(640, 50)
        Me.lblInfo.Location = New System.Drawing.Point(0, 380)
        Me.lblInfo.BackgroundImg = Global.mPhoton_S.clsResources.getBitmap("bg_naviBar_1_4")
        '
        'frmCalibrationFlow
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(113, Byte), Integer), CType(CType(147, Byte), Integer), CType(CType(174, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(640, 430)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnCalib)
        Me.Controls.Add(Me.btnZeroing)
        Me.Controls.Add(Me.btnFactoryCalib)
        Me.Controls.Add(Me.labSignalFactory)
        Me.Controls.Add(Me.labFlowFactory)
        Me.Controls.Add(Me.labSignalCalib)
        Me.Controls.Add(Me.labFlowCalib)
        Me.Controls.Add(Me.labSignalNow)
        Me.Controls.Add(Me.labFlowNow)
        Me.Controls.Add(Me.labSignalZero)
        Me.Controls.Add(Me.labFlowNew_val)
        Me.Controls.Add(Me.labCaption_8)
        Me.Controls.Add(Me.labCaption_7)
        Me.Controls.Add(Me.labDateFactory)
        Me.Controls.Add(Me.labDateCalib)
        Me.Controls.Add(Me.labPompNow)
        Me.Controls.Add(Me.btnPlus_Pump)
        Me.Controls.Add(Me.btnMinus_Pump)
        Me.Controls.Add(Me.labPumpBg)
        Me.Controls.Add(Me.labCaption_4)
        Me.Controls.Add(Me.labCaption_3)
        Me.Controls.Add(Me.labCaption_2)
        Me.Controls.Add(Me.labCaption_1)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.btnScrollUp)
        Me.Controls.Add(Me.btnScrollDown)
        Me.Controls.Add(Me.btnSnapShot)
        Me.Controls.Add(Me.btnHelpShow)
        Me.Controls.Add(Me.lblInfo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(0, 50)
        Me.Name = "frmCalibrationPDif"
        Me.Text = "frmCalibrationPDif"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TimerRead As System.Windows.Forms.Timer
    Friend WithEvents labCaption_1 As mPhoton_S.clsLabel2
    Friend WithEvents labCaption_2 As mPhoton_S.clsLabel2
    Friend WithEvents labCaption_3 As mPhoton_S.clsLabel2
    Friend WithEvents labCaption_4 As mPhoton_S.clsLabel2
    Friend WithEvents labPumpBg As mPhoton_S.clsLabel2
    Friend WithEvents labPompNow As mPhoton_S.clsLabel2
    Friend WithEvents labDateCalib As mPhoton_S.clsLabel2
    Friend WithEvents labDateFactory As mPhoton_S.clsLabel2
    Friend WithEvents labCaption_7 As mPhoton_S.clsLabel2
    Friend WithEvents labCaption_8 As mPhoton_S.clsLabel2
    Friend WithEvents labFlowNew_val As mPhoton_S.clsLabel2
    Friend WithEvents labSignalZero As mPhoton_S.clsLabel2
    Friend WithEvents labFlowNow As mPhoton_S.clsLabel2
    Friend WithEvents labSignalNow As mPhoton_S.clsLabel2
    Friend WithEvents labFlowCalib As mPhoton_S.clsLabel2
    Friend WithEvents labSignalCalib As mPhoton_S.clsLabel2
    Friend WithEvents labFlowFactory As mPhoton_S.clsLabel2
    Friend WithEvents labSignalFactory As mPhoton_S.clsLabel2
    Friend WithEvents btnFactoryCalib As mPhoton_S.clsButton
    Friend WithEvents btnZeroing As mPhoton_S.clsButton
    Friend WithEvents btnCalib As mPhoton_S.clsButton
    Friend WithEvents btnClose As mPhoton_S.mGraphicButton
    Friend WithEvents btnScrollUp As mPhoton_S.mGraphicButton
    Friend WithEvents btnScrollDown As mPhoton_S.mGraphicButton
    Friend WithEvents btnSnapShot As mPhoton_S.mGraphicButton
    Friend WithEvents btnHelpShow As mPhoton_S.mGraphicButton
    Friend WithEvents btnMinus_Pump As mPhoton_S.clsButton
    Friend WithEvents btnPlus_Pump As mPhoton_S.clsButton
    Friend WithEvents lblInfo As mPhoton_S.clsLabel2
End Class
