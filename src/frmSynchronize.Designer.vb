<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSynchronize : Inherits System.Windows.Forms.Form
#Region " Windows Form Designer generated code "

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        Font1.Dispose()
        Font4.Dispose()
        MyBase.Dispose(disposing)
    End Sub
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        SuspendLayout()
        '
        'frmSynchronize
        '
        AutoScaleDimensions = New System.Drawing.SizeF(96, 96)
        AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        AutoScroll = True
        ClientSize = New System.Drawing.Size(638, 455)
        ControlBox = False
        FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Name = "frmSynchronize"
        Text = "frmSynchronize"
        ResumeLayout(False)

    End Sub

#End Region
End Class
