<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmStatus
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If Not Belka_150x54_on Is Nothing Then Belka_150x54_on.Dispose()
        If Not Belka_150x50_off Is Nothing Then Belka_150x50_off.Dispose()
        If Not Belka_150x54_off Is Nothing Then Belka_150x54_off.Dispose()
        If Not Belka_150x54_disabled Is Nothing Then Belka_150x54_disabled.Dispose()
        If Not Belka_150x50_disabled Is Nothing Then Belka_150x50_disabled.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'frmStatus
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(638, 455)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmStatus"
        Me.Text = "frmStatus"
        Me.ResumeLayout(False)

    End Sub

End Class
