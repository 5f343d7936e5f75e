''' <summary>
''' The screen shown while the program starts and shuts down: one line telling what is being done
''' and a bar that moves one step per finished stage, up to the number of steps given.
''' </summary>
Public Class frmSplashScr
    Inherits System.Windows.Forms.Form

    Public ProgressBar1 As ProgressBar
    Private lblInfo As clsLabel2

    Public Sub New(ByVal steps As Integer)
        Me.SuspendLayout()
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.ControlBox = False
        Me.StartPosition = FormStartPosition.Manual
        Me.Location = New Point(0, 0)
        Me.ClientSize = New Size(640, 480)
        Me.BackColor = Color.FromArgb(113, 147, 174)

        lblInfo = New clsLabel2
        lblInfo.Font = FontFromLogFont(Font_24px_bold)
        lblInfo.ForeColor = Color.White
        lblInfo.BackColor = Me.BackColor
        lblInfo.TextAlign = clsLabel2.TextAlignType.MiddleCenter
        lblInfo.Text = ""
        lblInfo.Bounds = New Rectangle(20, 300, 600, 50)
        Me.Controls.Add(lblInfo)

        ProgressBar1 = New ProgressBar
        ProgressBar1.Bounds = New Rectangle(20, 370, 600, 30)
        ProgressBar1.Minimum = 0
        ProgressBar1.Maximum = steps
        Me.Controls.Add(ProgressBar1)
        Me.ResumeLayout(False)
    End Sub

    Public Sub showInfo(ByVal strText As String)
        lblInfo.Text = strText
        lblInfo.Refresh()
    End Sub
End Class
