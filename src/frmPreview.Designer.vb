<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPreview
    Inherits System.Windows.Forms.Form

	'Uvolnuje aktivni zdroje
	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overloads Overrides Sub Dispose (ByVal disposing As Boolean)

        If bolDisposeImage = True And Not (picTmpl.Image Is Nothing) Then
            prnSource.Dispose()
        End If

		picTmpl.Image=Nothing


		Font1.Dispose
		Font4.Dispose
		MyBase.Dispose(disposing)
	End Sub

	''' <summary>
	'''  Required method for Designer support - do not modify
	'''  the contents of this method with the code editor.
	''' </summary>
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me.SuspendLayout
		'
		'frmPreview
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(96,96)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
		Me.AutoScroll = true
		Me.ClientSize = New System.Drawing.Size(638,455)
		Me.ControlBox = false
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
		Me.Name = "frmPreview"
		Me.Text = "frmPreview"
		Me.ResumeLayout(false)
	End Sub

End Class
