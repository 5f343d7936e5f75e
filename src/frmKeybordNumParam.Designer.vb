Partial Public Class frmKeybordNum
    Inherits System.Windows.Forms.Form

    Friend picBg_ As System.Windows.Forms.PictureBox
    Friend WithEvents labDisplay As clsLabel2
    Friend WithEvents labVariable As clsLabel2
    Friend WithEvents labError As clsLabel2
    Friend WithEvents labUnit As clsLabel2
    Friend WithEvents labFormat As clsLabel2
    Friend WithEvents labRangeMin As clsLabel2
    Friend WithEvents labRangeMax As clsLabel2
    Friend WithEvents labFormatVal As clsLabel2
    Friend WithEvents labMaxVal As clsLabel2
    Friend WithEvents labMinVal As clsLabel2
    Friend WithEvents btnFormat As clsButton
    Friend WithEvents cbUnits As System.Windows.Forms.ComboBox

    Private Sub InitializeComponent()
        Me.picBg_ = New System.Windows.Forms.PictureBox
        Me.labDisplay = New clsLabel2
        Me.labVariable = New clsLabel2
        Me.labError = New clsLabel2
        Me.labUnit = New clsLabel2
        Me.labFormat = New clsLabel2
        Me.labRangeMin = New clsLabel2
        Me.labRangeMax = New clsLabel2
        Me.labFormatVal = New clsLabel2
        Me.labMaxVal = New clsLabel2
        Me.labMinVal = New clsLabel2
        Me.btnFormat = New clsButton
        Me.cbUnits = New System.Windows.Forms.ComboBox
        Me.SuspendLayout()
        '
        'picBg_
        '
        Me.picBg_.Location = New System.Drawing.Point(0, 0)
        Me.picBg_.Size = New System.Drawing.Size(640, 430)
        Me.picBg_.Image = clsResources.getBitmap("frm_NumKbd_bg")
        '
        'labDisplay
        '
        Me.labDisplay.BackColor = System.Drawing.Color.FromArgb(CType(CType(214, Byte), Integer), CType(CType(220, Byte), Integer), CType(CType(221, Byte), Integer))
        Me.labDisplay.Font = FontFromLogFont(FontCN_40px_normal)
        Me.labDisplay.Location = New System.Drawing.Point(414, 20)
        Me.labDisplay.Name = "labDisplay"
        Me.labDisplay.Size = New System.Drawing.Size(200, 52)
        Me.labDisplay.Text = "0"
        Me.labDisplay.TextAlign = clsLabel2.TextAlignType.MiddleRight
        '
        'labVariable
        '
        Me.labVariable.BackColor = System.Drawing.Color.FromArgb(CType(CType(228, Byte), Integer), CType(CType(238, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.labVariable.Font = FontFromLogFont(Font_24px_bold)
        Me.labVariable.Location = New System.Drawing.Point(20, 17)
        Me.labVariable.Name = "labVariable"
        Me.labVariable.Size = New System.Drawing.Size(364, 38)
        Me.labVariable.Text = "Variable:"
        Me.labVariable.TextAlign = clsLabel2.TextAlignType.MiddleLeft
        '
        'labError
        '
        Me.labError.BackColor = System.Drawing.Color.FromArgb(CType(CType(228, Byte), Integer), CType(CType(238, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.labError.Font = FontFromLogFont(Font_14px_bold)
        Me.labError.ForeColor = System.Drawing.Color.Black
        Me.labError.Location = New System.Drawing.Point(20, 344)
        Me.labError.Name = "labError"
        Me.labError.Size = New System.Drawing.Size(364, 68)
        Me.labError.Text = ""
        Me.labError.TextAlign = clsLabel2.TextAlignType.MiddleLeft
        '
        'labUnit
        '
        Me.labUnit.BackgroundImg = clsResources.getBitmap("frm_NumKbd_lab1_bg")
        Me.labUnit.Font = FontFromLogFont(Font_18px_normal)
        Me.labUnit.Location = New System.Drawing.Point(54, 85)
        Me.labUnit.Name = "labUnit"
        Me.labUnit.Size = New System.Drawing.Size(123, 49)
        Me.labUnit.Text = "Unit"
        Me.labUnit.TextAlign = clsLabel2.TextAlignType.MiddleLeft
        Me.labUnit.TextMarginLeft = 4
        Me.labUnit.TextMarginTop = -2
        '
        'labFormat
        '
        Me.labFormat.BackgroundImg = clsResources.getBitmap("frm_NumKbd_lab1_bg")
        Me.labFormat.Font = FontFromLogFont(Font_18px_normal)
        Me.labFormat.Location = New System.Drawing.Point(54, 145)
        Me.labFormat.Name = "labFormat"
        Me.labFormat.Size = New System.Drawing.Size(123, 49)
        Me.labFormat.Text = "Format"
        Me.labFormat.TextAlign = clsLabel2.TextAlignType.MiddleLeft
        Me.labFormat.TextMarginLeft = 4
        Me.labFormat.TextMarginTop = -2
        '
        'labRangeMin
        '
        Me.labRangeMin.BackgroundImg = clsResources.getBitmap("frm_NumKbd_lab1_bg")
        Me.labRangeMin.Font = FontFromLogFont(Font_18px_normal)
        Me.labRangeMin.Location = New System.Drawing.Point(54, 204)
        Me.labRangeMin.Name = "labRangeMin"
        Me.labRangeMin.Size = New System.Drawing.Size(123, 49)
        Me.labRangeMin.Text = "Min"
        Me.labRangeMin.TextAlign = clsLabel2.TextAlignType.MiddleLeft
        Me.labRangeMin.TextMarginLeft = 4
        Me.labRangeMin.TextMarginTop = -2
        '
        'labRangeMax
        '
        Me.labRangeMax.BackgroundImg = clsResources.getBitmap("frm_NumKbd_lab1_bg")
        Me.labRangeMax.Font = FontFromLogFont(Font_20px_normal)
        Me.labRangeMax.Location = New System.Drawing.Point(54, 264)
        Me.labRangeMax.Name = "labRangeMax"
        Me.labRangeMax.Size = New System.Drawing.Size(123, 49)
        Me.labRangeMax.Text = "Max"
        Me.labRangeMax.TextAlign = clsLabel2.TextAlignType.MiddleLeft
        Me.labRangeMax.TextMarginLeft = 4
        Me.labRangeMax.TextMarginTop = -2
        '
        'labFormatVal
        '
        Me.labFormatVal.BackColor = System.Drawing.Color.FromArgb(CType(CType(228, Byte), Integer), CType(CType(238, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.labFormatVal.Font = FontFromLogFont(Font_18px_bold)
        Me.labFormatVal.ForeColor = System.Drawing.Color.FromArgb(CType(CType(130, Byte), Integer), CType(CType(130, Byte), Integer), CType(CType(130, Byte), Integer))
        Me.labFormatVal.Location = New System.Drawing.Point(181, 151)
        Me.labFormatVal.Name = "labFormatVal"
        Me.labFormatVal.Size = New System.Drawing.Size(160, 37)
        Me.labFormatVal.TextAlign = clsLabel2.TextAlignType.MiddleRight
        '
        'labMaxVal
        '
        Me.labMaxVal.BackColor = System.Drawing.Color.FromArgb(CType(CType(228, Byte), Integer), CType(CType(238, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.labMaxVal.Font = FontFromLogFont(Font_18px_bold)
        Me.labMaxVal.ForeColor = System.Drawing.Color.FromArgb(CType(CType(130, Byte), Integer), CType(CType(130, Byte), Integer), CType(CType(130, Byte), Integer))
        Me.labMaxVal.Location = New System.Drawing.Point(181, 270)
        Me.labMaxVal.Name = "labMaxVal"
        Me.labMaxVal.Size = New System.Drawing.Size(160, 37)
        Me.labMaxVal.Text = "10000"
        Me.labMaxVal.TextAlign = clsLabel2.TextAlignType.MiddleRight
        '
        'labMinVal
        '
        Me.labMinVal.BackColor = System.Drawing.Color.FromArgb(CType(CType(228, Byte), Integer), CType(CType(238, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.labMinVal.Font = FontFromLogFont(Font_18px_bold)
        Me.labMinVal.ForeColor = System.Drawing.Color.FromArgb(CType(CType(130, Byte), Integer), CType(CType(130, Byte), Integer), CType(CType(130, Byte), Integer))
        Me.labMinVal.Location = New System.Drawing.Point(181, 210)
        Me.labMinVal.Name = "labMinVal"
        Me.labMinVal.Size = New System.Drawing.Size(160, 37)
        Me.labMinVal.Text = "0"
        Me.labMinVal.TextAlign = clsLabel2.TextAlignType.MiddleRight
        '
        'btnFormat
        '
        Me.btnFormat.Font = _btnFont
        Me.btnFormat.Location = New System.Drawing.Point(351, 146)
        Me.btnFormat.Size = New System.Drawing.Size(48, 48)
        Me.btnFormat.Text = "#"

        Me.btnFormat.IMG_Normal = clsResources.getBitmap("frm_NumKbd2_formatBtn_Up")
        Me.btnFormat.IMG_Normal_over = clsResources.getBitmap("frm_NumKbd2_formatBtn_Down")
        Me.btnFormat.TextMarginLeft = -2
        Me.btnFormat.TextMarginTop = -2
        AddHandler Me.btnFormat.Click, AddressOf Format_Click
        '
        'cbUnits
        '
        Me.cbUnits.Font = New System.Drawing.Font("Arial", 20.0!, System.Drawing.FontStyle.Regular)
        Me.cbUnits.Location = New System.Drawing.Point(178, 90)
        Me.cbUnits.Name = "ComboBox1"
        Me.cbUnits.Size = New System.Drawing.Size(166, 26)
        '
        'frmKeybordNum
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.AutoScroll = False
        Me.ClientSize = New System.Drawing.Size(640, 430)
        Me.ControlBox = False
        Me.BackColor = System.Drawing.Color.FromArgb(113, 147, 174)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(0, 50)
        Me.Name = "frmKeybordNum"
        Me.Text = "frmKeybordNum"
        Me.TopMost = True
        Me.Controls.Add(Me.cbUnits)
        Me.Controls.Add(Me.labMaxVal)
        Me.Controls.Add(Me.labMinVal)
        Me.Controls.Add(Me.labFormatVal)
        Me.Controls.Add(Me.labRangeMax)
        Me.Controls.Add(Me.labRangeMin)
        Me.Controls.Add(Me.labFormat)
        Me.Controls.Add(Me.labUnit)
        Me.Controls.Add(Me.labError)
        Me.Controls.Add(Me.labVariable)
        Me.Controls.Add(Me.labDisplay)
        Me.Controls.Add(Me.btnFormat)
        Me.Controls.Add(Me.picBg_)
        Me.ResumeLayout(False)

    End Sub

End Class
