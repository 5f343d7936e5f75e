Partial Public Class clsGraphNavi

    Private labAxe_0 As clsLabel2
    Private labAxe_1 As clsLabel2
    Private labAxe_2 As clsLabel2
    Private labAxe_3 As clsLabel2
    Private labRangeMin As clsLabel2
    Private labRangeMax As clsLabel2
    Private progressBar As NaviBar

    Private Sub InitializeComponent()
        SuspendLayout()
        '**Bar
        progressBar = New NaviBar
        progressBar.Maximum = maxTimeSpam_
        progressBar.Size = New Size(400, 32)
        progressBar.Location = New Point(25, 30)
        'Bar markers
        labAxe_0 = New clsLabel2
        labAxe_0.Font = FontFromLogFont(GlobalVariables.Font_18px_normal)
        labAxe_0.Size = New Size(30, 20)
        labAxe_0.Location = New Point(414, 4)
        labAxe_0.Text = "0"
        labAxe_0.TextAlign = clsLabel2.TextAlignType.TopRight
        labAxe_0.BackColor = progressBar.ActiveColor
        labAxe_0.ForeColor = ColorFromRgb(&HEDF1F6)

        labAxe_1 = New clsLabel2
        labAxe_1.Font = FontFromLogFont(GlobalVariables.Font_18px_normal)
        labAxe_1.Size = New Size(30, 20)
        labAxe_1.Location = New Point(264, 4)
        labAxe_1.Text = "5"
        labAxe_1.TextAlign = clsLabel2.TextAlignType.TopRight
        labAxe_1.BackColor = progressBar.ActiveColor
        labAxe_1.ForeColor = ColorFromRgb(&HEDF1F6)

        labAxe_2 = New clsLabel2
        labAxe_2.Font = FontFromLogFont(GlobalVariables.Font_18px_normal)
        labAxe_2.Size = New Size(30, 20)
        labAxe_2.Location = New Point(152, 4)
        labAxe_2.Text = "10"
        labAxe_2.TextAlign = clsLabel2.TextAlignType.TopLeft
        labAxe_2.BackColor = progressBar.ActiveColor
        labAxe_2.ForeColor = ColorFromRgb(&HEDF1F6)

        labAxe_3 = New clsLabel2
        labAxe_3.Font = FontFromLogFont(GlobalVariables.Font_18px_normal)
        labAxe_3.Size = New Size(30, 20)
        labAxe_3.Location = New Point(4, 4)
        labAxe_3.Text = "15"
        labAxe_3.TextAlign = clsLabel2.TextAlignType.TopLeft
        labAxe_3.BackColor = progressBar.ActiveColor
        labAxe_3.ForeColor = ColorFromRgb(&HEDF1F6)

        'Bar ranges
        labRangeMin = New clsLabel2
        labRangeMin.Font = FontFromLogFont(GlobalVariables.Font_18px_normal)
        labRangeMin.Size = New Size(20, 20)
        labRangeMin.Location = New Point(430, progressBar.Top + 7)
        labRangeMin.Text = "0h"
        labRangeMin.BackColor = Color.FromArgb(90, 101, 107)
        labRangeMin.ForeColor = ColorFromRgb(&HEDF1F6)

        labRangeMax = New clsLabel2
        labRangeMax.Font = FontFromLogFont(GlobalVariables.Font_18px_normal)
        labRangeMax.Size = New Size(20, 20)
        labRangeMax.Location = New Point(0, progressBar.Top + 7)
        labRangeMax.Text = "1h"
        labRangeMax.BackColor = Color.FromArgb(90, 101, 107)
        labRangeMax.ForeColor = ColorFromRgb(&HEDF1F6)

        Size = New Size(450, 62)
        BackColor = Color.FromArgb(90, 101, 107)
        Controls.Add(progressBar)
        Controls.Add(labAxe_0)
        Controls.Add(labAxe_1)
        Controls.Add(labAxe_2)
        Controls.Add(labAxe_3)
        Controls.Add(labRangeMin)
        Controls.Add(labRangeMax)
        Name = "navigator"
        ResumeLayout(False)
    End Sub

End Class
