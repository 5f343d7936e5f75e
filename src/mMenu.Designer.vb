Partial Class mMenu
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'mMenu
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = False
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(113, Byte), Integer), CType(CType(147, Byte), Integer), CType(CType(174, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(640, 430)
        Me.ControlBox = False
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(0, 50)
        Me.Name = "mMenu"
        Me.Text = "mMenu"
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub

End Class
