<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmWorkCycle
    Inherits System.Windows.Forms.Form

    'Dispose - wymagane do czyszczenia zasobów u¿ywanych przez formularz.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)

        If disposing Then
            Font1.Dispose()
            Font2.Dispose()
            Font4.Dispose()
            Dim ctl As Control
            For Each ctl In Controls
                ctl.Dispose()
            Next
        End If

        MyBase.Dispose(disposing)

    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'frmWorkCycle
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(638, 455)
        Me.ControlBox = False
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmWorkCycle"
        Me.Text = "frmWorkCycle"
        Me.ResumeLayout(False)

    End Sub
End Class
