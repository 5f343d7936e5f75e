Partial Class clsGraph
  Inherits Control

  Friend WithEvents labVar1_Name As clsLabel2
  Friend WithEvents labVar2_Name As clsLabel2
  Friend WithEvents labVar3_Name As clsLabel2
  Friend WithEvents labVar4_Name As clsLabel2

  Friend WithEvents labValue_1 As clsLabel2
  Friend WithEvents labValue_2 As clsLabel2
  Friend WithEvents labValue_3 As clsLabel2
  Friend WithEvents labValue_4 As clsLabel2

  Friend WithEvents labMaxVal As clsLabel2
  Friend WithEvents labMinVal As clsLabel2
  Friend WithEvents labAvr As clsLabel2
  Friend WithEvents labSessions As clsLabel2

  Friend WithEvents btnVar1 As clsButton
  Friend WithEvents btnVar2 As clsButton
  Friend WithEvents btnVar3 As clsButton
  Friend WithEvents btnVar4 As clsButton

  Friend WithEvents btnScrollLeft As clsButton
  Friend WithEvents btnScrollRight As clsButton
  Friend WithEvents btnScale As clsButton

  Friend WithEvents navigator_ As clsGraphNavi

  ''' <summary>Graph area</summary>
  Friend graphArea_ As clsGraphArea
  ''' <summary>Axe of graph</summary>
  Private axe_ As clsAxe

  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    If Not bg_ Is Nothing Then bg_.Dispose()
    If Not bmpGraph_ Is Nothing Then bmpGraph_.Dispose()

    graph_.Dispose()

    If Not arrLabNames Is Nothing Then Array.Clear(arrLabNames, 0, 4)
    If Not arrLabValues Is Nothing Then Array.Clear(arrLabValues, 0, 4)

    MyBase.Dispose(disposing)
  End Sub

  Private Sub InitializeComponent()
    Me.labVar1_Name = New clsLabel2()
    Me.labVar2_Name = New clsLabel2()
    Me.labVar3_Name = New clsLabel2()
    Me.labVar4_Name = New clsLabel2()
    Me.labValue_1 = New clsLabel2()
    Me.labValue_2 = New clsLabel2()
    Me.labValue_3 = New clsLabel2()
    Me.labValue_4 = New clsLabel2()
    Me.labMaxVal = New clsLabel2()
    Me.labMinVal = New clsLabel2()
    Me.labAvr = New clsLabel2()
    Me.labSessions = New clsLabel2()
    Me.btnVar1 = New clsButton()
    Me.btnVar2 = New clsButton()
    Me.btnVar3 = New clsButton()
    Me.btnVar4 = New clsButton()
    Me.SuspendLayout()
    '
    'labVar1_Name
    '
    Me.labVar1_Name.BackColor = ColorFromRgb(&H5AC5F1)
    Me.labVar1_Name.BeepON = True
    Me.labVar1_Name.Font = FontFromLogFont(Font_18px_normal)
    Me.labVar1_Name.Location = New System.Drawing.Point(6, 6)
    Me.labVar1_Name.Name = "labVar1_Name"
    Me.labVar1_Name.Size = New System.Drawing.Size(150, 22)
    Me.labVar1_Name.TabIndex = 201
    Me.labVar1_Name.Text = "---"
    AddHandler Me.labVar1_Name.Click, AddressOf Me.activateVariable
    AddHandler Me.labVar1_Name.MouseUp, AddressOf Me.mouse_Up
    AddHandler Me.labVar1_Name.MouseDown, AddressOf Me.varChange
    arrLabNames(0) = Me.labVar1_Name
    '
    'labVar2_Name
    '
    Me.labVar2_Name.BackColor = ColorFromRgb(&HF18D49)
    Me.labVar2_Name.BeepON = True
    Me.labVar2_Name.Font = FontFromLogFont(Font_18px_normal)
    Me.labVar2_Name.Location = New System.Drawing.Point(165, 6)
    Me.labVar2_Name.Name = "labVar2_Name"
    Me.labVar2_Name.Size = New System.Drawing.Size(150, 22)
    Me.labVar2_Name.TabIndex = 202
    Me.labVar2_Name.Text = "---"
    AddHandler Me.labVar2_Name.Click, AddressOf Me.activateVariable
    AddHandler Me.labVar2_Name.MouseUp, AddressOf Me.mouse_Up
    AddHandler Me.labVar2_Name.MouseDown, AddressOf Me.varChange
    arrLabNames(1) = Me.labVar2_Name
    '
    'labVar3_Name
    '
    Me.labVar3_Name.BackColor = ColorFromRgb(&HFDFA0B)
    Me.labVar3_Name.BeepON = True
    Me.labVar3_Name.Font = FontFromLogFont(Font_18px_normal)
    Me.labVar3_Name.Location = New System.Drawing.Point(325, 6)
    Me.labVar3_Name.Name = "labVar3_Name"
    Me.labVar3_Name.Size = New System.Drawing.Size(150, 22)
    Me.labVar3_Name.TabIndex = 203
    Me.labVar3_Name.Text = "---"
    AddHandler Me.labVar3_Name.Click, AddressOf Me.activateVariable
    AddHandler Me.labVar3_Name.MouseUp, AddressOf Me.mouse_Up
    AddHandler Me.labVar3_Name.MouseDown, AddressOf Me.varChange
    arrLabNames(2) = Me.labVar3_Name
    '
    'labVar4_Name
    '
    Me.labVar4_Name.BackColor = ColorFromRgb(&H99DE71)
    Me.labVar4_Name.BeepON = True
    Me.labVar4_Name.Font = FontFromLogFont(Font_18px_normal)
    Me.labVar4_Name.Location = New System.Drawing.Point(483, 6)
    Me.labVar4_Name.Name = "labVar4_Name"
    Me.labVar4_Name.Size = New System.Drawing.Size(150, 22)
    Me.labVar4_Name.TabIndex = 204
    Me.labVar4_Name.Text = "---"
    AddHandler Me.labVar4_Name.Click, AddressOf Me.activateVariable
    AddHandler Me.labVar4_Name.MouseUp, AddressOf Me.mouse_Up
    AddHandler Me.labVar4_Name.MouseDown, AddressOf Me.varChange
    arrLabNames(3) = Me.labVar4_Name
    '
    'labValue_1
    '
    Me.labValue_1.BackColor = ColorFromRgb(&H5AC5F1)
    Me.labValue_1.BeepON = True
    Me.labValue_1.Font = FontFromLogFont(FontCN_18px_normal)
    Me.labValue_1.Location = New System.Drawing.Point(6, 30)
    Me.labValue_1.Name = "labValue_1"
    Me.labValue_1.Size = New System.Drawing.Size(150, 25)
    Me.labValue_1.TabIndex = 301
    Me.labValue_1.Text = "---"
    AddHandler Me.labValue_1.Click, AddressOf Me.activateVariable
    AddHandler Me.labValue_1.MouseUp, AddressOf Me.mouse_Up
    AddHandler Me.labValue_1.MouseDown, AddressOf Me.varChange
    arrLabValues(0) = Me.labValue_1
    '
    'labValue_2
    '
    Me.labValue_2.BackColor = ColorFromRgb(&HF18D49)
    Me.labValue_2.BeepON = True
    Me.labValue_2.Font = FontFromLogFont(FontCN_18px_normal)
    Me.labValue_2.Location = New System.Drawing.Point(165, 30)
    Me.labValue_2.Name = "labValue_2"
    Me.labValue_2.Size = New System.Drawing.Size(150, 25)
    Me.labValue_2.TabIndex = 302
    Me.labValue_2.Text = "---"
    AddHandler Me.labValue_2.Click, AddressOf Me.activateVariable
    AddHandler Me.labValue_2.MouseUp, AddressOf Me.mouse_Up
    AddHandler Me.labValue_2.MouseDown, AddressOf Me.varChange
    arrLabValues(1) = Me.labValue_2
    '
    'labValue_3
    '
    Me.labValue_3.BackColor = ColorFromRgb(&HFDFA0B)
    Me.labValue_3.BeepON = True
    Me.labValue_3.Font = FontFromLogFont(FontCN_18px_normal)
    Me.labValue_3.Location = New System.Drawing.Point(325, 30)
    Me.labValue_3.Name = "labValue_3"
    Me.labValue_3.Size = New System.Drawing.Size(150, 25)
    Me.labValue_3.TabIndex = 303
    Me.labValue_3.Text = "---"
    AddHandler Me.labValue_3.Click, AddressOf Me.activateVariable
    AddHandler Me.labValue_3.MouseUp, AddressOf Me.mouse_Up
    AddHandler Me.labValue_3.MouseDown, AddressOf Me.varChange
    arrLabValues(2) = Me.labValue_3
    '
    'labValue_4
    '
    Me.labValue_4.BackColor = ColorFromRgb(&H99DE71)
    Me.labValue_4.BeepON = True
    Me.labValue_4.Font = FontFromLogFont(FontCN_18px_normal)
    Me.labValue_4.Location = New System.Drawing.Point(483, 30)
    Me.labValue_4.Name = "labValue_4"
    Me.labValue_4.Size = New System.Drawing.Size(150, 25)
    Me.labValue_4.TabIndex = 304
    Me.labValue_4.Text = "---"
    AddHandler Me.labValue_4.Click, AddressOf Me.activateVariable
    AddHandler Me.labValue_4.MouseUp, AddressOf Me.mouse_Up
    AddHandler Me.labValue_4.MouseDown, AddressOf Me.varChange
    arrLabValues(3) = Me.labValue_4
    '
    'labMaxVal
    '
    Me.labMaxVal.BackColor = System.Drawing.Color.FromArgb(CType(CType(90, Byte), Integer), CType(CType(101, Byte), Integer), CType(CType(107, Byte), Integer))
    Me.labMaxVal.ForeColor = ColorFromRgb(&HEDF1F6)
    Me.labMaxVal.Font = FontFromLogFont(FontCN_18px_normal)
    Me.labMaxVal.Location = New System.Drawing.Point(485, 62)
    Me.labMaxVal.Name = "labMaxVal"
    Me.labMaxVal.Size = New System.Drawing.Size(82, 20)
    Me.labMaxVal.TabIndex = 8
    Me.labMaxVal.Text = "max"
    '
    'labMinVal
    '
    Me.labMinVal.BackColor = System.Drawing.Color.FromArgb(CType(CType(90, Byte), Integer), CType(CType(101, Byte), Integer), CType(CType(107, Byte), Integer))
    Me.labMinVal.ForeColor = ColorFromRgb(&HEDF1F6)
    Me.labMinVal.Font = FontFromLogFont(FontCN_18px_normal)
    Me.labMinVal.Location = New System.Drawing.Point(485, 286)
    Me.labMinVal.Name = "labMinVal"
    Me.labMinVal.Size = New System.Drawing.Size(82, 20)
    Me.labMinVal.TabIndex = 9
    Me.labMinVal.Text = "min"
    '
    'labAvr
    '
    Me.labAvr.BackColor = System.Drawing.Color.FromArgb(CType(CType(90, Byte), Integer), CType(CType(101, Byte), Integer), CType(CType(107, Byte), Integer))
    Me.labAvr.ForeColor = ColorFromRgb(&HEDF1F6)
    Me.labAvr.Font = FontFromLogFont(FontCN_18px_normal)
    Me.labAvr.Location = New System.Drawing.Point(485, 207)
    Me.labAvr.Name = "labAvr"
    Me.labAvr.Size = New System.Drawing.Size(82, 20)
    Me.labAvr.TabIndex = 10
    Me.labAvr.Text = "1000"
    '
    'labSessions
    '
    Me.labSessions.BackColor = ColorFromRgb(&H647C65)
    Me.labSessions.ForeColor = ColorFromRgb(&HFFFFFF)
    Me.labSessions.Font = FontFromLogFont(FontCN_18px_normal)
    Me.labSessions.Location = New System.Drawing.Point(7, 62)
    Me.labSessions.Name = "labSessions"
    Me.labSessions.Size = New System.Drawing.Size(82, 20)
    Me.labSessions.TabIndex = 10
    Me.labSessions.Text = ""
    Me.labSessions.Visible = True
    '
    'btnVar1
    '
    Me.btnVar1.Active = True
    Me.btnVar1.Location = New System.Drawing.Point(588, 75)
    Me.btnVar1.Monostable = False
    Me.btnVar1.Name = "btnVar1"
    Me.btnVar1.Size = New System.Drawing.Size(44, 44)
    Me.btnVar1.TabIndex = 101
    Me.btnVar1.IMG_Normal = clsResources.getBitmap("btn_Graph_Val1_Off")
    Me.btnVar1.IMG_Active = clsResources.getBitmap("btn_Graph_Val1_On")
    AddHandler Me.btnVar1.Click, AddressOf Me.variableOnOff
    '
    'btnVar2
    '
    Me.btnVar2.Active = True
    Me.btnVar2.Location = New System.Drawing.Point(588, 133)
    Me.btnVar2.Monostable = False
    Me.btnVar2.Name = "btnVar2"
    Me.btnVar2.Size = New System.Drawing.Size(44, 44)
    Me.btnVar2.TabIndex = 102
    Me.btnVar2.IMG_Normal = clsResources.getBitmap("btn_Graph_Val2_Off")
    Me.btnVar2.IMG_Active = clsResources.getBitmap("btn_Graph_Val2_On")
    AddHandler Me.btnVar2.Click, AddressOf Me.variableOnOff
    '
    'btnVar3
    '
    Me.btnVar3.Active = True
    Me.btnVar3.Location = New System.Drawing.Point(588, 191)
    Me.btnVar3.Monostable = False
    Me.btnVar3.Name = "btnVar3"
    Me.btnVar3.Size = New System.Drawing.Size(44, 44)
    Me.btnVar3.TabIndex = 103
    Me.btnVar3.IMG_Normal = clsResources.getBitmap("btn_Graph_Val3_Off")
    Me.btnVar3.IMG_Active = clsResources.getBitmap("btn_Graph_Val3_On")
    AddHandler Me.btnVar3.Click, AddressOf Me.variableOnOff
    '
    'btnVar4
    '
    Me.btnVar4.Active = True
    Me.btnVar4.Location = New System.Drawing.Point(588, 249)
    Me.btnVar4.Monostable = False
    Me.btnVar4.Name = "btnVar4"
    Me.btnVar4.Size = New System.Drawing.Size(44, 44)
    Me.btnVar4.TabIndex = 104
    Me.btnVar4.IMG_Normal = clsResources.getBitmap("btn_Graph_Val4_Off")
    Me.btnVar4.IMG_Active = clsResources.getBitmap("btn_Graph_Val4_On")
    AddHandler Me.btnVar4.Click, AddressOf Me.variableOnOff
    '
    'navigator_
    '
    Me.navigator_ = New clsGraphNavi
    Me.navigator_.Location = New System.Drawing.Point(7, 312)
    '
    'btnScrollLeft
    '
    Me.btnScrollLeft = New clsButton
    Me.btnScrollLeft.Location = New System.Drawing.Point(457, 312)
    Me.btnScrollLeft.Size = New System.Drawing.Size(59, 63)
    Me.btnScrollLeft.IMG_Normal = clsResources.getBitmap("btn_Arrow59x63_left_Up")
    Me.btnScrollLeft.IMG_Normal_over = clsResources.getBitmap("btn_Arrow59x63_left_Down")
    Me.btnScrollLeft.IMG_Disabled = clsResources.getBitmap("btn_Arrow59x63_left_Disabled")
    Me.navigator_.LeftButton = Me.btnScrollLeft
    '
    'btnScrollRight
    '
    Me.btnScrollRight = New clsButton
    Me.btnScrollRight.Disabled = True
    Me.btnScrollRight.Location = New System.Drawing.Point(516, 312)
    Me.btnScrollRight.Size = New System.Drawing.Size(59, 63)
    Me.btnScrollRight.IMG_Normal = clsResources.getBitmap("btn_Arrow59x63_right_Up")
    Me.btnScrollRight.IMG_Normal_over = clsResources.getBitmap("btn_Arrow59x63_right_Down")
    Me.btnScrollRight.IMG_Disabled = clsResources.getBitmap("btn_Arrow59x63_right_Disabled")
    Me.navigator_.RightButton = Me.btnScrollRight
    '
    'btnScale
    '
    Me.btnScale = New clsButton
    Me.btnScale.Disabled = True
    Me.btnScale.Location = New System.Drawing.Point(575, 312)
    Me.btnScale.Size = New System.Drawing.Size(59, 63)
    Me.btnScale.IMG_Normal = clsResources.getBitmap("btn_59x63_Up")
    Me.btnScale.IMG_Normal_over = clsResources.getBitmap("btn_59x63_Down")
    Me.btnScale.IMG_Disabled = clsResources.getBitmap("btn_59x63_Disabled")

    'graph_
    '
    Me.graph_ = New clsGraphData(450, 250, &H5A656D, 3, False)
    Me.graph_.Navigator = Me.navigator_
    Me.graph_.DrawAvrLine = True

    '
    'graphArea_
    '
    Me.graphArea_ = New clsGraphArea()
    Me.graphArea_.Graph = Me.graph_
    Me.graphArea_.Location = New System.Drawing.Point(7, 62)
    Me.graphArea_.ShowMarker = False

    'axe_
    '
    Me.axe_ = New clsAxe()
    Me.axe_.ActiveColor = Me.graph_.getColor(0)
    '
    'frmGraph
    '
    Me.Size = New System.Drawing.Size(640, 380)
    Me.Controls.Add(Me.btnVar4)
    Me.Controls.Add(Me.btnVar3)
    Me.Controls.Add(Me.btnVar2)
    Me.Controls.Add(Me.btnVar1)
    Me.Controls.Add(Me.labSessions)
    Me.Controls.Add(Me.labAvr)
    Me.Controls.Add(Me.labMinVal)
    Me.Controls.Add(Me.labMaxVal)
    Me.Controls.Add(Me.labValue_4)
    Me.Controls.Add(Me.labValue_3)
    Me.Controls.Add(Me.labValue_2)
    Me.Controls.Add(Me.labValue_1)
    Me.Controls.Add(Me.labVar4_Name)
    Me.Controls.Add(Me.labVar3_Name)
    Me.Controls.Add(Me.labVar2_Name)
    Me.Controls.Add(Me.labVar1_Name)
    Me.Controls.Add(Me.btnScrollLeft)
    Me.Controls.Add(Me.btnScrollRight)
    Me.Controls.Add(Me.btnScale)
    Me.Controls.Add(Me.navigator_)
    Me.Controls.Add(Me.graphArea_)
    Me.Controls.Add(Me.axe_)
    Me.Name = "frmGraph"

    'tooltips
    tabLabels(0) = Me.labValue_1
    tabLabels(1) = Me.labValue_2
    tabLabels(2) = Me.labValue_3
    tabLabels(3) = Me.labValue_4
    tabLabels(4) = Me.labVar1_Name
    tabLabels(5) = Me.labVar2_Name
    tabLabels(6) = Me.labVar3_Name
    tabLabels(7) = Me.labVar4_Name

    bg_ = New Bitmap(clsResources.getBitmap("frm_Graph_bg"))
    Me.ResumeLayout(False)
  End Sub
End Class
