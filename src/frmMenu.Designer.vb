<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmMenu
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MenuStruct.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    Private btnClose As mGraphicButton
    Private BarsPanel As System.Windows.Forms.Panel

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'frmMenu
        '
        Me.SuspendLayout()
        '
        'BarsPanel
        '
        BarsPanel = New System.Windows.Forms.Panel
        BarsPanel.Location = New System.Drawing.Point(0, 0)
        BarsPanel.Size = New System.Drawing.Size(640, 378)
        BarsPanel.AutoScroll = False
        Me.Controls.Add(BarsPanel)
        '
        'btnClose
        '
        btnClose = New mGraphicButton
        btnClose.Name = "btnClose"
        btnClose.Text = ""
        btnClose.Location = New System.Drawing.Point(0, 380)
        btnClose.Size = New System.Drawing.Size(50, 50)
        btnClose.PlacementType = PlacementType.ONLY_ICO
        btnClose.IcoFilePath = "btn_46x46_cancel"
        AddHandler btnClose.Click, AddressOf CloseMenu
        Me.Controls.Add(btnClose)
        '
        'frmMenu
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = False
        Me.KeyPreview = True
        Me.ClientSize = New System.Drawing.Size(640, 430)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Location = New System.Drawing.Point(0, 50)
        Me.Name = "frmMenu"
        Me.Text = "frmMenu"
        Me.ResumeLayout(False)

    End Sub

End Class
