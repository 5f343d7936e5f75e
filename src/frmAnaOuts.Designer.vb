<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAnaOuts
    Inherits System.Windows.Forms.Form


    'UWAGA: następująca procedura jest wymagana przez Projektanta formularzy systemu Windows
    'Możesz to modyfikować, używając Projektanta formularzy systemu Windows.   
    'Nie należy modyfikować za pomocą edytora kodu.
    Friend labMin As clsLabel2
    Friend labMax As clsLabel2
    Friend labRange As clsLabel2
    Friend labError As clsLabel2
    Friend labSource As clsLabel2
    Friend labSourceType As clsLabel2
    Friend labVentilation As clsLabel2

    Private Font24 As Font
    Private Font14 As Font
    Private Font14B As Font
    Private Font18 As Font
    Private Font18B As Font

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        Dim infoFont As System.Drawing.Font = Me.lblInfo.Font
        Font24.Dispose()
        Font14.Dispose()
        Font14B.Dispose()
        Font18.Dispose()
        Font18B.Dispose()
        MyBase.Dispose(disposing)
        infoFont.Dispose()
    End Sub
    'Dispose overridden to release Fonts

    Friend WithEvents labMinValue As clsLabel2
    Friend WithEvents labMaxValue As clsLabel2
    Friend WithEvents btnSourceLeft As clsButton
    Friend WithEvents btnSourceRight As clsButton
    Friend WithEvents btnRange1 As clsButton
    Friend WithEvents btnRange2 As clsButton

    Friend WithEvents btnClose As mGraphicButton
    Friend WithEvents btnSave As mGraphicButton
    Friend WithEvents btnScrollUp As mGraphicButton
    Friend WithEvents btnScrollDown As mGraphicButton
    Friend WithEvents btnSnapShot As mGraphicButton
    Friend WithEvents btnHelpShow As mGraphicButton
    Friend WithEvents lblInfo As clsLabel2

    'Uwaga: następująca procedura jest wymagana przez Projektanta formularzy systemu Windows
    'Możesz to modyfikować, korzystając z Projektanta formularzy systemu Windows. 
    'Nie należy modyfikować za pomocą edytora kodu.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.btnClose = New mGraphicButton
        Me.btnSave = New mGraphicButton
        Me.lblInfo = New clsLabel2
        Me.btnSnapShot = New mGraphicButton
        Me.btnHelpShow = New mGraphicButton
        Me.btnScrollUp = New mGraphicButton
        Me.btnScrollDown = New mGraphicButton
        Me.labMin = New clsLabel2
        Me.labMax = New clsLabel2
        Me.labRange = New clsLabel2
        Me.labError = New clsLabel2
        Me.labSource = New clsLabel2
        Me.labMinValue = New clsLabel2
        Me.labMaxValue = New clsLabel2
        Me.labSourceType = New clsLabel2
        Me.labVentilation = New clsLabel2
        Me.btnSourceLeft = New clsButton
        Me.btnSourceRight = New clsButton
        Me.btnRange1 = New clsButton
        Me.btnRange2 = New clsButton
        Me.SuspendLayout()
        '
        'labMin
        '
        Me.labMin.Font = Me.Font18B
        Me.labMin.Location = New System.Drawing.Point(0, 278)
        Me.labMin.Name = "labMin"
        Me.labMin.Size = New System.Drawing.Size(123, 37)
        Me.labMin.Text = CType(GlobalVariables.arrLang.Item("frmAnaOuts_005"), String)
        Me.labMin.TextAlign = clsLabel2.TextAlignType.MiddleLeft
        Me.labMin.TextMarginLeft = 5
        Me.labMin.BackgroundImg = clsResources.getBitmap("frm_AnaOuts_labRange_bg")
        '
        'labMax
        '
        Me.labMax.Font = Me.Font18B
        Me.labMax.Location = New System.Drawing.Point(125, 278)
        Me.labMax.Name = "labMax"
        Me.labMax.Size = New System.Drawing.Size(123, 37)
        Me.labMax.Text = CType(GlobalVariables.arrLang.Item("frmAnaOuts_006"), String)
        Me.labMax.TextAlign = clsLabel2.TextAlignType.MiddleLeft
        Me.labMax.TextMarginLeft = 5
        Me.labMax.BackgroundImg = clsResources.getBitmap("frm_AnaOuts_labRange_bg")
        '
        'labRange
        '
        Me.labRange.Font = Me.Font18B
        Me.labRange.Location = New System.Drawing.Point(251, 278)
        Me.labRange.Name = "labRange"
        Me.labRange.Size = New System.Drawing.Size(123, 37)
        Me.labRange.Text = CType(GlobalVariables.arrLang.Item("frmAnaOuts_007"), String)
        Me.labRange.TextAlign = clsLabel2.TextAlignType.MiddleLeft
        Me.labRange.TextMarginLeft = 5
        Me.labRange.BackgroundImg = clsResources.getBitmap("frm_AnaOuts_labRange_bg")
        '
        'labError
        '
        Me.labError.Font = Me.Font18B
        Me.labError.Location = New System.Drawing.Point(378, 278)
        Me.labError.Name = "labError"
        Me.labError.Size = New System.Drawing.Size(262, 37)
        Me.labError.Text = CType(GlobalVariables.arrLang.Item("frmAnaOuts_004"), String)
        Me.labError.TextAlign = clsLabel2.TextAlignType.MiddleLeft
        Me.labError.TextMarginLeft = 5
        Me.labError.BackgroundImg = clsResources.getBitmap("frm_AnaOuts_labError_bg")
        '
        'labVentilation
        '
        Me.labVentilation.Font = Me.Font18B
        Me.labVentilation.Location = New System.Drawing.Point(378, 114)
        Me.labVentilation.Name = "labVentilation"
        Me.labVentilation.Size = New System.Drawing.Size(262, 40)
        Me.labVentilation.Text = CType(GlobalVariables.arrLang.Item("frmAnaOuts_003"), String)
        Me.labVentilation.TextAlign = clsLabel2.TextAlignType.MiddleLeft
        Me.labVentilation.TextMarginLeft = 5
        Me.labVentilation.BackgroundImg = clsResources.getBitmap("frm_AnaOuts_labVentilation_bg")
        '
        'labSource
        '
        Me.labSource.Font = Me.Font18B
        Me.labSource.Location = New System.Drawing.Point(0, 0)
        Me.labSource.Name = "labSource"
        Me.labSource.Size = New System.Drawing.Size(140, 44)
        Me.labSource.Text = CType(GlobalVariables.arrLang.Item("frmAnaOuts_002"), String)
        Me.labSource.TextAlign = clsLabel2.TextAlignType.MiddleLeft
        Me.labSource.TextMarginLeft = 5
        Me.labSource.BackgroundImg = clsResources.getBitmap("frm_AnaOuts_labSource_bg")
        '
        'labSourceType
        '
        Me.labSourceType.Font = Me.Font14
        Me.labSourceType.Location = New System.Drawing.Point(184, 0)
        Me.labSourceType.Name = "labSourceType"
        Me.labSourceType.Size = New System.Drawing.Size(146, 44)
        Me.labSourceType.Text = CType(GlobalVariables.arrLang.Item("frmDispConfig_001"), String)
        Me.labSourceType.TextAlign = clsLabel2.TextAlignType.MiddleCenter
        Me.labSourceType.BackgroundImg = clsResources.getBitmap("frm_AnaOuts_labSourceType_bg")
        '
        'labMinValue
        '
        Me.labMinValue.Font = Me.Font18B
        Me.labMinValue.BackColor = System.Drawing.Color.FromArgb(CType(CType(214, Byte), Integer), CType(CType(220, Byte), Integer), CType(CType(221, Byte), Integer))
        Me.labMinValue.Location = New System.Drawing.Point(8, 318)
        Me.labMinValue.Name = "labMinValue"
        Me.labMinValue.Size = New System.Drawing.Size(108, 55)
        Me.labMinValue.Text = "0"
        Me.labMinValue.TextAlign = clsLabel2.TextAlignType.MiddleRight
        '
        'labMaxValue
        '
        Me.labMaxValue.Font = Me.Font18B
        Me.labMaxValue.BackColor = System.Drawing.Color.FromArgb(CType(CType(214, Byte), Integer), CType(CType(220, Byte), Integer), CType(CType(221, Byte), Integer))
        Me.labMaxValue.Location = New System.Drawing.Point(132, 318)
        Me.labMaxValue.Name = "labMaxValue"
        Me.labMaxValue.Size = New System.Drawing.Size(108, 55)
        Me.labMaxValue.Text = "0"
        Me.labMaxValue.TextAlign = clsLabel2.TextAlignType.MiddleRight
        '
        'btnSourceLeft
        '
        Me.btnSourceLeft.Font = Me.Font14
        Me.btnSourceLeft.Location = New System.Drawing.Point(140, 0)
        Me.btnSourceLeft.Name = "btnSourceLeft"
        Me.btnSourceLeft.Size = New System.Drawing.Size(44, 44)
        Me.btnSourceLeft.Text = ""
        Me.btnSourceLeft.IMG_Normal = clsResources.getBitmap("frm_AnaOuts_btnSrcLeft_Up")
        Me.btnSourceLeft.IMG_Normal_over = clsResources.getBitmap("frm_AnaOuts_btnSrcLeft_Down")
        '
        'btnSourceRight
        '
        Me.btnSourceRight.Font = Me.Font14
        Me.btnSourceRight.Location = New System.Drawing.Point(330, 0)
        Me.btnSourceRight.Name = "btnSourceRight"
        Me.btnSourceRight.Size = New System.Drawing.Size(44, 44)
        Me.btnSourceRight.Text = ""
        Me.btnSourceRight.IMG_Normal = clsResources.getBitmap("frm_AnaOuts_btnSrcRight_Up")
        Me.btnSourceRight.IMG_Normal_over = clsResources.getBitmap("frm_AnaOuts_btnSrcRight_Down")
        '
        'btnRange1
        '
        Me.btnRange1.Monostable = False
        Me.btnRange1.Font = Me.Font14
        Me.btnRange1.Location = New System.Drawing.Point(260, 320)
        Me.btnRange1.Name = "btnRange1"
        Me.btnRange1.Size = New System.Drawing.Size(50, 50)
        Me.btnRange1.Text = "05" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "[V]"
        Me.btnRange1.IMG_Normal = clsResources.getBitmap("btn_50x50_n")
        Me.btnRange1.IMG_Active = clsResources.getBitmap("btn_50x50_a")
        AddHandler Me.btnRange1.Click, AddressOf setRangeType
        '
        'btnRange2
        '
        Me.btnRange2.Monostable = False
        Me.btnRange2.Font = Me.Font14
        Me.btnRange2.Location = New System.Drawing.Point(314, 320)
        Me.btnRange2.Name = "btnRange2"
        Me.btnRange2.Size = New System.Drawing.Size(50, 50)
        Me.btnRange2.Text = "010" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "[V]"
        Me.btnRange2.IMG_Normal = clsResources.getBitmap("btn_50x50_n")
        Me.btnRange2.IMG_Active = clsResources.getBitmap("btn_50x50_a")
        AddHandler Me.btnRange2.Click, AddressOf setRangeType
        '
        'ventilation buttons
        '
        Dim posX As Integer
        Dim posY As Integer
        Dim btn As clsButton
        Dim strNo As String
        posX = 387
        posY = 159
        For i As Integer = 0 To 3
            btn = New clsButton
            strNo = (8 + i).ToString("0##")
            btn.Font = Me.Font14
            btn.Monostable = False
            btn.Location = New System.Drawing.Point(posX, posY)
            btn.Name = "btnVentilation_" & strNo
            btn.Size = New System.Drawing.Size(120, 50)
            btn.Text = CType(GlobalVariables.arrLang.Item("frmAnaOuts_" & strNo), String)
            btn.Text_Align = clsButton.TextAlignType.MiddleCenter
            btn.IMG_Normal = clsResources.getBitmap("frm_KalibPdif_Klawisz2_off")
            btn.IMG_Active = clsResources.getBitmap("frm_KalibPdif_Klawisz2_on")
            AddHandler btn.Click, AddressOf setWhenVentilation
            btn.Index = i
            Me.Controls.Add(btn)
            arrVentilationBtns(i) = btn
            posX = posX + 124
            If i = 1 Then
                posX = 387
                posY = posY + 54
            End If
        Next
        '
        'error buttons
        '
        posX = 387
        posY = 320
        For i As Integer = 0 To 1
            btn = New clsButton
            strNo = (8 + i).ToString("0##")
            btn.Font = Me.Font14
            btn.Monostable = False
            btn.Location = New System.Drawing.Point(posX, posY)
            btn.Name = "btnError_" & strNo
            btn.Size = New System.Drawing.Size(120, 50)
            btn.Text = CType(GlobalVariables.arrLang.Item("frmAnaOuts_" & strNo), String)
            btn.Text_Align = clsButton.TextAlignType.MiddleCenter
            btn.IMG_Normal = clsResources.getBitmap("frm_KalibPdif_Klawisz2_off")
            btn.IMG_Active = clsResources.getBitmap("frm_KalibPdif_Klawisz2_on")
            AddHandler btn.Click, AddressOf setWhenError
            btn.Index = i
            Me.Controls.Add(btn)
            arrErrorBtns(i) = btn
            posX = posX + 124
        Next
        '
        'source buttons
        '
        posX = 10
        posY = 50
        For i As Integer = 1 To 16
            btn = New clsButton
            strNo = i.ToString
            btn.Monostable = False
            btn.Font = Me.Font18
            btn.Location = New System.Drawing.Point(posX, posY)
            btn.Name = "btnSrc_" & strNo
            btn.Size = New System.Drawing.Size(85, 50)
            btn.Text = ""
            btn.Text_Align = clsButton.TextAlignType.MiddleCenter
            btn.IMG_Normal = clsResources.getBitmap("btn_85x50_n")
            btn.IMG_Active = clsResources.getBitmap("btn_85x50_a")
            btn.IMG_Disabled = clsResources.getBitmap("btn_85x50_d")
            AddHandler btn.Click, AddressOf sourceSelect
            btn.Index = (i - 1) << 24
            Me.Controls.Add(btn)
            arrSourceBtns(i - 1) = btn
            posX = posX + 90
            If i Mod 4 = 0 Then
                posX = 10
                posY = posY + 54
            End If
        Next
        '
        'btnClose
        '
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Text = ""
        Me.btnClose.Location = New System.Drawing.Point(0, 380)
        Me.btnClose.Size = New System.Drawing.Size(50, 50)
        Me.btnClose.PlacementType = PlacementType.ONLY_ICO
        Me.btnClose.IcoFilePath = "btn_46x46_cancel"
        AddHandler Me.btnClose.Click, AddressOf FormClose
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
        AddHandler Me.btnSnapShot.Click, AddressOf SnapShotMe
        '
        'btnHelpShow
        '
        Me.btnHelpShow.Name = "btnHelpShow"
        Me.btnHelpShow.Text = ""
        Me.btnHelpShow.Location = New System.Drawing.Point(440, 380)
        Me.btnHelpShow.Size = New System.Drawing.Size(50, 50)
        Me.btnHelpShow.PlacementType = PlacementType.ONLY_ICO
        Me.btnHelpShow.IcoFilePath = "ico_46x46_help"
        AddHandler Me.btnHelpShow.Click, AddressOf ShowScreenHelp
        '
        'btnSave
        '
        Me.btnSave = New mGraphicButton
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Text = ""
        Me.btnSave.Location = New System.Drawing.Point(390, 380)
        Me.btnSave.Size = New System.Drawing.Size(50, 50)
        Me.btnSave.PlacementType = PlacementType.ONLY_ICO
        Me.btnSave.IcoFilePath = "btn_Save"
        Me.btnSave.GreyedIcoFilePath = "ico_46x46_save_OFF"
        Me.btnSave.Enabled = False
        Me.Controls.Add(Me.btnSave)
        AddHandler Me.btnSave.Click, AddressOf SaveData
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
        Me.lblInfo.BackgroundImg = clsResources.getBitmap("bg_naviBar_1_5")
        '
        'frmAnaOuts
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(113, Byte), Integer), CType(CType(147, Byte), Integer), CType(CType(174, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(640, 430)
        Me.ControlBox = False
        Me.Controls.Add(Me.labMin)
        Me.Controls.Add(Me.labMax)
        Me.Controls.Add(Me.labRange)
        Me.Controls.Add(Me.labError)
        Me.Controls.Add(Me.labSource)
        Me.Controls.Add(Me.labMinValue)
        Me.Controls.Add(Me.labMaxValue)
        Me.Controls.Add(Me.labSourceType)
        Me.Controls.Add(Me.labVentilation)
        Me.Controls.Add(Me.btnSourceLeft)
        Me.Controls.Add(Me.btnSourceRight)
        Me.Controls.Add(Me.btnRange1)
        Me.Controls.Add(Me.btnRange2)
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

End Class
