Option Strict Off
Option Explicit On
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmGSS
    Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        Font1.Dispose()
        Font2.Dispose()
        Font4.Dispose()

        inTimer.Dispose()
        MyBase.Dispose(Disposing)
    End Sub
    'Required by the Windows Form Designer
    Friend WithEvents btnClose As mStuff.mGraphicButton
    Friend WithEvents btnScrollUp As mStuff.mGraphicButton
    Friend WithEvents btnScrollDown As mStuff.mGraphicButton
    Friend WithEvents btnSnapShot As mStuff.mGraphicButton
    Friend WithEvents btnHelpShow As mStuff.mGraphicButton
    Friend WithEvents lblInfo As mStuff.mStretchPictbox
    Friend WithEvents DolnaBelka As mStuff.mStretchPictbox
    '
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    Private GSSbg As mStuff.clsLabel2
    Friend WithEvents labCaption_1 As mStuff.clsLabel2
    Friend WithEvents labCaption_2 As mStuff.clsLabel2
    Friend WithEvents labCaption_3 As mStuff.clsLabel2
    Friend WithEvents labCaption_4 As mStuff.clsLabel2
    Friend WithEvents labCaption_5 As mStuff.clsLabel2

    Friend WithEvents labNewPumpEfficiency As mStuff.clsLabel2
    Friend WithEvents labNewPumpEfficiency2 As mStuff.clsLabel2
    Friend WithEvents labNewDryerTemp As mStuff.clsLabel2
    Friend WithEvents labNewHoseTemp As mStuff.clsLabel2
    Friend WithEvents btnPump_Minus As mStuff.clsButton
    Friend WithEvents btnPump_Plus As mStuff.clsButton
    Friend WithEvents btnPump_Minus2 As mStuff.clsButton
    Friend WithEvents btnPump_Plus2 As mStuff.clsButton
    Friend WithEvents btnDryerTemp_Minus As mStuff.clsButton
    Friend WithEvents btnDryerTemp_Plus As mStuff.clsButton
    Friend WithEvents btnHoseTemp_Minus As mStuff.clsButton
    Friend WithEvents btnHoseTemp_Plus As mStuff.clsButton
    Friend WithEvents labStatus As mStuff.clsLabel2
    Friend WithEvents inTimer As System.Windows.Forms.Timer
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.SuspendLayout()

        'inTimer declaration
        Me.inTimer = New System.Windows.Forms.Timer
        Me.inTimer.Interval = 1000

        Me.GSSbg = New mStuff.clsLabel2
        Me.GSSbg.Size = New System.Drawing.Size(640, 380)
        Me.GSSbg.Location = New System.Drawing.Point(0, 0)
        Me.GSSbg.BackgroundImg = mStuff.clsResources.getBitmap("frmGSS_bg")

        Me.labCaption_1 = New mStuff.clsLabel2
        Me.labCaption_1.Font = Me.Font1
        Me.labCaption_1.TransparentBackground = True
        Me.labCaption_1.Location = New System.Drawing.Point(15, 10)
        Me.labCaption_1.Name = "labCaption_1"
        Me.labCaption_1.Size = New System.Drawing.Size(145, 30)
        Me.labCaption_1.Text = arrLang("frmGSS_010")

        Me.labCaption_2 = New mStuff.clsLabel2
        Me.labCaption_2.Font = Me.Font1
        Me.labCaption_2.TransparentBackground = True
        Me.labCaption_2.Location = New System.Drawing.Point(15, 66)
        Me.labCaption_2.Name = "labCaption_2"
        Me.labCaption_2.Size = New System.Drawing.Size(145, 30)
        Me.labCaption_2.Text = arrLang("frmGSS_011")

        Me.labCaption_3 = New mStuff.clsLabel2
        Me.labCaption_3.Font = Me.Font1
        Me.labCaption_3.TransparentBackground = True
        Me.labCaption_3.Location = New System.Drawing.Point(334, 10)
        Me.labCaption_3.Name = "labCaption_3"
        Me.labCaption_3.Size = New System.Drawing.Size(145, 30)
        Me.labCaption_3.Text = arrLang("frmGSS_003")

        Me.labCaption_4 = New mStuff.clsLabel2
        Me.labCaption_4.Font = Me.Font1
        Me.labCaption_4.TransparentBackground = True
        Me.labCaption_4.Location = New System.Drawing.Point(15, 117)
        Me.labCaption_4.Name = "labCaption_4"
        Me.labCaption_4.Size = New System.Drawing.Size(145, 30)
        Me.labCaption_4.Text = "GSS status:"

        Me.labCaption_5 = New mStuff.clsLabel2
        Me.labCaption_5.Font = Me.Font1
        Me.labCaption_5.TransparentBackground = True
        Me.labCaption_5.Location = New System.Drawing.Point(334, 66)
        Me.labCaption_5.Name = "labCaption_5"
        Me.labCaption_5.Size = New System.Drawing.Size(145, 30)
        Me.labCaption_5.Text = arrLang("frmGSS_014")

        Me.labNewPumpEfficiency = New mStuff.clsLabel2
        Me.labNewPumpEfficiency.TransparentBackground = False
        Me.labNewPumpEfficiency.BackColor = Color.FromArgb(214, 220, 221)
        Me.labNewPumpEfficiency.BeepON = True
        Me.labNewPumpEfficiency.Font = Me.Font4
        Me.labNewPumpEfficiency.Size = New Size(68, 34)
        Me.labNewPumpEfficiency.Location = New Point(523, 10)
        Me.labNewPumpEfficiency.Name = "labPompNew"
        Me.labNewPumpEfficiency.Text = "---"
        Me.labNewPumpEfficiency.TextAlign = mStuff.clsLabel2.TextAlignType.MiddleRight

        Me.labNewPumpEfficiency2 = New mStuff.clsLabel2
        Me.labNewPumpEfficiency2.TransparentBackground = False
        Me.labNewPumpEfficiency2.BackColor = Color.FromArgb(214, 220, 221)
        Me.labNewPumpEfficiency2.BeepON = True
        Me.labNewPumpEfficiency2.Font = Me.Font4
        Me.labNewPumpEfficiency2.Size = New Size(68, 34)
        Me.labNewPumpEfficiency2.Location = New Point(523, 66)
        Me.labNewPumpEfficiency2.Name = "labPompNew2"
        Me.labNewPumpEfficiency2.Text = "---"
        Me.labNewPumpEfficiency2.TextAlign = mStuff.clsLabel2.TextAlignType.MiddleRight

        Me.labNewDryerTemp = New mStuff.clsLabel2
        Me.labNewDryerTemp.TransparentBackground = False
        Me.labNewDryerTemp.BackColor = Color.FromArgb(214, 220, 221)
        Me.labNewDryerTemp.BeepON = True
        Me.labNewDryerTemp.Font = Me.Font4
        Me.labNewDryerTemp.Size = New Size(68, 34)
        Me.labNewDryerTemp.Location = New Point(203, 10)
        Me.labNewDryerTemp.Name = "labTempR1New"
        Me.labNewDryerTemp.Text = "---"
        Me.labNewDryerTemp.TextAlign = mStuff.clsLabel2.TextAlignType.MiddleRight

        Me.labNewHoseTemp = New mStuff.clsLabel2
        Me.labNewHoseTemp.TransparentBackground = False
        Me.labNewHoseTemp.BackColor = Color.FromArgb(214, 220, 221)
        Me.labNewHoseTemp.BeepON = True
        Me.labNewHoseTemp.Font = Me.Font4
        Me.labNewHoseTemp.Size = New Size(68, 34)
        Me.labNewHoseTemp.Location = New Point(203, 66)
        Me.labNewHoseTemp.Name = "labTempHoseNew"
        Me.labNewHoseTemp.Text = "---"
        Me.labNewHoseTemp.TextAlign = mStuff.clsLabel2.TextAlignType.MiddleRight

        Me.labStatus = New mStuff.clsLabel2
        Me.labStatus.TransparentBackground = False
        Me.labStatus.ForeColor = Color.White
        Me.labStatus.BackColor = Color.FromArgb(54, 54, 54)
        Me.labStatus.Font = FontFromLogFont(FontCN_14px_normal)
        Me.labStatus.Location = New Point(30, 150)
        Me.labStatus.Name = "labStatus"
        Me.labStatus.TextAlign = mStuff.clsLabel2.TextAlignType.TopLeft
        Me.labStatus.Size = New Size(570, 205)

        Me.btnPump_Minus = New mStuff.clsButton
        Me.btnPump_Minus.TransparentBackground = True
        Me.btnPump_Minus.IMG_Normal_Alpha = "btn_46x46_down_n"
        Me.btnPump_Minus.IMG_Normal_over_Alpha = "btn_46x46_down_p"
        Me.btnPump_Minus.Size = New Size(36, 36)
        Me.btnPump_Minus.Location = New Point(485, 10)
        Me.btnPump_Minus.Name = "btnMinus_Pomp"

        Me.btnPump_Plus = New mStuff.clsButton
        Me.btnPump_Plus.TransparentBackground = True
        Me.btnPump_Plus.IMG_Normal_Alpha = "btn_46x46_up_n"
        Me.btnPump_Plus.IMG_Normal_over_Alpha = "btn_46x46_up_p"
        Me.btnPump_Plus.Size = New Size(36, 36)
        Me.btnPump_Plus.Location = New Point(593, 10)
        Me.btnPump_Plus.Name = "btnPlus_Pomp"

        Me.btnPump_Minus2 = New mStuff.clsButton
        Me.btnPump_Minus2.TransparentBackground = True
        Me.btnPump_Minus2.IMG_Normal_Alpha = "btn_46x46_down_n"
        Me.btnPump_Minus2.IMG_Normal_over_Alpha = "btn_46x46_down_p"
        Me.btnPump_Minus2.Size = New Size(36, 36)
        Me.btnPump_Minus2.Location = New Point(485, 66)
        Me.btnPump_Minus2.Name = "btnMinus_Pomp"

        Me.btnPump_Plus2 = New mStuff.clsButton
        Me.btnPump_Plus2.TransparentBackground = True
        Me.btnPump_Plus2.IMG_Normal_Alpha = "btn_46x46_up_n"
        Me.btnPump_Plus2.IMG_Normal_over_Alpha = "btn_46x46_up_p"
        Me.btnPump_Plus2.Size = New Size(36, 36)
        Me.btnPump_Plus2.Location = New Point(593, 66)
        Me.btnPump_Plus2.Name = "btnPlus_Pomp"

        Me.btnDryerTemp_Minus = New mStuff.clsButton
        Me.btnDryerTemp_Minus.TransparentBackground = True
        Me.btnDryerTemp_Minus.IMG_Normal_Alpha = "btn_46x46_down_n"
        Me.btnDryerTemp_Minus.IMG_Normal_over_Alpha = "btn_46x46_down_p"
        Me.btnDryerTemp_Minus.Size = New Size(36, 36)
        Me.btnDryerTemp_Minus.Location = New Point(166, 10)
        Me.btnDryerTemp_Minus.Name = "btnMinus_PPomp"

        Me.btnDryerTemp_Plus = New mStuff.clsButton
        Me.btnDryerTemp_Plus.TransparentBackground = True
        Me.btnDryerTemp_Plus.IMG_Normal_Alpha = "btn_46x46_up_n"
        Me.btnDryerTemp_Plus.IMG_Normal_over_Alpha = "btn_46x46_up_p"
        Me.btnDryerTemp_Plus.IMG_Disabled_Alpha = "btn_46x46_down_d"
        Me.btnDryerTemp_Plus.Size = New Size(36, 36)
        Me.btnDryerTemp_Plus.Location = New Point(273, 10)
        Me.btnDryerTemp_Plus.Name = "btnPlus_PPomp"

        Me.btnHoseTemp_Minus = New mStuff.clsButton
        Me.btnHoseTemp_Minus.TransparentBackground = True
        Me.btnHoseTemp_Minus.IMG_Normal_Alpha = "btn_46x46_down_n"
        Me.btnHoseTemp_Minus.IMG_Normal_over_Alpha = "btn_46x46_down_p"
        Me.btnHoseTemp_Minus.IMG_Disabled_Alpha = "btn_46x46_down_d"
        Me.btnHoseTemp_Minus.Size = New Size(36, 36)
        Me.btnHoseTemp_Minus.Location = New Point(166, 65)
        Me.btnHoseTemp_Minus.Name = "btnPlus_PPomp"

        Me.btnHoseTemp_Plus = New mStuff.clsButton
        Me.btnHoseTemp_Plus.TransparentBackground = True
        Me.btnHoseTemp_Plus.IMG_Normal_Alpha = "btn_46x46_up_n"
        Me.btnHoseTemp_Plus.IMG_Normal_over_Alpha = "btn_46x46_up_p"
        Me.btnHoseTemp_Plus.Size = New Size(36, 36)
        Me.btnHoseTemp_Plus.Location = New Point(273, 65)
        Me.btnHoseTemp_Plus.Name = "btnPlus_PPomp"

        'spodni cudliky
        Me.btnClose = New mStuff.mGraphicButton
        btnClose.Name = "btnClose"
        btnClose.Text = ""
        btnClose.Location = New Point(0, 380)
        btnClose.Size = New Size(50, 50)
        btnClose.PlacementType = mStuff.PlacementType.ONLY_ICO
        btnClose.IcoFilePath = "btn_46x46_cancel"
        AddHandler btnClose.Click, AddressOf FormClose

        Me.btnScrollUp = New mStuff.mGraphicButton
        btnScrollUp.Name = "btnScrollUp"
        btnScrollUp.Text = ""
        btnScrollUp.Location = New Point(590, 380)
        btnScrollUp.Size = New Size(50, 50)
        btnScrollUp.PlacementType = mStuff.PlacementType.ONLY_ICO
        btnScrollUp.IcoFilePath = "ico_46x46_up"
        btnScrollUp.GreyedIcoFilePath = "ico_46x46_up_OFF"
        btnScrollUp.Enabled = False

        Me.btnScrollDown = New mStuff.mGraphicButton
        btnScrollDown.Name = "btnScrollDown"
        btnScrollDown.Text = ""
        btnScrollDown.Location = New Point(540, 380)
        btnScrollDown.Size = New Size(50, 50)
        btnScrollDown.PlacementType = mStuff.PlacementType.ONLY_ICO
        btnScrollDown.IcoFilePath = "ico_46x46_down"
        btnScrollDown.GreyedIcoFilePath = "ico_46x46_down_OFF"
        btnScrollDown.Enabled = False

        Me.btnSnapShot = New mStuff.mGraphicButton
        btnSnapShot.Name = "btnSnapShot"
        btnSnapShot.Text = ""
        btnSnapShot.Location = New Point(490, 380)
        btnSnapShot.Size = New Size(50, 50)
        btnSnapShot.PlacementType = mStuff.PlacementType.ONLY_ICO
        btnSnapShot.IcoFilePath = "ico_46x46_snapshot"
        AddHandler btnSnapShot.Click, AddressOf SnapShotMe

        Me.btnHelpShow = New mStuff.mGraphicButton
        btnHelpShow.Name = "btnHelpShow"
        btnHelpShow.Text = ""
        btnHelpShow.Location = New Point(440, 380)
        btnHelpShow.Size = New Size(50, 50)
        btnHelpShow.PlacementType = mStuff.PlacementType.ONLY_ICO
        btnHelpShow.IcoFilePath = "ico_46x46_help"
        AddHandler btnHelpShow.Click, AddressOf ShowScreenHelp

        Me.lblInfo = New mStuff.mStretchPictbox
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.MainText = ""
        Me.lblInfo.MainFont = Me.Font2
        Me.lblInfo.TextAlign = mStuff.mStretchPictbox.TextAlignType.TopLeft
        Me.lblInfo.Size = New System.Drawing.Size(340, 50)
        Me.lblInfo.Location = New System.Drawing.Point(100, 380)
        Me.lblInfo.Image = mStuff.clsResources.getBitmap("bg_menuBar")

        Me.DolnaBelka = New mStuff.mStretchPictbox
        Me.DolnaBelka.Name = "DolnaBelka"
        Me.DolnaBelka.Location = New System.Drawing.Point(0, 380)
        Me.DolnaBelka.Size = New System.Drawing.Size(640, 50)
        Me.DolnaBelka.Image = mStuff.clsResources.getBitmap("bg_menuBar")

        '
        'frmGSS
        '
        Me.Name = "frmGSS"
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(0, 50)
        Me.ClientSize = New System.Drawing.Size(640, 430)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.BackColor = Color.FromArgb(140, 174, 198)


        GSSbg.Controls.Add(Me.btnPump_Minus)
        GSSbg.Controls.Add(Me.btnPump_Plus)
        GSSbg.Controls.Add(Me.btnPump_Minus2)
        GSSbg.Controls.Add(Me.btnPump_Plus2)
        GSSbg.Controls.Add(Me.btnHoseTemp_Minus)
        GSSbg.Controls.Add(Me.btnHoseTemp_Plus)
        GSSbg.Controls.Add(Me.labCaption_5)
        GSSbg.Controls.Add(Me.labCaption_4)
        GSSbg.Controls.Add(Me.labCaption_3)
        GSSbg.Controls.Add(Me.labCaption_2)
        GSSbg.Controls.Add(Me.labCaption_1)
        GSSbg.Controls.Add(Me.labNewPumpEfficiency)
        GSSbg.Controls.Add(Me.labNewPumpEfficiency2)
        GSSbg.Controls.Add(Me.labNewDryerTemp)
        GSSbg.Controls.Add(Me.labNewHoseTemp)
        GSSbg.Controls.Add(Me.labStatus)
        Me.Controls.Add(Me.GSSbg)

        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.btnScrollUp)
        Me.Controls.Add(Me.btnScrollDown)
        Me.Controls.Add(Me.btnSnapShot)
        Me.Controls.Add(Me.btnHelpShow)
        Me.Controls.Add(Me.lblInfo)
        Me.Controls.Add(Me.DolnaBelka)
        Me.ResumeLayout(False)
    End Sub
#End Region
End Class
