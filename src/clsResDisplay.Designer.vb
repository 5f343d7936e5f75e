Partial Class clsResDisplay
    Inherits System.Windows.Forms.Control

    Friend WithEvents labName As clsLabel2
    Friend WithEvents labValue As clsLabel2
    Friend WithEvents labMaxValue As clsLabel2
    Friend WithEvents labMinValue As clsLabel2
    Friend WithEvents picTrend As System.Windows.Forms.PictureBox

    Private Sub InitializeComponent()
        Me.labName = New mPhoton_S.clsLabel2()
        Me.labValue = New mPhoton_S.clsLabel2()
        Me.labMaxValue = New mPhoton_S.clsLabel2()
        Me.picTrend = New System.Windows.Forms.PictureBox()
        Me.labMinValue = New mPhoton_S.clsLabel2()
        Me.SuspendLayout()

        If _trendUp Is Nothing Then
            _trendUp = clsResources.getBitmap("ico_Trend_Up")
        End If

        If _trendDown Is Nothing Then
            _trendDown = clsResources.getBitmap("ico_Trend_Down")
        End If

        '
        'labName
        '
        Me.labName.BackColor = ColorFromRgb((CType((5924205), Integer)))
        Me.labName.ForeColor = ColorFromRgb((CType((FORE_COLOR), Integer)))
        Me.labName.Location = New System.Drawing.Point(0, 0)
        Me.labName.Name = "labName"
        Me.labName.TabIndex = 0
        Me.labName.Text = "---"
        '
        'labValue
        '
        Me.labValue.BackColor = ColorFromRgb((CType((BACK_COLOR), Integer)))
        Me.labValue.ForeColor = ColorFromRgb((CType((FORE_COLOR), Integer)))
        Me.labValue.Location = New System.Drawing.Point(0, 0)
        Me.labValue.Name = "labValue"
        Me.labValue.TabIndex = 0
        Me.labValue.Text = "---"
        '
        'labMaxValue
        '
        Me.labMaxValue.BackColor = ColorFromRgb((CType((BACK_COLOR), Integer)))
        Me.labMaxValue.ForeColor = ColorFromRgb((CType((FORE_COLOR), Integer)))
        Me.labMaxValue.Location = New System.Drawing.Point(0, 0)
        Me.labMaxValue.Name = "labMaxValue"
        Me.labMaxValue.TabIndex = 0
        Me.labMaxValue.Text = "---"
        '
        'picTrend
        '
        Me.picTrend.Location = New System.Drawing.Point(0, 0)
        Me.picTrend.Image = _trendUp
        Me.picTrend.Name = "picTrend"
        Me.picTrend.Size = New System.Drawing.Size(13, 17)
        '
        'labMinValue
        '
        Me.labMinValue.BackColor = ColorFromRgb((CType((BACK_COLOR), Integer)))
        Me.labMinValue.ForeColor = ColorFromRgb((CType((FORE_COLOR), Integer)))
        Me.labMinValue.Location = New System.Drawing.Point(0, 0)
        Me.labMinValue.Name = "labMinValue"
        Me.labMinValue.TabIndex = 0
        Me.labMinValue.Text = "---"
        '
        'clsResDisplay
        '
        Me.BackColor = ColorFromRgb((CType((BACK_COLOR), Integer)))
        Me.ForeColor = ColorFromRgb((CType((FORE_COLOR), Integer)))
        Me.Controls.Add(Me.picTrend)
        Me.Controls.Add(Me.labValue)
        Me.Controls.Add(Me.labMaxValue)
        Me.Controls.Add(Me.labMinValue)
        Me.Controls.Add(Me.labName)
        Me.ResumeLayout(False)

    End Sub

End Class
