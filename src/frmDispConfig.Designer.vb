<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDispConfig
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If

        If Belka_150x50_on IsNot Nothing Then Belka_150x50_on.Dispose()
        If Belka_150x54_on IsNot Nothing Then Belka_150x54_on.Dispose()
        If Belka_150x50_off IsNot Nothing Then Belka_150x50_off.Dispose()
        If Belka_150x54_off IsNot Nothing Then Belka_150x54_off.Dispose()
        If Belka_150x54_disabled IsNot Nothing Then Belka_150x54_disabled.Dispose()
        If Belka_150x50_disabled IsNot Nothing Then Belka_150x50_disabled.Dispose()
        If disposing Then
            For Each tbl As clsButton() In {tblCompGases, tblToxGases, tblAmbVariables, tblBurnParameters, tblIntVariables, tblExtVariables, tblToxResType, tblVacat}
                If tbl IsNot Nothing Then
                    For Each btn As clsButton In tbl
                        If btn IsNot Nothing AndAlso btn.Font IsNot Nothing Then btn.Font.Dispose()
                    Next
                End If
            Next
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.btnUp = New mPhoton_S.mGraphicButton()
        Me.btnDown = New mPhoton_S.mGraphicButton()
        Me.btnClose = New mPhoton_S.mGraphicButton()
        Me.btnSave = New mPhoton_S.mGraphicButton()
        Me.btnHelp = New mPhoton_S.mGraphicButton()
        Me.btnSnapShoot = New mPhoton_S.mGraphicButton()
        Me.DolnaBelka = New mPhoton_S.clsLabel2()
        Me.HelpInfo = New mPhoton_S.clsLabel2()
        Me.btnCompGases = New mPhoton_S.clsButton()
        Me.btnToxGases = New mPhoton_S.clsButton()
        Me.btnAmbVariables = New mPhoton_S.clsButton()
        Me.btnBurnParameters = New mPhoton_S.clsButton()
        Me.btnIntVariables = New mPhoton_S.clsButton()
        Me.btnExtVariables = New mPhoton_S.clsButton()
        Me.btnVacat = New mPhoton_S.clsButton()
        Me.SuspendLayout()
        '
        'Belka_150x50_off
        '
        Me.Belka_150x50_off = clsResources.getBitmap("btn_150x50_Up")
        '
        'Belka_150x50_disabled
        '
        Me.Belka_150x50_disabled = clsResources.getBitmap("btn_150x50_Disabled")
        '
        'Belka_150x50_on
        '
        Me.Belka_150x50_on = clsResources.getBitmap("btn_150x50_Down")
        '
        'Belka_150x54_off
        '
        Me.Belka_150x54_off = clsResources.getBitmap("btn_150x54_Up")
        '
        'Belka_150x54_disabled
        '
        Me.Belka_150x54_disabled = clsResources.getBitmap("btn_150x54_Disabled")
        '
        'Belka_150x54_on
        '
        Me.Belka_150x54_on = clsResources.getBitmap("btn_150x54_Down")
        '
        'btnUp
        '
        Me.btnUp.Name = "btnUp"
        Me.btnUp.Text = ""
        Me.btnUp.Location = New System.Drawing.Point(540, 380)
        Me.btnUp.Size = New System.Drawing.Size(50, 50)
        Me.btnUp.PlacementType = mPhoton_S.PlacementType.ONLY_ICO
        Me.btnUp.IcoFilePath = "ico_46x46_up"
        AddHandler Me.btnUp.Click, AddressOf Me.btnUp_Click
        '
        'btnDown
        '
        Me.btnDown.Name = "btnDown"
        Me.btnDown.Text = ""
        Me.btnDown.Location = New System.Drawing.Point(590, 380)
        Me.btnDown.Size = New System.Drawing.Size(50, 50)
        Me.btnDown.PlacementType = mPhoton_S.PlacementType.ONLY_ICO
        Me.btnDown.IcoFilePath = "ico_46x46_down"
        AddHandler Me.btnDown.Click, AddressOf Me.btnDown_Click
        '
        'btnHelp
        '
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Text = ""
        Me.btnHelp.Location = New System.Drawing.Point(440, 380)
        Me.btnHelp.Size = New System.Drawing.Size(50, 50)
        Me.btnHelp.PlacementType = mPhoton_S.PlacementType.ONLY_ICO
        Me.btnHelp.IcoFilePath = "ico_46x46_help"
        AddHandler Me.btnHelp.Click, AddressOf Me.FormClose
        '
        'btnSnapShoot
        '
        Me.btnSnapShoot.Name = "btnSnapShoot"
        Me.btnSnapShoot.Text = ""
        Me.btnSnapShoot.Location = New System.Drawing.Point(490, 380)
        Me.btnSnapShoot.Size = New System.Drawing.Size(50, 50)
        Me.btnSnapShoot.PlacementType = mPhoton_S.PlacementType.ONLY_ICO
        Me.btnSnapShoot.IcoFilePath = "ico_46x46_snapshot"
        AddHandler Me.btnSnapShoot.Click, AddressOf Me.SnapShotMe
        '
        'btnSave
        '
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Text = ""
        Me.btnSave.Location = New System.Drawing.Point(390, 380)
        Me.btnSave.Size = New System.Drawing.Size(50, 50)
        Me.btnSave.PlacementType = mPhoton_S.PlacementType.ONLY_ICO
        Me.btnSave.IcoFilePath = "btn_Save"
        Me.btnSave.GreyedIcoFilePath = "ico_46x46_save_OFF"
        Me.btnSave.Enabled = False
        AddHandler Me.btnSave.Click, AddressOf Me.FormClose
        '
        'btnClose
        '
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Text = ""
        Me.btnClose.Location = New System.Drawing.Point(0, 380)
        Me.btnClose.Size = New System.Drawing.Size(50, 50)
        Me.btnClose.PlacementType = mPhoton_S.PlacementType.ONLY_ICO
        Me.btnClose.IcoFilePath = "btn_46x46_cancel"
        AddHandler Me.btnClose.Click, AddressOf Me.FormClose
        '
        'DolnaBelka
        '
        Me.DolnaBelka.Name = "DolnaBelka"
        Me.DolnaBelka.Location = New System.Drawing.Point(0, 380)
        Me.DolnaBelka.Size = New System.Drawing.Size(640, 50)
        Me.DolnaBelka.BackgroundImg = clsResources.getBitmap("bg_naviBar_1_5")
        Me.DolnaBelka.Font = FontFromLogFont(GlobalVariables.Font_14px_normal)
        Me.DolnaBelka.TextAlign = clsLabel2.TextAlignType.TopLeft
        '
        'HelpInfo
        '
        Me.HelpInfo.Name = "HelpInfo"
        Me.HelpInfo.Location = New System.Drawing.Point(50, 0)
        Me.HelpInfo.Size = New System.Drawing.Size(330, 50)
        Me.HelpInfo.BackColor = System.Drawing.Color.FromArgb(CType(CType(106, Byte), Integer), CType(CType(148, Byte), Integer), CType(CType(178, Byte), Integer))
        Me.HelpInfo.TextMarginLeft = 3
        Me.HelpInfo.TextAlign = clsLabel2.TextAlignType.TopLeft
        Me.HelpInfo.Font = FontFromLogFont(GlobalVariables.Font_12px_bold)
        Me.DolnaBelka.Controls.Add(Me.HelpInfo)
        '
        'btnCompGases
        '
        Me.btnCompGases.Location = New System.Drawing.Point(0, 0)
        Me.btnCompGases.Name = "btnContGases"
        Me.btnCompGases.Size = New System.Drawing.Size(150, 54)
        Me.btnCompGases.TabIndex = 1
        Me.btnCompGases.Text = CStr(GlobalVariables.arrLang.Item("frmDispConfig_001"))
        Me.btnCompGases.Monostable = False
        Me.btnCompGases.IMG_Active = Me.Belka_150x54_on
        Me.btnCompGases.IMG_Normal = Me.Belka_150x54_off
        Me.btnCompGases.Font = FontFromLogFont(GlobalVariables.Font_14px_bold)
        AddHandler Me.btnCompGases.Click, AddressOf Me.btnCompGases_Click
        '
        'btnToxGases
        '
        Me.btnToxGases.Location = New System.Drawing.Point(0, 54)
        Me.btnToxGases.Name = "btnToxGases"
        Me.btnToxGases.Size = New System.Drawing.Size(150, 54)
        Me.btnToxGases.TabIndex = 2
        Me.btnToxGases.Text = CStr(GlobalVariables.arrLang.Item("frmDispConfig_002"))
        Me.btnToxGases.Monostable = False
        Me.btnToxGases.IMG_Active = Me.Belka_150x54_on
        Me.btnToxGases.IMG_Normal = Me.Belka_150x54_off
        Me.btnToxGases.Font = FontFromLogFont(GlobalVariables.Font_14px_bold)
        AddHandler Me.btnToxGases.Click, AddressOf Me.btnToxGases_Click
        '
        'btnAmbVariables
        '
        Me.btnAmbVariables.Location = New System.Drawing.Point(0, 108)
        Me.btnAmbVariables.Name = "btnAmbVaraibles"
        Me.btnAmbVariables.Size = New System.Drawing.Size(150, 54)
        Me.btnAmbVariables.TabIndex = 3
        Me.btnAmbVariables.Text = CStr(GlobalVariables.arrLang.Item("frmDispConfig_003"))
        Me.btnAmbVariables.Monostable = False
        Me.btnAmbVariables.IMG_Active = Me.Belka_150x54_on
        Me.btnAmbVariables.IMG_Normal = Me.Belka_150x54_off
        Me.btnAmbVariables.Font = FontFromLogFont(GlobalVariables.Font_14px_bold)
        AddHandler Me.btnAmbVariables.Click, AddressOf Me.btnAmbVariables_Click
        '
        'btnBurnParameters
        '
        Me.btnBurnParameters.Location = New System.Drawing.Point(0, 162)
        Me.btnBurnParameters.Name = "btnBurnParameters"
        Me.btnBurnParameters.Size = New System.Drawing.Size(150, 54)
        Me.btnBurnParameters.TabIndex = 4
        Me.btnBurnParameters.Text = CStr(GlobalVariables.arrLang.Item("frmDispConfig_004"))
        Me.btnBurnParameters.Monostable = False
        Me.btnBurnParameters.IMG_Active = Me.Belka_150x54_on
        Me.btnBurnParameters.IMG_Normal = Me.Belka_150x54_off
        Me.btnBurnParameters.Font = FontFromLogFont(GlobalVariables.Font_14px_bold)
        AddHandler Me.btnBurnParameters.Click, AddressOf Me.btnBurnParameters_Click
        '
        'btnIntVariables
        '
        Me.btnIntVariables.Location = New System.Drawing.Point(0, 216)
        Me.btnIntVariables.Name = "btnIntVariables"
        Me.btnIntVariables.Size = New System.Drawing.Size(150, 54)
        Me.btnIntVariables.TabIndex = 5
        Me.btnIntVariables.Text = CStr(GlobalVariables.arrLang.Item("frmDispConfig_005"))
        Me.btnIntVariables.Monostable = False
        Me.btnIntVariables.IMG_Active = Me.Belka_150x54_on
        Me.btnIntVariables.IMG_Normal = Me.Belka_150x54_off
        Me.btnIntVariables.Font = FontFromLogFont(GlobalVariables.Font_14px_bold)
        AddHandler Me.btnIntVariables.Click, AddressOf Me.btnIntVariables_Click
        '
        'btnExtVariables
        '
        Me.btnExtVariables.Location = New System.Drawing.Point(0, 270)
        Me.btnExtVariables.Name = "btnExtVariables"
        Me.btnExtVariables.Size = New System.Drawing.Size(150, 54)
        Me.btnExtVariables.TabIndex = 6
        Me.btnExtVariables.Text = CStr(GlobalVariables.arrLang.Item("frmDispConfig_006"))
        Me.btnExtVariables.Monostable = False
        Me.btnExtVariables.IMG_Active = Me.Belka_150x54_on
        Me.btnExtVariables.IMG_Normal = Me.Belka_150x54_off
        Me.btnExtVariables.Font = FontFromLogFont(GlobalVariables.Font_14px_bold)
        AddHandler Me.btnExtVariables.Click, AddressOf Me.btnExtVariables_Click
        '
        'btnVacat
        '
        Me.btnVacat.Location = New System.Drawing.Point(0, 324)
        Me.btnVacat.Name = "btnVacat"
        Me.btnVacat.Size = New System.Drawing.Size(150, 54)
        Me.btnVacat.TabIndex = 7
        Me.btnVacat.Text = CStr(GlobalVariables.arrLang.Item("frmDispConfig_007"))
        Me.btnVacat.Monostable = False
        Me.btnVacat.IMG_Active = Me.Belka_150x54_on
        Me.btnVacat.IMG_Normal = Me.Belka_150x54_off
        Me.btnVacat.Font = FontFromLogFont(GlobalVariables.Font_14px_bold)
        AddHandler Me.btnVacat.Click, AddressOf Me.btnVacat_Click
        '
        'Create controls "Composition Gases"
        '
        Dim StartX As Integer = 0
        Dim idx As Integer
        Dim StartY As Integer

        ReDim tblCompGases(tabCompGases.Length) 'define number of yes/no buttons in an array
        For idx = 0 To tabCompGases.Length - 1
            tblCompGases(idx) = New clsButton
            tblCompGases(idx).Size = New Size(150, 50)
            If (idx Mod 3) = 0 Then StartX += 160
            tblCompGases(idx).Location = New Point(StartX, (idx Mod 3) * 64 + 10)
            tblCompGases(idx).Monostable = False
            tblCompGases(idx).TabIndex = 8 + idx
            tblCompGases(idx).IMG_Active = Belka_150x50_on
            tblCompGases(idx).IMG_Normal = Belka_150x50_off
            tblCompGases(idx).IMG_Disabled = Belka_150x50_disabled
            tblCompGases(idx).Visible = False
            tblCompGases(idx).Name = getBlockName(tabCompGases(idx))
            tblCompGases(idx).Index = tabCompGases(idx)
            tblCompGases(idx).Text = tblCompGases(idx).Name
            tblCompGases(idx).Font = FontFromLogFont(GlobalVariables.Font_14px_bold)
            Me.Controls.Add(tblCompGases(idx))
            AddHandler tblCompGases(idx).Click, AddressOf Me.tblCompGases_Click
        Next

        '
        'Create controls "Toxic Gases"
        '
        StartX = 0
        ReDim tblToxGases(tabToxGases.Length / 4) 'define number of yes/no buttons in an array
        For idx = 0 To tabToxGases.Length / 4 - 1
            tblToxGases(idx) = New clsButton
            tblToxGases(idx).Size = New Size(150, 50)
            If (idx Mod 6) = 0 Then StartX += 160
            tblToxGases(idx).Location = New Point(StartX, (idx Mod 6) * 52 + 10)
            tblToxGases(idx).Monostable = False
            tblToxGases(idx).TabIndex = 8 + tabCompGases.Length + idx
            tblToxGases(idx).IMG_Active = Belka_150x50_on
            tblToxGases(idx).IMG_Normal = Belka_150x50_off
            tblToxGases(idx).IMG_Disabled = Belka_150x50_disabled
            tblToxGases(idx).Visible = False
            tblToxGases(idx).Name = getBlockName(tabToxGases(idx))
            tblToxGases(idx).Index = tabToxGases(idx)
            tblToxGases(idx).Text = tblToxGases(idx).Name
            tblToxGases(idx).Font = FontFromLogFont(GlobalVariables.Font_14px_bold)
            Me.Controls.Add(tblToxGases(idx))
            AddHandler tblToxGases(idx).Click, AddressOf Me.tblToxGases_Click
        Next

        '
        'Create controls "Ambient Variables"
        '
        ReDim tblAmbVariables(tabAmbVariables.Length) 'define number of yes/no buttons in an array
        StartX = 0
        For idx = 0 To tabAmbVariables.Length - 1
            tblAmbVariables(idx) = New clsButton
            tblAmbVariables(idx).Size = New Size(150, 50)
            If (idx Mod 4) = 0 Then StartX += 160
            tblAmbVariables(idx).Location = New Point(StartX, (idx Mod 4) * 64 + 10)
            tblAmbVariables(idx).Monostable = False
            tblAmbVariables(idx).TabIndex = 8 + idx
            tblAmbVariables(idx).IMG_Active = Belka_150x50_on
            tblAmbVariables(idx).IMG_Normal = Belka_150x50_off
            tblAmbVariables(idx).IMG_Disabled = Belka_150x50_disabled
            tblAmbVariables(idx).Visible = False
            tblAmbVariables(idx).Name = getBlockName(tabAmbVariables(idx))
            tblAmbVariables(idx).Index = tabAmbVariables(idx)
            tblAmbVariables(idx).Text = tblAmbVariables(idx).Name
            tblAmbVariables(idx).Font = FontFromLogFont(GlobalVariables.Font_14px_bold)
            Me.Controls.Add(tblAmbVariables(idx))
            AddHandler tblAmbVariables(idx).Click, AddressOf Me.tblAmbVariables_Click
        Next

        '
        'Create controls "Burn Parameters"
        '
        ReDim tblBurnParameters(tabBurnParameters.Length) 'define number of yes/no buttons in an array
        StartX = 0
        For idx = 0 To tabBurnParameters.Length - 1
            tblBurnParameters(idx) = New clsButton
            tblBurnParameters(idx).Size = New Size(150, 50)
            If (idx Mod 4) = 0 Then StartX += 160
            tblBurnParameters(idx).Location = New Point(StartX, (idx Mod 4) * 64 + 10)
            tblBurnParameters(idx).Monostable = False
            tblBurnParameters(idx).TabIndex = 8 + idx
            tblBurnParameters(idx).IMG_Active = Belka_150x50_on
            tblBurnParameters(idx).IMG_Normal = Belka_150x50_off
            tblBurnParameters(idx).IMG_Disabled = Belka_150x50_disabled
            tblBurnParameters(idx).Visible = False
            tblBurnParameters(idx).Name = getBlockName(tabBurnParameters(idx))
            tblBurnParameters(idx).Index = tabBurnParameters(idx)
            tblBurnParameters(idx).Text = tblBurnParameters(idx).Name
            tblBurnParameters(idx).Font = FontFromLogFont(GlobalVariables.Font_14px_bold)
            Me.Controls.Add(tblBurnParameters(idx))
            AddHandler tblBurnParameters(idx).Click, AddressOf Me.tblBurnParameters_Click
        Next

        '
        'Create controls "Internal Variables"
        '
        ReDim tblIntVariables(tabIntVariables.Length) 'define number of yes/no buttons in an array
        StartX = 0
        For idx = 0 To tabIntVariables.Length - 1
            tblIntVariables(idx) = New clsButton
            tblIntVariables(idx).Size = New Size(110, 50)
            If ((idx Mod 4) = 0) And (idx <> 0) Then StartX += 120
            tblIntVariables(idx).Location = New Point(160 + StartX, (idx Mod 4) * 54 + 10 + (idx Mod 4) * 10)
            tblIntVariables(idx).Monostable = False
            tblIntVariables(idx).TabIndex = 8 + idx
            tblIntVariables(idx).IMG_Active = Belka_150x50_on
            tblIntVariables(idx).IMG_Normal = Belka_150x50_off
            tblIntVariables(idx).IMG_Disabled = Belka_150x50_disabled
            tblIntVariables(idx).Visible = False
            tblIntVariables(idx).Name = getBlockName(tabIntVariables(idx))
            tblIntVariables(idx).Index = tabIntVariables(idx)
            tblIntVariables(idx).Text = tblIntVariables(idx).Name
            tblIntVariables(idx).Font = FontFromLogFont(GlobalVariables.Font_14px_bold)
            Me.Controls.Add(tblIntVariables(idx))
            AddHandler tblIntVariables(idx).Click, AddressOf Me.tblIntVariables_Click
        Next

        '
        'Create controls "External Variables"
        '
        ReDim tblExtVariables(tabExtVariables.Length) 'define number of yes/no buttons in an array
        StartX = 0
        For idx = 0 To tabExtVariables.Length - 1
            tblExtVariables(idx) = New clsButton
            tblExtVariables(idx).Size = New Size(110, 50)
            If ((idx Mod 4) = 0) And (idx <> 0) Then StartX += 120
            tblExtVariables(idx).Location = New Point(160 + StartX, (idx Mod 4) * 54 + 10 + (idx Mod 4) * 10)
            tblExtVariables(idx).Monostable = False
            tblExtVariables(idx).TabIndex = 8 + idx
            tblExtVariables(idx).IMG_Active = Belka_150x50_on
            tblExtVariables(idx).IMG_Normal = Belka_150x50_off
            tblExtVariables(idx).IMG_Disabled = Belka_150x50_disabled
            tblExtVariables(idx).Visible = False
            tblExtVariables(idx).Name = getBlockName(tabExtVariables(idx))
            tblExtVariables(idx).Index = tabExtVariables(idx)
            tblExtVariables(idx).Text = tblExtVariables(idx).Name
            tblExtVariables(idx).Font = FontFromLogFont(GlobalVariables.Font_14px_bold)
            Me.Controls.Add(tblExtVariables(idx))
            AddHandler tblExtVariables(idx).Click, AddressOf Me.tblExtVariables_Click
        Next

        '
        'Create controls "CO Result Types"
        '
        ReDim tblToxResType(5) 'define number of yes/no buttons in an array
        For idx = 0 To tblToxResType.Length - 1
            tblToxResType(idx) = New clsButton
            tblToxResType(idx).Size = New Size(150, 54)
            tblToxResType(idx).Location = New Point(490, idx * 54)
            tblToxResType(idx).Monostable = False
            tblToxResType(idx).TabIndex = 8 + tabCompGases.Length + idx
            tblToxResType(idx).IMG_Active = Belka_150x54_on
            tblToxResType(idx).IMG_Normal = Belka_150x54_off
            tblToxResType(idx).IMG_Disabled = Belka_150x54_disabled
            tblToxResType(idx).Visible = False
            tblToxResType(idx).Font = FontFromLogFont(GlobalVariables.Font_14px_bold)
            Me.Controls.Add(tblToxResType(idx))
            AddHandler tblToxResType(idx).Click, AddressOf Me.tblToxResType_Click
        Next
        tblToxResType(0).Name = "v"
        tblToxResType(1).Name = "m"
        tblToxResType(2).Name = "r"
        tblToxResType(3).Name = "u"
        tblToxResType(0).Text = CStr(GlobalVariables.arrLang.Item("frmDispConfig_009"))
        tblToxResType(1).Text = CStr(GlobalVariables.arrLang.Item("frmDispConfig_010"))
        tblToxResType(2).Text = CStr(GlobalVariables.arrLang.Item("frmDispConfig_011"))
        tblToxResType(3).Text = CStr(GlobalVariables.arrLang.Item("frmDispConfig_012"))
        tblToxResType(4).Disabled = True
        tblToxResType(5).Disabled = True

        '
        'Create controls "Vacat"
        '
        ReDim tblVacat(tabVacat.Length) 'define number of yes/no buttons in an array
        StartX = 0
        For idx = 0 To tabVacat.Length - 1
            tblVacat(idx) = New clsButton
            tblVacat(idx).Size = New Size(150, 50)
            If idx > 0 Then
                StartY = ((idx - 1) Mod 4) * 64 + 10
                If idx Mod 5 = 0 Then StartX += 160
            Else
                StartY = 10 : StartX = 160
            End If
            tblVacat(idx).Location = New Point(StartX, StartY)
            tblVacat(idx).Monostable = False
            tblVacat(idx).TabIndex = 8 + idx
            tblVacat(idx).IMG_Active = Belka_150x50_on
            tblVacat(idx).IMG_Normal = Belka_150x50_off
            tblVacat(idx).IMG_Disabled = Belka_150x50_disabled
            tblVacat(idx).Visible = False
            tblVacat(idx).Index = tabVacat(idx)
            tblVacat(idx).Name = getBlockName(tabVacat(idx))
            tblVacat(idx).Text = tblVacat(idx).Name
            tblVacat(idx).Font = FontFromLogFont(GlobalVariables.Font_14px_bold)
            Me.Controls.Add(tblVacat(idx))
            AddHandler tblVacat(idx).Click, AddressOf Me.tblVacat_Click
            If idx = 0 Then StartX += 160
        Next

        '
        'frmDispConfig
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(638, 455)
        '-
        Me.Controls.Add(btnCompGases)
        Me.Controls.Add(btnToxGases)
        Me.Controls.Add(btnAmbVariables)
        Me.Controls.Add(btnBurnParameters)
        Me.Controls.Add(btnIntVariables)
        Me.Controls.Add(btnExtVariables)
        Me.Controls.Add(btnVacat)
        '-
        Me.Controls.Add(btnSave)
        Me.Controls.Add(btnSnapShoot)
        Me.Controls.Add(btnHelp)
        Me.Controls.Add(btnClose)
        Me.Controls.Add(btnUp)
        Me.Controls.Add(btnDown)
        '-
        Me.Controls.Add(DolnaBelka)
        '
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(0, 50)
        Me.Name = "frmDispConfig"
        Me.Text = ""
        '
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(140, Byte), Integer), CType(CType(174, Byte), Integer), CType(CType(198, Byte), Integer))
        '
        Me.ResumeLayout(False)
    End Sub
    
    Friend WithEvents btnUp As mGraphicButton
    Friend WithEvents btnDown As mGraphicButton
    Friend WithEvents btnClose As mGraphicButton
    Friend WithEvents btnSave As mGraphicButton
    Friend WithEvents btnHelp As mGraphicButton
    Friend WithEvents btnSnapShoot As mGraphicButton
    Friend WithEvents DolnaBelka As clsLabel2
    Friend WithEvents btnCompGases As clsButton
    Friend WithEvents btnToxGases As clsButton
    Friend WithEvents btnAmbVariables As clsButton
    Friend WithEvents btnBurnParameters As clsButton
    Friend WithEvents btnIntVariables As clsButton
    Friend WithEvents btnExtVariables As clsButton
    Friend WithEvents btnVacat As clsButton
End Class
