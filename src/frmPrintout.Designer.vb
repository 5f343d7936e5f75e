<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPrintout
	Inherits System.Windows.Forms.Form

	'Form
	Private btnClose As mGraphicButton
	Private btnPageInfo As clsLabel2
	Private btnScrollDown As mGraphicButton
	Private btnScrollUp As mGraphicButton
	Private picPreview As mStretchPictbox
	Private btnPrint As clsButton
	Private cmbTemplate As ComboBox
	Private cmbTarget As ComboBox
	Private arrLabelCaption(6) As clsLabel2
	Private arrLabelParameters(6) As clsLabel2
	Private btnSave As mGraphicButton
	Private lblInfo As clsLabel2

	''' <summary>
	''' Освобождение ресурсов
	''' </summary>
	''' <param name="disposing"></param>
	''' <remarks></remarks>
	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
	'Освобождаем ресурсы, занятые объектом
	prnSource.Dispose()
	Font1.Dispose()
	Font2.Dispose()
	Font4.Dispose()

	'Уведомляем базовый класс Form об освобождении ресурсов
	MyBase.Dispose(disposing)
	End Sub

	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me.SuspendLayout()

		Me.CreateForm()

		'
		'frmPrintout
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
		Me.AutoScroll = True
		Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(113, Byte), Integer), CType(CType(147, Byte), Integer), CType(CType(174, Byte), Integer))
		Me.ClientSize = New System.Drawing.Size(638, 455)
		Me.ControlBox = False
		Me.Enabled = False
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
		Me.KeyPreview = True
		Me.Location = New System.Drawing.Point(0, 50)
		Me.Name = "frmPrintout"
		Me.Text = "FrmPrintout"
		Me.Size = New System.Drawing.Size(640, 430)
		Me.ResumeLayout(False)

	End Sub

End Class
