<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTMP
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Font24.Dispose()
        Font14.Dispose()
        Font14B.Dispose()
        Font18.Dispose()
        Font18B.Dispose()

        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.btnClose = New mPhoton_S.mGraphicButton
        Me.btnSave = New mPhoton_S.mGraphicButton
        Me.lblInfo = New mPhoton_S.clsLabel2
        Me.btnSnapShot = New mPhoton_S.mGraphicButton
        Me.btnHelpShow = New mPhoton_S.mGraphicButton
        Me.btnScrollUp = New mPhoton_S.mGraphicButton
        Me.btnScrollDown = New mPhoton_S.mGraphicButton
        Me.labMin = New mPhoton_S.clsLabel2
        Me.labMax = New mPhoton_S.clsLabel2
        Me.labRange = New mPhoton_S.clsLabel2
        Me.labError = New mPhoton_S.clsLabel2
        Me.labSource = New mPhoton_S.clsLabel2
        Me.labMinValue = New mPhoton_S.clsLabel2
        Me.labMaxValue = New mPhoton_S.clsLabel2
        Me.labSourceType = New mPhoton_S.clsLabel2
        Me.labVentilation = New mPhoton_S.clsLabel2
        Me.btnSourceLeft = New mPhoton_S.clsButton
        Me.btnSourceRight = New mPhoton_S.clsButton
        Me.btnRange1 = New mPhoton_S.clsButton
        Me.btnRange2 = New mPhoton_S.clsButton
        Me.SuspendLayout()
        '
        'labMin
        '
        Me.labMin.Font = Me.Font18B
        Me.labMin.Location = New System.Drawing.Point(0, 278)
        Me.labMin.Name = "labMin"
        Me.labMin.Size = New System.Drawing.Size(123, 37)
        Me.labMin.Text = GlobalVariables.arrLang.Item("frmAnaOuts_005")
        Me.labMin.TextAlign = mPhoton_S.clsLabel2.TextAlignType.MiddleLeft
        Me.labMin.TextMarginLeft = 5
        Me.labMin.BackgroundImg = mPhoton_S.clsResources.getBitmap("frm_AnaOuts_labRange_bg")
        '
        'labMax
        '
        Me.labMax.Font = Me.Font18B
        Me.labMax.Location = New System.Drawing.Point(125, 278)
        Me.labMax.Name = "labMax"
        Me.labMax.Size = New System.Drawing.Size(123, 37)
        Me.labMax.Text = GlobalVariables.arrLang.Item("frmAnaOuts_006")
        Me.labMax.TextAlign = mPhoton_S.clsLabel2.TextAlignType.MiddleLeft
        Me.labMax.TextMarginLeft = 5
        Me.labMax.BackgroundImg = mPhoton_S.clsResources.getBitmap("frm_AnaOuts_labRange_bg")
        '
        'labRange
        '
        Me.labRange.Font = Me.Font18B
        Me.labRange.Location = New System.Drawing.Point(251, 278)
        Me.labRange.Name = "labRange"
        Me.labRange.Size = New System.Drawing.Size(123, 37)
        Me.labRange.Text = GlobalVariables.arrLang.Item("frmAnaOuts_007")
        Me.labRange.TextAlign = mPhoton_S.clsLabel2.TextAlignType.MiddleLeft
        Me.labRange.TextMarginLeft = 5
        Me.labRange.BackgroundImg = mPhoton_S.clsResources.getBitmap("frm_AnaOuts_labRange_bg")
        '
        'labError
        '
        Me.labError.Font = Me.Font18B
        Me.labError.Location = New System.Drawing.Point(378, 278)
        Me.labError.Name = "labError"
        Me.labError.Size = New System.Drawing.Size(262, 37)
        Me.labError.Text = GlobalVariables.arrLang.Item("frmAnaOuts_004")
        Me.labError.TextAlign = mPhoton_S.clsLabel2.TextAlignType.MiddleLeft
        Me.labError.TextMarginLeft = 5
        Me.labError.BackgroundImg = mPhoton_S.clsResources.getBitmap("frm_AnaOuts_labError_bg")
        '
        'labVentilation
        '
        Me.labVentilation.Font = Me.Font18B
        Me.labVentilation.Location = New System.Drawing.Point(378, 114)
        Me.labVentilation.Name = "labVentilation"
        Me.labVentilation.Size = New System.Drawing.Size(262, 40)
        Me.labVentilation.Text = GlobalVariables.arrLang.Item("frmAnaOuts_003")
        Me.labVentilation.TextAlign = mPhoton_S.clsLabel2.TextAlignType.MiddleLeft
        Me.labVentilation.TextMarginLeft = 5
        Me.labVentilation.BackgroundImg = mPhoton_S.clsResources.getBitmap("frm_AnaOuts_labVentilation_bg")
        '
        'labSource
        '
        Me.labSource.Font = Me.Font18B
        Me.labSource.Location = New System.Drawing.Point(0, 0)
        Me.labSource.Name = "labSource"
        Me.labSource.Size = New System.Drawing.Size(140, 44)
        Me.labSource.Text = GlobalVariables.arrLang.Item("frmAnaOuts_002")
        Me.labSource.TextAlign = mPhoton_S.clsLabel2.TextAlignType.MiddleLeft
        Me.labSource.TextMarginLeft = 5
        Me.labSource.BackgroundImg = mPhoton_S.clsResources.getBitmap("frm_AnaOuts_labSource_bg")
        '
        'labMinValue
        '
        Me.labMinValue.Font = Me.Font18B
        Me.labMinValue.BackColor = System.Drawing.Color.FromArgb(CType(CType(214, Byte), Integer), CType(CType(220, Byte), Integer), CType(CType(221, Byte), Integer))
        Me.labMinValue.Location = New System.Drawing.Point(8, 318)
        Me.labMinValue.Name = "labMinValue"
        Me.labMinValue.Size = New System.Drawing.Size(108, 55)
        Me.labMinValue.Text = "0"
        Me.labMinValue.TextAlign = mPhoton_S.clsLabel2.TextAlignType.MiddleRight
        '
        'labMaxValue
        '
        Me.labMaxValue.Font = Me.Font18B
        Me.labMaxValue.BackColor = System.Drawing.Color.FromArgb(CType(CType(214, Byte), Integer), CType(CType(220, Byte), Integer), CType(CType(221, Byte), Integer))
        Me.labMaxValue.Location = New System.Drawing.Point(132, 318)
        Me.labMaxValue.Name = "labMaxValue"
        Me.labMaxValue.Size = New System.Drawing.Size(108, 55)
        Me.labMaxValue.Text = "0"
        Me.labMaxValue.TextAlign = mPhoton_S.clsLabel2.TextAlignType.MiddleRight
        '
        'labSourceType
        '
        Me.labSourceType.Font = Me.Font14
        Me.labSourceType.Location = New System.Drawing.Point(184, 0)
        Me.labSourceType.Name = "labSourceType"
        Me.labSourceType.Size = New System.Drawing.Size(146, 44)
        Me.labSourceType.Text = GlobalVariables.arrLang.Item("frmDispConfig_001")
        Me.labSourceType.TextAlign = mPhoton_S.clsLabel2.TextAlignType.MiddleCenter
        Me.labSourceType.BackgroundImg = mPhoton_S.clsResources.getBitmap("frm_AnaOuts_labSourceType_bg")
        '
        'btnSourceLeft
        '
        Me.btnSourceLeft.Font = Me.Font14
        Me.btnSourceLeft.Location = New System.Drawing.Point(140, 0)
        Me.btnSourceLeft.Name = "btnSourceLeft"
        Me.btnSourceLeft.Size = New System.Drawing.Size(44, 44)
        Me.btnSourceLeft.Text = ""
        Me.btnSourceLeft.IMG_Normal = mPhoton_S.clsResources.getBitmap("frm_AnaOuts_btnSrcLeft_Up")
        Me.btnSourceLeft.IMG_Normal_over = mPhoton_S.clsResources.getBitmap("frm_AnaOuts_btnSrcLeft_Down")
        '
        'btnSourceRight
        '
        Me.btnSourceRight.Font = Me.Font14
        Me.btnSourceRight.Location = New System.Drawing.Point(330, 0)
        Me.btnSourceRight.Name = "btnSourceRight"
        Me.btnSourceRight.Size = New System.Drawing.Size(44, 44)
        Me.btnSourceRight.Text = ""
        Me.btnSourceRight.IMG_Normal = mPhoton_S.clsResources.getBitmap("frm_AnaOuts_btnSrcRight_Up")
        Me.btnSourceRight.IMG_Normal_over = mPhoton_S.clsResources.getBitmap("frm_AnaOuts_btnSrcRight_Down")
        '
        'btnRange1
        '
        Me.btnRange1.Monostable = False
        Me.btnRange1.Font = Me.Font14
        Me.btnRange1.Location = New System.Drawing.Point(260, 320)
        Me.btnRange1.Name = "btnRange1"
        Me.btnRange1.Size = New System.Drawing.Size(50, 50)
        Me.btnRange1.Text = "05" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "[V]"
        Me.btnRange1.IMG_Normal = mPhoton_S.clsResources.getBitmap("btn_50x50_n")
        Me.btnRange1.IMG_Active = mPhoton_S.clsResources.getBitmap("btn_50x50_a")
        AddHandler Me.btnRange1.Click, AddressOf Me.setRangeType
        '
        'btnRange2
        '
        Me.btnRange2.Monostable = False
        Me.btnRange2.Font = Me.Font14
        Me.btnRange2.Location = New System.Drawing.Point(314, 320)
        Me.btnRange2.Name = "btnRange2"
        Me.btnRange2.Size = New System.Drawing.Size(50, 50)
        Me.btnRange2.Text = "010" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "[V]"
        Me.btnRange2.IMG_Normal = mPhoton_S.clsResources.getBitmap("btn_50x50_n")
        Me.btnRange2.IMG_Active = mPhoton_S.clsResources.getBitmap("btn_50x50_a")
        AddHandler Me.btnRange2.Click, AddressOf Me.setRangeType
        '
        'Buttons 4 Sources
        '
        Dim tmpX As Integer = 387
        Dim tmpY As Integer = 159
        Dim tmpCaption As String
        Dim tmpName As String
        Dim tmpBtn As clsButton
        Dim i As Integer

        For i = 0 To 3
            tmpBtn = New clsButton
            tmpCaption = (8 + i).ToString("0##")
            tmpBtn.Font = Me.Font14
            tmpBtn.Monostable = False
            tmpBtn.Location = New System.Drawing.Point(tmpX, tmpY)
            tmpBtn.Name = "btnVentilation_" & tmpCaption
            tmpBtn.Size = New System.Drawing.Size(120, 50)
            tmpBtn.Text = GlobalVariables.arrLang.Item("frmAnaOuts_" & tmpCaption)
            tmpBtn.Text_Align = clsButton.TextAlignType.MiddleCenter
            tmpBtn.IMG_Normal = clsResources.getBitmap("frm_KalibPdif_Klawisz2_off")
            tmpBtn.IMG_Active = clsResources.getBitmap("frm_KalibPdif_Klawisz2_on")
            AddHandler tmpBtn.Click, AddressOf Me.setWhenVentilation
            tmpBtn.Index = i
            Me.Controls.Add(tmpBtn)
            Me.arrVentilationBtns(i) = tmpBtn
            tmpX += 124
            If i = 1 Then
                tmpX = 387
                tmpY += 54
            End If
        Next

        tmpX = 387
        tmpY = 320
        For i = 0 To 1
            tmpBtn = New clsButton
            tmpCaption = (8 + i).ToString("0##")
            tmpBtn.Font = Me.Font14
            tmpBtn.Monostable = False
            tmpBtn.Location = New System.Drawing.Point(tmpX, tmpY)
            tmpBtn.Name = "btnError_" & tmpCaption
            tmpBtn.Size = New System.Drawing.Size(120, 50)
            tmpBtn.Text = GlobalVariables.arrLang.Item("frmAnaOuts_" & tmpCaption)
            tmpBtn.Text_Align = clsButton.TextAlignType.MiddleCenter
            tmpBtn.IMG_Normal = clsResources.getBitmap("frm_KalibPdif_Klawisz2_off")
            tmpBtn.IMG_Active = clsResources.getBitmap("frm_KalibPdif_Klawisz2_on")
            AddHandler tmpBtn.Click, AddressOf Me.setWhenError
            tmpBtn.Index = i
            Me.Controls.Add(tmpBtn)
            Me.arrErrorBtns(i) = tmpBtn

            tmpX += 124
        Next
        
        tmpX = 10
        tmpY = 50

        For i = 1 To 16
            Dim n As New clsButton
            tmpName = i.ToString

            n.Monostable = False
            n.Font = Me.Font18
            n.Location = New System.Drawing.Point(tmpX, tmpY)
            n.Name = "btnSrc_" & tmpName
            n.Size = New System.Drawing.Size(85, 50)
            n.Text = ""
            n.Text_Align = clsButton.TextAlignType.MiddleCenter
            n.IMG_Normal = clsResources.getBitmap("btn_85x50_n")
            n.IMG_Active = clsResources.getBitmap("btn_85x50_a")
            n.IMG_Disabled = clsResources.getBitmap("btn_85x50_d")
            AddHandler n.Click, AddressOf Me.sourceSelect
            n.Index = (i - 1) << 24
            Me.Controls.Add(n)
            Me.arrSourceBtns(i - 1) = n

            tmpX += 90

            If i Mod 4 = 0 Then
                tmpX = 10
                tmpY += 54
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
        AddHandler Me.btnClose.Click, AddressOf Me.FormClose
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
        AddHandler Me.btnSnapShot.Click, AddressOf Me.SnapShotMe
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
        Me.btnSave = New mPhoton_S.mGraphicButton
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
        'frmTMP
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
    Friend labMin As clsLabel2
    Friend labMax As clsLabel2
    Friend labRange As clsLabel2
    Friend labError As clsLabel2
    Friend labSource As clsLabel2
    Friend labSourceType As clsLabel2
    Friend labVentilation As clsLabel2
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
End Class
