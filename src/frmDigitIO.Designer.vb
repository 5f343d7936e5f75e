Imports mPhoton_S.clsDigitIO
Imports mPhoton_S.GlobalVariables
Imports mPhoton_S.clsResources
Imports mPhoton_S.modMain

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDigitIO
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        
        MyBase.Dispose(disposing)
        fntHeader.Dispose()
        fntContent.Dispose()
        fntInfo.Dispose()

    End Sub
    Friend lblIOtype As mPhoton_S.clsLabel2
    Friend cbIOtype As System.Windows.Forms.ComboBox
    Friend lblIOnumber As mPhoton_S.clsLabel2
    Friend cbIOnumber As System.Windows.Forms.ComboBox
    Friend InputsPanel_1 As mPhoton_S.clsLabel2
    Friend InputsPanel_2 As mPhoton_S.clsLabel2
    Friend bgInFunctions As mPhoton_S.clsLabel2
    Friend bgInPolarity As mPhoton_S.clsLabel2
    Friend btnPolarity_1 As mPhoton_S.clsButton
    Friend btnPolarity_2 As mPhoton_S.clsButton
    Friend OutputsPanel As mPhoton_S.clsLabel2
    Friend bgOutSignals As mPhoton_S.clsLabel2
    Friend cbTriggerSrc As System.Windows.Forms.ComboBox
    Friend lblTriggerSrc As mPhoton_S.clsLabel2
    Friend lblSrcV1 As mPhoton_S.clsLabel2
    Friend lblSrcV2 As mPhoton_S.clsLabel2
    Friend txtTriggerSrc As mPhoton_S.clsLabel2
    Friend txtSrcV1 As mPhoton_S.clsLabel2
    Friend txtSrcV2 As mPhoton_S.clsLabel2
    Friend picOutPol As System.Windows.Forms.PictureBox
    Friend lblOutPolarity As mPhoton_S.clsLabel2
    Friend lblOutPolarityInfo As mPhoton_S.clsLabel2
    Friend btnClose As mPhoton_S.mGraphicButton
    Friend btnZeroing As mPhoton_S.mGraphicButton
    Friend btnSnapShot As mPhoton_S.mGraphicButton
    Friend btnHelpShow As mPhoton_S.mGraphicButton
    Friend btnSave As mPhoton_S.mGraphicButton
    Friend lblInfo As mPhoton_S.clsLabel2
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblIOnumber = New mPhoton_S.clsLabel2
        Me.lblIOnumber.Size = New System.Drawing.Size(300, 40)
        Me.lblIOnumber.Location = New System.Drawing.Point(10, 9)
        Me.lblIOnumber.Font = fntHeader
        Me.lblIOnumber.TextMarginLeft = 4
        Me.lblIOnumber.Name = "lblIOnumber"
        Me.lblIOnumber.Text = arrLang("frmDigitIO_002")
        Me.lblIOnumber.BackgroundImg = getBitmap("frmIRInfo_field_300x40")

        Me.cbIOnumber = New ComboBox
        Me.cbIOnumber.Name = "cbIOnumber"
        Me.cbIOnumber.BackColor = clrParametryTloEdit
        Me.cbIOnumber.Font = fntContent
        Me.cbIOnumber.Size = New Size(106, 27)
        Me.cbIOnumber.Location = New Point(197, 15)
        Me.cbIOnumber.Items.Add("#0")
        Me.cbIOnumber.Items.Add("#1")
        Me.cbIOnumber.Items.Add("#2")
        Me.cbIOnumber.Items.Add("#3")
        Me.cbIOnumber.Items.Add("#4")
        Me.cbIOnumber.Items.Add("#5")
        Me.cbIOnumber.Items.Add("#6")
        Me.cbIOnumber.Items.Add("#7")
        Me.cbIOnumber.SelectedIndex = 0
        AddHandler Me.cbIOnumber.SelectedIndexChanged, AddressOf cbIOnumber_Changed

        Me.lblIOtype = New mPhoton_S.clsLabel2
        Me.lblIOtype.Size = New System.Drawing.Size(300, 40)
        Me.lblIOtype.Location = New System.Drawing.Point(330, 9)
        Me.lblIOtype.Font = fntHeader
        Me.lblIOtype.TextMarginLeft = 4
        Me.lblIOtype.Name = "lblIOtype"
        Me.lblIOtype.Text = arrLang("frmDigitIO_003")
        Me.lblIOtype.BackgroundImg = getBitmap("frmIRInfo_field_300x40")

        Me.cbIOtype = New ComboBox
        Me.cbIOtype.Name = "cbIOtype"
        Me.cbIOtype.BackColor = clrParametryTloEdit
        Me.cbIOtype.Font = fntContent
        Me.cbIOtype.Size = New Size(106, 27)
        Me.cbIOtype.Location = New Point(517, 15)
        Me.cbIOtype.Items.Add(arrLang("frmDigitIO_006"))
        Me.cbIOtype.Items.Add(arrLang("frmDigitIO_007"))
        AddHandler Me.cbIOtype.SelectedIndexChanged, AddressOf cbIOtype_Changed

        Me.InputsPanel_1 = New clsLabel2
        Me.InputsPanel_1.Size = New Size(620, 210)
        Me.InputsPanel_1.Location = New Point(10, 58)
        Me.InputsPanel_1.Font = fntHeader
        Me.InputsPanel_1.TextMarginLeft = 4
        Me.InputsPanel_1.TextMarginTop = 4
        Me.InputsPanel_1.TextAlign = clsLabel2.TextAlignType.TopLeft
        Me.InputsPanel_1.Name = "InputsPanel_1"
        Me.InputsPanel_1.Text = arrLang("frmDigitIO_004")
        Me.InputsPanel_1.Visible = False
        Me.InputsPanel_1.BackgroundImg = getBitmap("bg_620x210")

        Me.InputsPanel_2 = New clsLabel2
        Me.InputsPanel_2.Size = New Size(620, 95)
        Me.InputsPanel_2.Location = New Point(10, 276)
        Me.InputsPanel_2.Font = fntHeader
        Me.InputsPanel_2.TextMarginLeft = 4
        Me.InputsPanel_2.TextMarginTop = 4
        Me.InputsPanel_2.TextAlign = clsLabel2.TextAlignType.TopLeft
        Me.InputsPanel_2.Name = "InputsPanel_2"
        Me.InputsPanel_2.Text = arrLang("frmDigitIO_008")
        Me.InputsPanel_2.Visible = False
        Me.InputsPanel_2.BackgroundImg = getBitmap("bg_620x95")

        Dim i, j, a, b As Integer
        For i = 0 To visibleInFunctions.Length - 1 'functions
            If i = 0 Then
                b = 20
            ElseIf i = 3 Then
                b = 330 : j = 0
            End If
            a = 45 + (40 * j)

            Dim buttonFunciont As New clsButton
            buttonFunciont.Size = New Size(200, 24)
            buttonFunciont.Location = New Point(b, a)
            buttonFunciont.Font = fntContent
            buttonFunciont.Monostable = False
            buttonFunciont.TransparentBackground = True
            buttonFunciont.Name = "btnFunc_" & i.ToString
            buttonFunciont.Index = i
            buttonFunciont.TextMarginLeft = 28
            buttonFunciont.Text = arrLang("frmDigitIF_" & visibleInFunctions(i))
            buttonFunciont.Text_Align = clsButton.TextAlignType.MiddleLeft
            buttonFunciont.IMG_Normal_Alpha = "RadioBtn_Off"
            buttonFunciont.IMG_Active_Alpha = "RadioBtn_On"
            AddHandler buttonFunciont.Click, AddressOf btnFunction_Click
            Me.InputsPanel_1.Controls.Add(buttonFunciont)
            functionsBtns(i) = buttonFunciont

            j = j + 1
        Next

        Me.btnPolarity_1 = New clsButton
        Me.btnPolarity_1.Size = New Size(200, 24)
        Me.btnPolarity_1.Location = New Point(20, 45)
        Me.btnPolarity_1.Font = fntContent
        Me.btnPolarity_1.Monostable = False
        Me.btnPolarity_1.TransparentBackground = True
        Me.btnPolarity_1.Name = "btnPolarity_1"
        Me.btnPolarity_1.Index = 0
        Me.btnPolarity_1.TextMarginLeft = 28
        Me.btnPolarity_1.Text = arrLang("frmDigitIO_010")
        Me.btnPolarity_1.Text_Align = clsButton.TextAlignType.MiddleLeft
        Me.btnPolarity_1.IMG_Normal_Alpha = "RadioBtn_Off"
        Me.btnPolarity_1.IMG_Active_Alpha = "RadioBtn_On"
        AddHandler Me.btnPolarity_1.Click, AddressOf btnPolarity_Click
        Me.InputsPanel_2.Controls.Add(Me.btnPolarity_1)
        polarityBtns(0) = Me.btnPolarity_1

        Me.btnPolarity_2 = New clsButton
        Me.btnPolarity_2.Size = New Size(200, 24)
        Me.btnPolarity_2.Location = New Point(330, 45)
        Me.btnPolarity_2.Font = fntContent
        Me.btnPolarity_2.Monostable = False
        Me.btnPolarity_2.TransparentBackground = True
        Me.btnPolarity_2.Name = "btnPolarity_2"
        Me.btnPolarity_2.Index = 1
        Me.btnPolarity_2.TextMarginLeft = 28
        Me.btnPolarity_2.Text = arrLang("frmDigitIO_011")
        Me.btnPolarity_2.Text_Align = clsButton.TextAlignType.MiddleLeft
        Me.btnPolarity_2.IMG_Normal_Alpha = "RadioBtn_Off"
        Me.btnPolarity_2.IMG_Active_Alpha = "RadioBtn_On"
        AddHandler Me.btnPolarity_2.Click, AddressOf btnPolarity_Click
        Me.InputsPanel_2.Controls.Add(Me.btnPolarity_2)
        polarityBtns(1) = Me.btnPolarity_2

        Me.OutputsPanel = New clsLabel2
        Me.OutputsPanel.Size = New Size(620, 310)
        Me.OutputsPanel.Location = New Point(10, 58)
        Me.OutputsPanel.Font = fntHeader
        Me.OutputsPanel.TextMarginLeft = 4
        Me.OutputsPanel.TextMarginTop = 4
        Me.OutputsPanel.TextAlign = clsLabel2.TextAlignType.TopLeft
        Me.OutputsPanel.Name = "OutputsPanel"
        Me.OutputsPanel.Text = arrLang("frmDigitIO_005")
        Me.OutputsPanel.Visible = False
        Me.OutputsPanel.BackgroundImg = getBitmap("frmDigitIO_bgOutputs")

        For i = 0 To visibleOutSignals.Length - 2 'signals
            If i = 0 Then
                b = 20 : j = 0
            ElseIf i = 4 Then
                b = 330 : j = 0
            End If
            a = 45 + (25 * j)

            Dim buttonSignal As New clsButton
            buttonSignal.Size = New Size(200, 24)
            buttonSignal.Location = New Point(b, a)
            buttonSignal.Font = fntContent
            buttonSignal.Monostable = False
            buttonSignal.TransparentBackground = True
            buttonSignal.Name = "btnSignal_" & i.ToString
            buttonSignal.Index = i
            buttonSignal.TextMarginLeft = 28
            buttonSignal.Text = arrLang("frmDigitOS_" & visibleOutSignals(i))
            buttonSignal.Text_Align = clsButton.TextAlignType.MiddleLeft
            buttonSignal.IMG_Normal_Alpha = "RadioBtn_Off"
            buttonSignal.IMG_Active_Alpha = "RadioBtn_On"
            AddHandler buttonSignal.Click, AddressOf btnSignal_Click
            Me.OutputsPanel.Controls.Add(buttonSignal)
            Me.signalsBtns(i) = buttonSignal
            j = j + 1
        Next

        i = visibleOutSignals.Length - 1
        Dim buttonSignal2 As New clsButton
        buttonSignal2.Size = New Size(200, 24)
        buttonSignal2.Location = New Point(20, 155)
        buttonSignal2.Font = fntContent
        buttonSignal2.Monostable = False
        buttonSignal2.TransparentBackground = True
        buttonSignal2.Name = "btnSignal_6"
        buttonSignal2.Index = i
        buttonSignal2.TextMarginLeft = 28
        buttonSignal2.Text = arrLang("frmDigitOS_" & visibleOutSignals(i))
        buttonSignal2.Text_Align = clsButton.TextAlignType.MiddleLeft
        buttonSignal2.IMG_Normal_Alpha = "RadioBtn_Off"
        buttonSignal2.IMG_Active_Alpha = "RadioBtn_On"
        AddHandler buttonSignal2.Click, AddressOf btnSignal_Click
        Me.OutputsPanel.Controls.Add(buttonSignal2)
        Me.signalsBtns(i) = buttonSignal2

        Me.lblTriggerSrc = New mPhoton_S.clsLabel2
        Me.lblTriggerSrc.Size = New System.Drawing.Size(170, 24)
        Me.lblTriggerSrc.Location = New System.Drawing.Point(20, 195)
        Me.lblTriggerSrc.Font = fntContent
        Me.lblTriggerSrc.Name = "lblTriggerSrc"
        Me.lblTriggerSrc.Text = arrLang("frmDigitIO_013")
        Me.lblTriggerSrc.TransparentBackground = True
        Me.OutputsPanel.Controls.Add(Me.lblTriggerSrc)

        Me.txtTriggerSrc = New mPhoton_S.clsLabel2
        Me.txtTriggerSrc.Size = New System.Drawing.Size(98, 28)
        Me.txtTriggerSrc.Location = New System.Drawing.Point(196, 192)
        Me.txtTriggerSrc.Font = fntContent
        Me.txtTriggerSrc.Name = "txtTriggerSrc"
        Me.txtTriggerSrc.Text = "---"
        Me.txtTriggerSrc.TextAlign = clsLabel2.TextAlignType.MiddleRight
        Me.txtTriggerSrc.TransparentBackground = True
        Me.OutputsPanel.Controls.Add(Me.txtTriggerSrc)
        AddHandler Me.txtTriggerSrc.Click, AddressOf txtTriggerSrc_Click

        Me.lblSrcV1 = New mPhoton_S.clsLabel2
        Me.lblSrcV1.Size = New System.Drawing.Size(170, 24)
        Me.lblSrcV1.Location = New System.Drawing.Point(20, 235)
        Me.lblSrcV1.Font = fntContent
        Me.lblSrcV1.Name = "lblSrcV1"
        Me.lblSrcV1.Text = arrLang("frmDigitIO_014")
        Me.lblSrcV1.TransparentBackground = True
        Me.OutputsPanel.Controls.Add(Me.lblSrcV1)

        Me.txtSrcV1 = New mPhoton_S.clsLabel2
        Me.txtSrcV1.Size = New System.Drawing.Size(98, 28)
        Me.txtSrcV1.Location = New System.Drawing.Point(196, 232)
        Me.txtSrcV1.BackColor = Me.clrParametryTloEdit
        Me.txtSrcV1.Font = fntContent
        Me.txtSrcV1.Name = "txtSrcV1"
        Me.txtSrcV1.Text = "---"
        Me.txtSrcV1.TextAlign = clsLabel2.TextAlignType.MiddleRight
        Me.txtSrcV1.TransparentBackground = False
        Me.OutputsPanel.Controls.Add(Me.txtSrcV1)
        AddHandler Me.txtSrcV1.Click, AddressOf txtSrcV1_Click

        Me.lblSrcV2 = New mPhoton_S.clsLabel2
        Me.lblSrcV2.Size = New System.Drawing.Size(170, 24)
        Me.lblSrcV2.Location = New System.Drawing.Point(20, 275)
        Me.lblSrcV2.Font = fntContent
        Me.lblSrcV2.Name = "lblSrcV2"
        Me.lblSrcV2.Text = arrLang("frmDigitIO_015")
        Me.lblSrcV2.TransparentBackground = True
        Me.OutputsPanel.Controls.Add(Me.lblSrcV2)

        Me.txtSrcV2 = New mPhoton_S.clsLabel2
        Me.txtSrcV2.Size = New System.Drawing.Size(98, 28)
        Me.txtSrcV2.Location = New System.Drawing.Point(196, 272)
        Me.txtSrcV2.BackColor = Me.clrParametryTloEdit
        Me.txtSrcV2.Font = fntContent
        Me.txtSrcV2.Name = "txtSrcV2"
        Me.txtSrcV2.Text = "---"
        Me.txtSrcV2.TextAlign = clsLabel2.TextAlignType.MiddleRight
        Me.txtSrcV2.TransparentBackground = False
        Me.OutputsPanel.Controls.Add(Me.txtSrcV2)
        AddHandler Me.txtSrcV2.Click, AddressOf txtSrcV2_Click

        Me.lblOutPolarity = New mPhoton_S.clsLabel2
        Me.lblOutPolarity.Size = New System.Drawing.Size(200, 24)
        Me.lblOutPolarity.Location = New System.Drawing.Point(330, 155)
        Me.lblOutPolarity.Font = fntContent
        Me.lblOutPolarity.Name = "lblOutPolarity"
        Me.lblOutPolarity.Text = arrLang("frmDigitIO_009")
        Me.lblOutPolarity.TransparentBackground = True
        Me.OutputsPanel.Controls.Add(Me.lblOutPolarity)

        Me.lblOutPolarityInfo = New mPhoton_S.clsLabel2
        Me.lblOutPolarityInfo.Size = New System.Drawing.Size(120, 24)
        Me.lblOutPolarityInfo.Location = New System.Drawing.Point(330, 172)
        Me.lblOutPolarityInfo.Font = fntInfo
        Me.lblOutPolarityInfo.Name = "lblOutPolarityInfo"
        Me.lblOutPolarityInfo.Text = arrLang("frmDigitIO_012")
        Me.lblOutPolarityInfo.TransparentBackground = True
        Me.OutputsPanel.Controls.Add(Me.lblOutPolarityInfo)

        Me.picOutPol = New PictureBox
        Me.picOutPol.Size = New Size(245, 95)
        Me.picOutPol.Location = New Point(342, 204)
        Me.picOutPol.Image = getBitmap("frmDigitIO_OutPol_1")
        AddHandler Me.picOutPol.Click, AddressOf picOutPol_Click
        Me.OutputsPanel.Controls.Add(Me.picOutPol)

        Me.Controls.Add(Me.cbIOtype)
        Me.Controls.Add(Me.lblIOtype)
        Me.Controls.Add(Me.cbIOnumber)
        Me.Controls.Add(Me.lblIOnumber)
        Me.Controls.Add(Me.OutputsPanel)
        Me.Controls.Add(Me.InputsPanel_1)
        Me.Controls.Add(Me.InputsPanel_2)

        '------------------------------------------------------------------------
        Me.btnClose = New mGraphicButton
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Location = New System.Drawing.Point(0, 380)
        Me.btnClose.Size = New System.Drawing.Size(50, 50)
        Me.btnClose.PlacementType = PlacementType.ONLY_ICO
        Me.btnClose.IcoFilePath = "btn_46x46_cancel"
        AddHandler Me.btnClose.Click, AddressOf FormClose

        Me.btnZeroing = New mGraphicButton
        Me.btnZeroing.Name = "btnZeroing"
        Me.btnZeroing.Location = New System.Drawing.Point(590, 380)
        Me.btnZeroing.Size = New System.Drawing.Size(50, 50)
        Me.btnZeroing.PlacementType = PlacementType.ONLY_ICO
        Me.btnZeroing.IcoFilePath = "ico_46x46_zeroing"
        Me.btnZeroing.GreyedIcoFilePath = "ico_46x46_zeroing_Off"

        Me.btnSave = New mGraphicButton
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Location = New System.Drawing.Point(540, 380)
        Me.btnSave.Size = New System.Drawing.Size(50, 50)
        Me.btnSave.PlacementType = PlacementType.ONLY_ICO
        Me.btnSave.IcoFilePath = "btn_Save"
        Me.btnSave.GreyedIcoFilePath = "ico_46x46_save_OFF"
        AddHandler Me.btnSave.Click, AddressOf btnSave_Click

        Me.btnSnapShot = New mGraphicButton
        Me.btnSnapShot.Name = "btnSnapShot"
        Me.btnSnapShot.Location = New System.Drawing.Point(490, 380)
        Me.btnSnapShot.Size = New System.Drawing.Size(50, 50)
        Me.btnSnapShot.PlacementType = PlacementType.ONLY_ICO
        Me.btnSnapShot.IcoFilePath = "ico_46x46_snapshot"
        AddHandler Me.btnSnapShot.Click, AddressOf SnapShotMe

        Me.btnHelpShow = New mGraphicButton
        Me.btnHelpShow.Name = "btnHelpShow"
        Me.btnHelpShow.Location = New System.Drawing.Point(440, 380)
        Me.btnHelpShow.Size = New System.Drawing.Size(50, 50)
        Me.btnHelpShow.PlacementType = PlacementType.ONLY_ICO
        Me.btnHelpShow.IcoFilePath = "ico_46x46_help"
        AddHandler Me.btnHelpShow.Click, AddressOf ShowScreenHelp

        Me.lblInfo = New mPhoton_S.clsLabel2
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Font = FontFromLogFont(Font_12px_bold)
        Me.lblInfo.TextAlign = clsLabel2.TextAlignType.TopLeft
        Me.lblInfo.TextMarginLeft = 53
        Me.lblInfo.Size = New System.Drawing.Size(640, 50)
        Me.lblInfo.Location = New System.Drawing.Point(0, 380)
        Me.lblInfo.BackgroundImg = getBitmap("bg_naviBar_1_4")

        ' 
        'frmDigitIO
        ' 
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(113, Byte), Integer), CType(CType(147, Byte), Integer), CType(CType(174, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(640, 430)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.btnZeroing)
        Me.Controls.Add(Me.btnSnapShot)
        Me.Controls.Add(Me.btnHelpShow)
        Me.Controls.Add(Me.lblInfo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(0, 50)
        Me.Name = "frmDigitIO"
        Me.Text = GlobalVariables.arrLang("frmDigitIO_001")
        Me.ResumeLayout(False)

    End Sub
End Class
