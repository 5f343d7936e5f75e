Partial Class mFastNavigation
    Inherits System.Windows.Forms.Form

    Friend WithEvents TimerHide As System.Windows.Forms.Timer

    Private Sub InitializeComponent()

        Me.TimerHide = New System.Windows.Forms.Timer
        Me.SuspendLayout()
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(113, Byte), Integer), CType(CType(147, Byte), Integer), CType(CType(174, Byte), Integer))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None

        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(638, 455)
        Me.Name = "mFastNavigation"
        Me.ResumeLayout(False)

        KeyPreview = True
    End Sub

End Class
