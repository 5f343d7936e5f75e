<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCalibrationPDif
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        'free fonts
        Font1.Dispose()
        Font4.Dispose()
        Me.lblInfo.Font.Dispose()

        MyBase.Dispose(disposing)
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
        Me.labDateCalib = New mPhoton_S.clsLabel2
        Me.labDateFactory = New mPhoton_S.clsLabel2
        Me.labCaption_7 = New mPhoton_S.clsLabel2
        Me.labCaption_8 = New mPhoton_S.clsLabel2
        Me.labPressNew_val = New mPhoton_S.clsLabel2
        Me.labSignalZero = New mPhoton_S.clsLabel2
        Me.labPressNow = New mPhoton_S.clsLabel2
        Me.labSignalNow = New mPhoton_S.clsLabel2
        Me.labPressCalib = New mPhoton_S.clsLabel2
        Me.labSignalCalib = New mPhoton_S.clsLabel2
        Me.labPressFactory = New mPhoton_S.clsLabel2
        Me.labSignalFactory = New mPhoton_S.clsLabel2
        Me.btnFactoryCalib = New mPhoton_S.clsButton
        Me.btnZeroing = New mPhoton_S.clsButton
        Me.btnCalib = New mPhoton_S.clsButton
        Me.btnClose = New mPhoton_S.mGraphicButton
        Me.btnScrollUp = New mPhoton_S.mGraphicButton
        Me.btnScrollDown = New mPhoton_S.mGraphicButton
        Me.btnSnapShot = New mPhoton_S.mGraphicButton
        Me.btnHelpShow = New mPhoton_S.mGraphicButton
        Me.lblInfo = New mPhoton_S.clsLabel2
        Me.SuspendLayout()
        '
        'labCaption_1
        '
        Me.labCaption_1.Font = Me.Font1
        Me.labCaption_1.Location = New System.Drawing.Point(267, 11)
        Me.labCaption_1.Name = "labCaption_1"
        Me.labCaption_1.Size = New System.Drawing.Size(120, 54)
        Me.labCaption_1.Text = CType(arrLang.Item("frmCalibPdif_001"), String)
        Me.labCaption_1.TextAlign = mPhoton_S.clsLabel2.TextAlignType.MiddleCenter
        Me.labCaption_1.BackgroundImg = clsResources.getBitmap(frmCalibrationPDif_lab1_bg)
        '
        'labCaption_2
        '
        Me.labCaption_2.Font = Me.Font1
        Me.labCaption_2.Location = New System.Drawing.Point(387, 11)
        Me.labCaption_2.Name = "labCaption_2"
        Me.labCaption_2.Size = New System.Drawing.Size(120, 54)
        Me.labCaption_2.Text = CType(arrLang.Item("frmCalibPdif_002"), String)
        Me.labCaption_2.TextAlign = mPhoton_S.clsLabel2.TextAlignType.MiddleCenter
        Me.labCaption_2.BackgroundImg = clsResources.getBitmap(frmCalibrationPDif_lab1_bg)
        '
        'labCaption_3
        '
        Me.labCaption_3.Font = Me.Font1
        Me.labCaption_3.Location = New System.Drawing.Point(15, 65)
        Me.labCaption_3.Name = "labCaption_3"
        Me.labCaption_3.Size = New System.Drawing.Size(612, 50)
        Me.labCaption_3.Text = CType(arrLang.Item("frmCalibPdif_003"), String)
        Me.labCaption_3.TextAlign = mPhoton_S.clsLabel2.TextAlignType.MiddleLeft
        Me.labCaption_3.TextMarginLeft = 15
        Me.labCaption_3.BackgroundImg = clsResources.getBitmap(frmCalibrationPDif_lab2_bg)
        '
        'labCaption_4
        '
        Me.labCaption_4.Font = Me.Font1
        Me.labCaption_4.Location = New System.Drawing.Point(15, 115)
        Me.labCaption_4.Name = "labCaption_4"
        Me.labCaption_4.Size = New System.Drawing.Size(612, 50)
        Me.labCaption_4.Text = CType(arrLang.Item("frmCalibPdif_004"), String)
        Me.labCaption_4.TextAlign = mPhoton_S.clsLabel2.TextAlignType.MiddleLeft
        Me.labCaption_4.TextMarginLeft = 15
        Me.labCaption_4.BackgroundImg = clsResources.getBitmap(frmCalibrationPDif_lab2_bg)
        '
        'labDateCalib
        '
        Me.labDateCalib.Font = Me.Font4
        Me.labDateCalib.Location = New System.Drawing.Point(387, 165)
        Me.labDateCalib.Name = "labDateCalib"
        Me.labDateCalib.Size = New System.Drawing.Size(120, 41)
        Me.labDateCalib.TextAlign = mPhoton_S.clsLabel2.TextAlignType.MiddleCenter
        Me.labDateCalib.BackgroundImg = clsResources.getBitmap(frmCalibrationPDif_lab3_bg)
        '
        'labDateFactory
        '
        Me.labDateFactory.Font = Me.Font4
        Me.labDateFactory.Location = New System.Drawing.Point(507, 165)
        Me.labDateFactory.Name = "labDateFactory"
        Me.labDateFactory.Size = New System.Drawing.Size(120, 41)
        Me.labDateFactory.TextAlign = mPhoton_S.clsLabel2.TextAlignType.MiddleCenter
        Me.labDateFactory.BackgroundImg = clsResources.getBitmap(frmCalibrationPDif_lab3_bg)
        '
        'labCaption_7
        '
        Me.labCaption_7.Font = Me.Font1
        Me.labCaption_7.Location = New System.Drawing.Point(13, 232)
        Me.labCaption_7.Name = "labCaption_7"
        Me.labCaption_7.Size = New System.Drawing.Size(493, 50)
        Me.labCaption_7.Text = CType(arrLang.Item("frmCalibPdif_005"), String)
        Me.labCaption_7.TextAlign = mPhoton_S.clsLabel2.TextAlignType.MiddleLeft
        Me.labCaption_7.TextMarginLeft = 15
        Me.labCaption_7.BackgroundImg = clsResources.getBitmap(frmCalibrationPDif_lab4_bg)
        '
        'labCaption_8
        '
        Me.labCaption_8.Font = Me.Font1
        Me.labCaption_8.Location = New System.Drawing.Point(13, 308)
        Me.labCaption_8.Name = "labCaption_8"
        Me.labCaption_8.Size = New System.Drawing.Size(493, 50)
        Me.labCaption_8.Text = CType(arrLang.Item("frmCalibPdif_006"), String)
        Me.labCaption_8.TextAlign = mPhoton_S.clsLabel2.TextAlignType.MiddleLeft
        Me.labCaption_8.TextMarginLeft = 15
        Me.labCaption_8.BackgroundImg = clsResources.getBitmap(frmCalibrationPDif_lab4_bg)
        '
        'labPressNew_val
        '
        Me.labPressNew_val.BeepON = True
        Me.labPressNew_val.Font = Me.Font4
        Me.labPressNew_val.BackColor = System.Drawing.Color.FromArgb(CType(CType(214, Byte), Integer), CType(CType(220, Byte), Integer), CType(CType(221, Byte), Integer))
        Me.labPressNew_val.Location = New System.Drawing.Point(393, 314)
        Me.labPressNew_val.Name = "labPressNew_val"
        Me.labPressNew_val.Size = New System.Drawing.Size(107, 37)
        Me.labPressNew_val.TextAlign = mPhoton_S.clsLabel2.TextAlignType.MiddleRight
        '
        'labSignalZero
        '
        Me.labSignalZero.Font = Me.Font4
        Me.labSignalZero.BackColor = System.Drawing.Color.FromArgb(CType(CType(176, Byte), Integer), CType(CType(181, Byte), Integer), CType(CType(181, Byte), Integer))
        Me.labSignalZero.Location = New System.Drawing.Point(394, 239)
        Me.labSignalZero.Name = "labSignalZero"
        Me.labSignalZero.Size = New System.Drawing.Size(105, 35)
        Me.labSignalZero.TextAlign = mPhoton_S.clsLabel2.TextAlignType.MiddleRight
        Me.labSignalZero.TabIndex = 9
        '
        'labPressNow
        '
        Me.labPressNow.Font = Me.Font4
        Me.labPressNow.BackColor = System.Drawing.Color.FromArgb(CType(CType(176, Byte), Integer), CType(CType(181, Byte), Integer), CType(CType(181, Byte), Integer))
        Me.labPressNow.Location = New System.Drawing.Point(275, 74)
        Me.labPressNow.Name = "labPressNow"
        Me.labPressNow.Size = New System.Drawing.Size(105, 35)
        Me.labPressNow.TextAlign = mPhoton_S.clsLabel2.TextAlignType.MiddleRight
        Me.labPressNow.TabIndex = 10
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
        'labPressCalib
        '
        Me.labPressCalib.Font = Me.Font4
        Me.labPressCalib.BackColor = System.Drawing.Color.FromArgb(CType(CType(176, Byte), Integer), CType(CType(181, Byte), Integer), CType(CType(181, Byte), Integer))
        Me.labPressCalib.Location = New System.Drawing.Point(394, 74)
        Me.labPressCalib.Name = "labPressCalib"
        Me.labPressCalib.Size = New System.Drawing.Size(105, 35)
        Me.labPressCalib.TextAlign = mPhoton_S.clsLabel2.TextAlignType.MiddleRight
        Me.labPressCalib.TabIndex = 12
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
        'labPressFactory
        '
        Me.labPressFactory.Font = Me.Font4
        Me.labPressFactory.BackColor = System.Drawing.Color.FromArgb(CType(CType(176, Byte), Integer), CType(CType(181, Byte), Integer), CType(CType(181, Byte), Integer))
        Me.labPressFactory.Location = New System.Drawing.Point(515, 74)
        Me.labPressFactory.Name = "labPressFactory"
        Me.labPressFactory.Size = New System.Drawing.Size(105, 35)
        Me.labPressFactory.TextAlign = mPhoton_S.clsLabel2.TextAlignType.MiddleRight
        Me.labPressFactory.TabIndex = 14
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
        Me.btnFactoryCalib.Text = CType(arrLang.Item("frmCalibPdif_007"), String)
        Me.btnFactoryCalib.Text_Align = mPhoton_S.clsButton.TextAlignType.MiddleCenter
        Me.btnFactoryCalib.IMG_Normal = clsResources.getBitmap(frmCalibrationPDif_btn1_off)
        Me.btnFactoryCalib.IMG_Normal_over = clsResources.getBitmap(frmCalibrationPDif_btn1_on)
        '
        'btnZeroing
        '
        Me.btnZeroing.Font = Me.Font1
        Me.btnZeroing.Location = New System.Drawing.Point(507, 232)
        Me.btnZeroing.Name = "btnZeroing"
        Me.btnZeroing.Size = New System.Drawing.Size(120, 50)
        Me.btnZeroing.Text = CType(arrLang.Item("frmCalibPdif_008"), String)
        Me.btnZeroing.Text_Align = mPhoton_S.clsButton.TextAlignType.MiddleCenter
        Me.btnZeroing.IMG_Normal = clsResources.getBitmap(frmCalibrationPDif_btn2_off)
        Me.btnZeroing.IMG_Normal_over = clsResources.getBitmap(frmCalibrationPDif_btn2_on)
        '
        'btnCalib
        '
        Me.btnCalib.Font = Me.Font1
        Me.btnCalib.Location = New System.Drawing.Point(507, 308)
        Me.btnCalib.Name = "btnCalib"
        Me.btnCalib.Size = New System.Drawing.Size(120, 50)
        Me.btnCalib.Text = CType(arrLang.Item("frmCalibPdif_009"), String)
        Me.btnCalib.Text_Align = mPhoton_S.clsButton.TextAlignType.MiddleCenter
        Me.btnCalib.IMG_Normal = clsResources.getBitmap(frmCalibrationPDif_btn2_off)
        Me.btnCalib.IMG_Normal_over = clsResources.getBitmap(frmCalibrationPDif_btn2_on)
        '
        'btnClose
        '
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Text = ""
        Me.btnClose.Location = New System.Drawing.Point(0, 380)
        Me.btnClose.Size = New System.Drawing.Size(50, 50)
        Me.btnClose.PlacementType = mPhoton_S.PlacementType.ONLY_ICO
        Me.btnClose.IcoFilePath = "btn_46x46_cancel"
        '
        'btnScrollUp
        '
        Me.btnScrollUp.Name = "btnScrollUp"
        Me.btnScrollUp.Text = ""
        Me.btnScrollUp.Location = New System.Drawing.Point(590, 380)
        Me.btnScrollUp.Size = New System.Drawing.Size(50, 50)
        Me.btnScrollUp.PlacementType = mPhoton_S.PlacementType.ONLY_ICO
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
        Me.btnScrollDown.PlacementType = mPhoton_S.PlacementType.ONLY_ICO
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
        Me.btnSnapShot.PlacementType = mPhoton_S.PlacementType.ONLY_ICO
        Me.btnSnapShot.IcoFilePath = "ico_46x46_snapshot"
        '
        'btnHelpShow
        '
        Me.btnHelpShow.Name = "btnHelpShow"
        Me.btnHelpShow.Text = ""
        Me.btnHelpShow.Location = New System.Drawing.Point(440, 380)
        Me.btnHelpShow.Size = New System.Drawing.Size(50, 50)
        Me.btnHelpShow.PlacementType = mPhoton_S.PlacementType.ONLY_ICO
        Me.btnHelpShow.IcoFilePath = "ico_46x46_help"
        '
        'lblInfo
        '
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Text = ""
        Me.lblInfo.Font = FontFromLogFont(CType(Font_12px_bold, System.Object))
        Me.lblInfo.TextAlign = mPhoton_S.clsLabel2.TextAlignType.TopLeft
        Me.lblInfo.TextMarginLeft = 53
        Me.lblInfo.Size = New System.Drawing.Size(640, 50)
        Me.lblInfo.Location = New System.Drawing.Point(0, 380)
        Me.lblInfo.BackgroundImg = clsResources.getBitmap("bg_naviBar_1_4")
        '
        'frmCalibrationPDif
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
        Me.Controls.Add(Me.labPressFactory)
        Me.Controls.Add(Me.labSignalCalib)
        Me.Controls.Add(Me.labPressCalib)
        Me.Controls.Add(Me.labSignalNow)
        Me.Controls.Add(Me.labPressNow)
        Me.Controls.Add(Me.labSignalZero)
        Me.Controls.Add(Me.labPressNew_val)
        Me.Controls.Add(Me.labCaption_8)
        Me.Controls.Add(Me.labCaption_7)
        Me.Controls.Add(Me.labDateFactory)
        Me.Controls.Add(Me.labDateCalib)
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
    Friend WithEvents labDateCalib As mPhoton_S.clsLabel2
    Friend WithEvents labDateFactory As mPhoton_S.clsLabel2
    Friend WithEvents labCaption_7 As mPhoton_S.clsLabel2
    Friend WithEvents labCaption_8 As mPhoton_S.clsLabel2
    Friend WithEvents labPressNew_val As mPhoton_S.clsLabel2
    Friend WithEvents labSignalZero As mPhoton_S.clsLabel2
    Friend WithEvents labPressNow As mPhoton_S.clsLabel2
    Friend WithEvents labSignalNow As mPhoton_S.clsLabel2
    Friend WithEvents labPressCalib As mPhoton_S.clsLabel2
    Friend WithEvents labSignalCalib As mPhoton_S.clsLabel2
    Friend WithEvents labPressFactory As mPhoton_S.clsLabel2
    Friend WithEvents labSignalFactory As mPhoton_S.clsLabel2
    Friend WithEvents btnFactoryCalib As mPhoton_S.clsButton
    Friend WithEvents btnZeroing As mPhoton_S.clsButton
    Friend WithEvents btnCalib As mPhoton_S.clsButton
    Friend WithEvents btnClose As mPhoton_S.mGraphicButton
    Friend WithEvents btnScrollUp As mPhoton_S.mGraphicButton
    Friend WithEvents btnScrollDown As mPhoton_S.mGraphicButton
    Friend WithEvents btnSnapShot As mPhoton_S.mGraphicButton
    Friend WithEvents btnHelpShow As mPhoton_S.mGraphicButton
    Friend WithEvents lblInfo As mPhoton_S.clsLabel2
End Class
