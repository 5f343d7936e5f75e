''' <summary>
''' Lets the user preview a document built from a stored template and a database record, page
''' through it, switch templates and print it. The constructor replaces the print source and hands
''' it FormReload as its callback. ShowDialog then sets the record filter or file path from the file
''' type, fills the template list through loadTemplates, loads the source and opens the form
''' modally. FormReload brings the preview image, page counter, paging buttons and preview click
''' handlers in line with the source, and paging and the preview dialog end by calling it. Printing
''' runs through a progress object while PrintSource waits on a flag that Print_th clears.
''' </summary>
Public Structure TwoStringLine
	
	Dim strLeft As String
	Dim strRight As String
	
	''' <summary>
	''' The right text defaults to an empty string, so a line with only left text needs just one
	''' argument.
	''' </summary>
	Sub New(ByVal _strLeft As String, Optional ByVal _strRight As String = "")
		strLeft = _strLeft
		strRight = _strRight
	End Sub
End Structure

Public Class frmPrintout
#Region "*** Property ***"

	'Const
	Private strPathPrintScreen As String

	'Template
	Private tmplPatch As String
	''' <summary>
	''' Holds template paths in the same order as the items of cmbTemplate; loadTemplates replaces
	''' it with ReDim, so these initial 11 slots only hold until the first load.
	''' </summary>
	Private arrTmpl(10) As String

	'Form info
	Private strFormTitle As String

	'section LostFocus
	Private lastSelected As Integer = -1

	''' <summary>
	''' Position of picPreview inside its panel, captured once in CreateForm; FormReload centers
	''' every page relative to it, so moving picPreview without updating these would shift the
	''' centering.
	''' </summary>
	Private imgPreviewStartTop As Integer
	Private imgPreviewStartLeft As Integer

	''' <summary>
	''' True while the preview MouseDown and MouseUp handlers are attached, so FormReload attaches
	''' them once and never stacks duplicates.
	''' </summary>
	Private bolHandlersAdded As Boolean
	''' <summary>
	''' PrintSource sets this flag and then waits on it, and Print_th clears it; bolPrintSuccessed
	''' is written before the flag drops, so the result is ready when the wait ends.
	''' </summary>
	Private bolPrinting As Boolean
	Private bolPrintSuccessed As Boolean

	'Fonts
	Private Font1 As System.Drawing.Font = New System.Drawing.Font("Arial", 1, FontStyle.Regular)
	''' <summary>
	''' Size 1 placeholders; CreateForm replaces Font1, Font2 and Font4 with fonts built from the
	''' log-font settings.
	''' </summary>
	Private Font2 As System.Drawing.Font = New System.Drawing.Font("Arial", 1, FontStyle.Bold)
	Private Font4 As System.Drawing.Font = New System.Drawing.Font("Arial", 1, FontStyle.Regular)

#End Region
#Region "*** Public ***"

	''' <summary>
	''' Builds a new print source for each new form, disposing any previous one first, and passes
	''' FormReload so the source can refresh this form. FormShow uses arrLabelCaption(1),
	''' arrLabelCaption(2) and cmbTarget, which exist only after CreateForm has built them.
	''' </summary>
	Public Sub New()

		' НЕОБХОДИМЫЙ ДЛЯ КОНСТРУКТОРА ВЫЗОВ
			Me.InitializeComponent()

	'пересоздаем источник
	If prnSource IsNot Nothing Then
		prnSource.Dispose()
	End If
	' tmplPatch has not been assigned yet at this point; the template path reaches the source
	' later through FileName in loadTemplates or TemplateReload.
	prnSource = New clsPrintTemplate(Me.tmplPatch, AddressOf FormReload)

	FormShow()
	End Sub

	''' <summary>
	''' Undoes the status bar changes made while the form was shown: clears the title and brings
	''' back the quick menu icon that ShowDialog and FormReload hide.
	''' </summary>
	Public Sub FormClose(ByVal sender As Object, ByVal e As System.EventArgs)

	StatusBar.Text = ""
	StatusBar.ShowQuickMenuIco()

	MyBase.Close()
	End Sub

	''' <summary>
	''' Hides the base ShowDialog: it configures the source from PrintType and intID, loads it, and
	''' only then opens the form modally, so the call returns after the form closes. The Printout
	''' type shows a notice and returns without opening the form.
	''' </summary>
	Public Overloads Sub ShowDialog(Optional ByVal PrintType As Constans.FileType = FileType.Printout, Optional ByVal intID As Integer = 0)
		strFormTitle = arrLang("frmPrint_007")
		
	StatusBar.Text = strFormTitle

	'print what?
	Select Case PrintType


		Case FileType.Printout
			'Печать файла должен инициировать объект прнтаута. По задумке с помщью функии printout-а и след метода:
			'LoadFromfile(ByVal intID As Integer)

			Dim msg As mDecisionWindow
			msg = New mDecisionWindow(cDecisionWindow.MESSAGE_BOX, cDecisionIco.EXCLAMATION, Me.strFormTitle, arrLang("frmPrint_004"), False, clsLabel2.TextAlignType.MiddleCenter, Nothing, Nothing)
			msg.ShowDialog()
			msg.Dispose()
			Exit Sub

		Case FileType.Tmpl_Firm
			' Each template type filters the source on its own ID column; for example, Tmpl_Firm
			' with intID 42 gives the filter C_ID=42.
			prnSource.DB_Where = "C_ID=" & intID.ToString

		Case FileType.Tmpl_Object
			prnSource.DB_Where = "O_ID=" & intID.ToString

		Case FileType.Tmpl_Fuel
			prnSource.DB_Where = "F_ID=" & intID.ToString

		Case FileType.Tmpl_Person
			prnSource.DB_Where = "P_ID=" & intID.ToString

		Case FileType.Tmpl_Image, FileType.Tmpl_Printscreen
			'не используется
			Dim rslt As Collection
			rslt = Nothing
			' Image types take the file path from the index table record with this ID; if no
			' record comes back, FileSRC is left as it was.
			rslt = clsDataBase.mGetRecord(clsDataBase.TableName.IndexFile, "I_PATCH", "I_ID=" & intID, "")
			If rslt IsNot Nothing Then
				prnSource.FileSRC = CType(rslt.Item("I_PATCH"), String)
			End If

		Case Else
	End Select

		loadTemplates(PrintType)

		' A saved printout is loaded by its ID, and the template list is locked so its template
		' cannot change; every other type loads with the first template that loadTemplates chose.
		If PrintType = FileType.Tmpl_Printout Then
			prnSource.LoadFromfile(intID.ToString)
			Me.cmbTemplate.Enabled = False
		Else
			Me.cmbTemplate.Enabled = True
			prnSource.Load()
		End If
		
	StatusBar.HideQuickMenuIco()

	Me.TopMost = True
	' Mono shows no disabled form modally (the panel did), and the designer starts it disabled.
	Me.Enabled = True
	MyBase.ShowDialog()
	End Sub

#End Region
#Region "*** Private ***"

	''' <summary>
	''' Builds all controls in code. The preview panel goes in the left column, and the print button
	''' and option panels go in the right column at x 424. A bottom bar at y 380 holds the close,
	''' paging, snapshot, help and save buttons over the info label.
	''' </summary>
	Private Sub CreateForm()

	SuspendLayout()

	'create fonts
	Font1 = FontFromLogFont(Font_24px_normal)
	Font2 = FontFromLogFont(Font_24px_bold)
	Font4 = FontFromLogFont(Font_14px_bold)

	Const col1 As Integer = 3
	Const col2 As Integer = 424
	Dim _btn As mGraphicButton
	Dim rowPosition As Integer

	'--1
	'3. Button
	btnPrint = New clsButton
	btnPrint.Location = New Point(col2 + 21, 5)
	btnPrint.Size = New Size(100 + 66, 105)
	btnPrint.Text = arrLang("frmPrint_007")
	btnPrint.Font = Font2
	btnPrint.IMG_Normal = clsResources.getBitmap("frm_DateTime_btnReset_Up")
	btnPrint.IMG_Normal_over = clsResources.getBitmap("frm_DateTime_btnReset_Down")
	AddHandler btnPrint.Click, AddressOf PrintSource
	Controls.Add(btnPrint)


	'--2
	'0. Panel preview
	arrLabelCaption(0) = New clsLabel2
	arrLabelCaption(0).Location = New Point(col1, 3)
	arrLabelCaption(0).Size = New Size(415, 374)
	arrLabelCaption(0).TextAlign = clsLabel2.TextAlignType.TopCenter
	arrLabelCaption(0).Text = ""
	arrLabelCaption(0).BackgroundImg = clsResources.getBitmap("frm_PrintoutPrev_bg")
	Me.Controls.Add(arrLabelCaption(0))
		'0.0 img Preview 
		Me.picPreview = New mStretchPictbox
		' picPreview is a child of the preview panel, so its location is relative to the panel;
		' its 406x368 size is the box FormReload centers each page in.
		Me.picPreview.Name = "picPreview"
		Me.picPreview.Size = New Size(406, 368)
		Me.picPreview.Location = New Point(4, 3)
		arrLabelCaption(0).Controls.Add(Me.picPreview)

	'store top and left
	Me.imgPreviewStartTop = Me.picPreview.Top
	Me.imgPreviewStartLeft = Me.picPreview.Left

	'5. template cmb
	arrLabelCaption(1) = New clsLabel2
	arrLabelCaption(1).Location = New Point(col2, 115)
	arrLabelCaption(1).Size = New Size(210, 80)
	arrLabelCaption(1).Text = arrLang("frmPrint_005")
	arrLabelCaption(1).Font = Font1
	arrLabelCaption(1).TextMarginTop = 6
	arrLabelCaption(1).TextMarginLeft = 6
	arrLabelCaption(1).TextAlign = clsLabel2.TextAlignType.TopLeft
	arrLabelCaption(1).BackgroundImg = clsResources.getBitmap("frm_PrintoutPrev_Combo")
	Me.Controls.Add(arrLabelCaption(1))

	' FormShow fills this list with a single entry, and PrintSource reads its selected index.
	Me.cmbTarget = New ComboBox
	Me.cmbTarget.Font = New System.Drawing.Font("Arial", 20, FontStyle.Regular)
	Me.cmbTarget.Location = New Point(5, 35)
	Me.cmbTarget.Name = "cmbTarget"
	Me.cmbTarget.Size = New Size(200, 26)
	arrLabelCaption(1).Controls.Add(Me.cmbTarget)

	'4. template cmb
	arrLabelCaption(2) = New clsLabel2
	arrLabelCaption(2).Location = New Point(col2, 200)
	arrLabelCaption(2).Size = New Size(210, 80)
	arrLabelCaption(2).Text = arrLang("frmPrint_006")
	arrLabelCaption(2).Font = Font1
	arrLabelCaption(2).TextMarginTop = 6
	arrLabelCaption(2).TextMarginLeft = 6
	arrLabelCaption(2).TextAlign = clsLabel2.TextAlignType.TopLeft
	arrLabelCaption(2).BackgroundImg = clsResources.getBitmap("frm_PrintoutPrev_Combo")
	Me.Controls.Add(arrLabelCaption(2))

	Me.cmbTemplate = New ComboBox
	Me.cmbTemplate.Font = New System.Drawing.Font("Arial", 20, FontStyle.Regular)
	Me.cmbTemplate.Location = New Point(5, 35)
	Me.cmbTemplate.Name = "cmbTemplate"
	Me.cmbTemplate.Size = New Size(200, 26)
	arrLabelCaption(2).Controls.Add(Me.cmbTemplate)

	'-
	'6. Info page
	arrLabelCaption(3) = New clsLabel2
	arrLabelCaption(3).Location = New Point(col2, 297)
	arrLabelCaption(3).Size = New Size(210, 80)
	' The 1/2 counter is only initial text; FormReload rewrites it with the real page and count,
	' or with 0/0 when nothing is loaded.
	arrLabelCaption(3).Text = arrLang("frmPrint_003") & ":" & ControlChars.NewLine & "1/2"
	arrLabelCaption(3).Font = Font1
	arrLabelCaption(3).TextMarginTop = 0
	arrLabelCaption(3).TextMarginLeft = 0
	arrLabelCaption(3).TextAlign = clsLabel2.TextAlignType.MiddleCenter
	arrLabelCaption(3).BackgroundImg = clsResources.getBitmap("frm_PrintoutPrev_Combo")
	Me.Controls.Add(arrLabelCaption(3))

	'---
	'1.0 BtnClose
	btnClose = New mGraphicButton
	btnClose.Name = "btnClose"
	btnClose.Text = ""
	btnClose.Location = New Point(0, 380)
	btnClose.Size = New Size(50, 50)
	btnClose.PlacementType = PlacementType.ONLY_ICO
	btnClose.IcoFilePath = "btn_46x46_cancel"
	btnClose.GreyedIcoFilePath = "btn_46x46_cancel"
	Controls.Add(btnClose)
	AddHandler btnClose.Click, AddressOf FormClose
	'1.1 next page
	btnScrollUp = New mGraphicButton
	btnScrollUp.Name = "btnScrollUp"
	btnScrollUp.Text = ""
	btnScrollUp.Location = New Point(590, 380)
	btnScrollUp.Size = New Size(50, 50)
	btnScrollUp.PlacementType = PlacementType.ONLY_ICO
	btnScrollUp.IcoFilePath = "ico_46x46_up"
	btnScrollUp.GreyedIcoFilePath = "ico_46x46_up_OFF"
	Controls.Add(btnScrollUp)
	' btnScrollUp moves forward a page and btnScrollDown moves back; FormReload disables each one
	' on the last or first page.
	AddHandler btnScrollUp.Click, AddressOf pageNext_click
	'1.2 Scroll dow
	Me.btnScrollDown = New mGraphicButton
	Me.btnScrollDown.Name = "btnScrollDown"
	Me.btnScrollDown.Text = ""
	Me.btnScrollDown.Location = New Point(540, 380)
	Me.btnScrollDown.Size = New Size(50, 50)
	Me.btnScrollDown.PlacementType = PlacementType.ONLY_ICO
	Me.btnScrollDown.IcoFilePath = "ico_46x46_down"
	Me.btnScrollDown.GreyedIcoFilePath = "ico_46x46_down_OFF"
	Me.Controls.Add(Me.btnScrollDown)
	AddHandler Me.btnScrollDown.Click, AddressOf pagePrev_click
	'1.3 print-screen
	_btn = New mGraphicButton
	_btn.Name = "btnSnapShot"
	_btn.Text = ""
	_btn.Location = New Point(490, 380)
	_btn.Size = New Size(50, 50)
	_btn.PlacementType = PlacementType.ONLY_ICO
	_btn.IcoFilePath = "ico_46x46_snapshot"
	Me.Controls.Add(_btn)
	AddHandler _btn.Click, AddressOf SnapShotMe
	'1.4 somebody help me *.*
	_btn = New mGraphicButton
	_btn.Name = "btnHelpShow"
	_btn.Text = ""
	_btn.Location = New Point(440, 380)
	_btn.Size = New Size(50, 50)
	_btn.PlacementType = PlacementType.ONLY_ICO
	_btn.IcoFilePath = "ico_46x46_help"
	AddHandler _btn.Click, AddressOf modMain.ShowScreenHelp
	Me.Controls.Add(_btn)
	'1.5 save
	btnSave = New mGraphicButton
	btnSave.Name = "btnSave"
	btnSave.Text = ""
	btnSave.Location = New Point(390, 380)
	btnSave.Size = New Size(50, 50)
	btnSave.PlacementType = PlacementType.ONLY_ICO
	btnSave.IcoFilePath = "btn_Save"
	btnSave.GreyedIcoFilePath = "ico_46x46_save_OFF"
	btnSave.Enabled = False
	Controls.Add(btnSave)

	'1.5 info
	lblInfo = New clsLabel2
	' lblInfo is added after the bottom buttons, and WinForms places later-added controls lower in
	' z-order, so the buttons stay on top of it. The 53 left margin keeps its text clear of the
	' 50-wide close button.
	lblInfo.Text = ""
	lblInfo.Font = FontFromLogFont(Font_12px_bold)
	lblInfo.TextAlign = clsLabel2.TextAlignType.TopLeft
	lblInfo.TextMarginLeft = 53
	lblInfo.Size = New Size(640, 50)
	lblInfo.Location = New Point(0, 380)
	lblInfo.BackgroundImg = clsResources.getBitmap("bg_naviBar_1_5")
	Controls.Add(lblInfo)

	End Sub

	''' <summary>
	''' Runs after loads and page changes. With no page or no load, it shows the source's error and
	''' 0/0 and blocks printing and preview clicks. Otherwise it centers the page, shows its info
	''' and counter, and sets the paging buttons by position.
	''' </summary>
	Private Sub FormReload()
	' The designer starts the form disabled, and it is disabled while it reloads. Both branches set
	' Enabled back to True, so a form without a page can still be closed.
	Me.Enabled = False
	StatusBar.Text = strFormTitle

	'is data
	If (prnSource.BmpPage Is Nothing) Or Not prnSource.Loaded Then
		'remove preview img handlers
		RemoveHandler picPreview.MouseDown, AddressOf ClickBeep
		' RemoveHandler does nothing for a handler that was never added, so this branch also works
		' before any page has been shown.
		RemoveHandler picPreview.MouseUp, AddressOf PreviewPrint
		Me.bolHandlersAdded = False

		btnPrint.Enabled = False
		lblInfo.Text = textPart(prnSource.ErrorMessage, lblInfo.Font, 322)
		arrLabelCaption(3).Text = arrLang("frmPrint_003") & ": 0/0"
		Me.Enabled = True
		Exit Sub
	End If

		btnPrint.Enabled = True

		Dim sz As Size
		' The size returned for the 406x368 box is centered on its midpoint, 184 down and 203
		' across from the stored origin. For example, a 300x368 result with origin (4,3) gives Top
		' 3+184-184=3 and Left 4+203-150+1=58.
		sz = ResizePictureBox(prnSource.BmpPage.Size, New Size(406, 368))
		Me.picPreview.Top = CInt((Me.imgPreviewStartTop + 184) - sz.Height / 2.0R)
		Me.picPreview.Left = CInt((Me.imgPreviewStartLeft + 203) - sz.Width / 2.0R + 1)
		Me.picPreview.Size = sz
		Me.picPreview.Image = prnSource.BmpPage

		lblInfo.Text = textPart(prnSource.Info, lblInfo.Font, 322)
		arrLabelCaption(3).Text = arrLang("frmPrint_003") & ":" & ControlChars.NewLine & prnSource.PageNo & "/" & prnSource.MaxPage
		' Example: page 1 of 1 disables both paging buttons, while page 2 of 3 enables both.
		If prnSource.PageNo >= prnSource.MaxPage Then
			btnScrollUp.Enabled = False
		Else
			btnScrollUp.Enabled = True
		End If

		If prnSource.PageNo <= 1 Then
			btnScrollDown.Enabled = False
		Else
			btnScrollDown.Enabled = True
		End If

		'add image preview handlers
		If Not Me.bolHandlersAdded Then
			AddHandler picPreview.MouseDown, AddressOf ClickBeep
			AddHandler picPreview.MouseUp, AddressOf PreviewPrint
			Me.bolHandlersAdded = True
		End If

	StatusBar.HideQuickMenuIco()

	Me.Enabled = True
	End Sub

	''' <summary>
	''' Reads every index file record whose I_TYPE equals the byte value of PrintType and fills
	''' arrTmpl and cmbTemplate in parallel, then selects the first template. When no records come
	''' back, the list and the source's FileName stay unchanged.
	''' </summary>
	Private Sub loadTemplates(ByVal PrintType As Constans.FileType)
		Dim result() As Collection = Nothing

	'print what?
	Select Case PrintType

		Case FileType.Printout
			'Печать файла должен инициировать объект прнтаута. По задумке с помщью функии printout-а и след метода:
			'LoadFromfile(ByVal intID As Integer)
			Dim msg As mDecisionWindow
			msg = New mDecisionWindow(cDecisionWindow.MESSAGE_BOX, cDecisionIco.EXCLAMATION, Me.strFormTitle, arrLang("frmPrint_004"), False, clsLabel2.TextAlignType.MiddleCenter, Nothing, Nothing)
			msg.ShowDialog()
			msg.Dispose()
			Exit Sub

		Case Else
			'poluchaem vse imeyushiesya shablony
			result = clsDataBase.mGetRecords(clsDataBase.TableName.IndexFile, "*", "I_TYPE=" & CByte(PrintType), "")

	End Select

		'are there the templates?
		If result IsNot Nothing Then
			'Изменение размера массива
			ReDim arrTmpl(result.Length)

			' Using result.Length as the ReDim upper bound gives one more slot than there are
			' records; that last slot stays Nothing and has no matching combo item.
			Dim i As Integer
			Me.cmbTemplate.Items.Clear()
			For i = 0 To result.Length - 1
				arrTmpl(i) = CType(result(i).Item("I_PATCH"), String)
				Me.cmbTemplate.Items.Add(result(i).Item("I_NAME"))
			Next i

		' The first path is set before the change handler is attached, so setting SelectedIndex to
		' 0 here does not fire TemplateReload; lastSelected records that index for
		' TemplateReload's check.
		prnSource.FileName = arrTmpl(0)
		Me.lastSelected = 0
		cmbTemplate.SelectedIndex = 0
		AddHandler cmbTemplate.SelectedIndexChanged, AddressOf TemplateReload
		End If
	End Sub

	''' <summary>
	''' Sets the panel captions and the output target list; the constructor calls it after the
	''' source is rebuilt.
	''' </summary>
	Private Sub FormShow()
	StatusBar.Text = strFormTitle

	Me.arrLabelCaption(1).Text = arrLang("frmPrint_005") & ":"
	Me.arrLabelCaption(2).Text = arrLang("frmPrint_006") & ":"

	Me.cmbTarget.Items.Clear()
	Me.cmbTarget.Items.Add("> 'png'")
	Me.cmbTarget.SelectedIndex = 0
	End Sub

	''' <summary>
	''' Loads the path matching the chosen item into the source. The guard skips reloading the index
	''' already loaded, and lastSelected is updated only after Load returns.
	''' </summary>
	Private Sub TemplateReload(ByVal sender As Object, ByVal e As EventArgs)
		If Me.lastSelected = cmbTemplate.SelectedIndex Then Exit Sub
		Me.tmplPatch = arrTmpl(cmbTemplate.SelectedIndex)
		prnSource.FileName = Me.tmplPatch
		' Clearing the picture first keeps the previous template's page from showing while the new
		' one loads.
		Me.picPreview.Image = Nothing
		prnSource.Load()
		Me.lastSelected = cmbTemplate.SelectedIndex
	End Sub

	''' <summary>
	''' Runs the print through a progress object and stays here until it finishes, pumping messages
	''' with DoEvents every 100 ms so the form keeps drawing. Print and Close are disabled
	''' meanwhile, so a second print cannot start and the form cannot close mid-print.
	''' </summary>
	Private Sub PrintSource(ByVal sender As Object, ByVal e As EventArgs)
		Me.btnPrint.Enabled = False
		Me.btnClose.Enabled = False
		Me.picPreview.Image = Nothing
		bolPrinting = True

		Dim po As ProgressObj
		po = New ProgressObj(arrLang("frmPrint_008"), arrLang("frmPrint_010"))
		po.dlgToDo = New Dlg_NoArgs(AddressOf Print_th)

		' BeginInvoke queues ShowProgress on the form's thread, so it starts once the loop below
		' pumps messages; the loop ends when Print_th clears bolPrinting.
		Me.BeginInvoke(New Dlg_NoArgs(AddressOf po.ShowProgress))

		While bolPrinting
			DoEvents()
			Threading.Thread.Sleep(100)
		End While

		Try
			If bolPrintSuccessed Then
				Dim strMsgSuccessed As String

				' Both cases use the same message key, so the text shown does not depend on the
				' selected target.
				Select Case Me.cmbTarget.SelectedIndex

					Case 0 'printing
						strMsgSuccessed = arrLang("frmPrint_009") 'Printing complete successful.

					Case Else 'PNG image
						strMsgSuccessed = arrLang("frmPrint_009") 'Image created successful.
				End Select

				Dim msgboxTemp As mDecisionWindow
				msgboxTemp = New mDecisionWindow(cDecisionWindow.MESSAGE_BOX, cDecisionIco.INFO, arrLang("frmPrint_008"), strMsgSuccessed, False, clsLabel2.TextAlignType.MiddleCenter, Nothing, Nothing)
				msgboxTemp.ShowDialog()
				msgboxTemp.Dispose()

				' The preview was cleared before printing and is restored from the source only on
				' success; on failure the source's error message goes to lblInfo instead.
				picPreview.Image = prnSource.BmpPage
			Else
				Me.lblInfo.Text = textPart("Error: " + prnSource.ErrorMessage, lblInfo.Font, 322)
			End If
		Catch ex As Exception
			Me.lblInfo.Text = textPart("Unexpected error:" + ControlChars.NewLine + ex.Message, lblInfo.Font, 322)
		Finally
			' Finally re-enables both buttons even after an exception, so the form can be closed
			' after any print attempt.
			Me.btnPrint.Enabled = True
			Me.btnClose.Enabled = True
		End Try
	End Sub

	''' <summary>
	''' Work handed to the progress object; it stores the print result before clearing bolPrinting,
	''' because PrintSource reads bolPrintSuccessed as soon as the flag drops.
	''' </summary>
	Private Sub Print_th()
		DoEvents()
		bolPrintSuccessed = prnSource.Print
		bolPrinting = False
	End Sub

	''' <summary>
	''' Releasing the mouse over the preview opens the full preview dialog; afterwards FormReload
	''' re-syncs the counter and buttons with whatever page the source is on.
	''' </summary>
	Private Sub PreviewPrint(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

	'img preview
	Dim frmtmp As frmPreview
	frmtmp = New frmPreview
	frmtmp.ShowDialog(0)
	frmtmp.Dispose()

	'perezagruzka
	FormReload()
	End Sub

	Private Sub pagePrev_click(ByVal sender As Object, ByVal e As EventArgs)
		' FormReload already disables this button on page 1, and this guard also makes a click
		' there change nothing.
		If prnSource.PageNo = 1 Then Exit Sub

		Me.picPreview.Image = Nothing
		prnSource.setPage(prnSource.PageNo - 1)
		FormReload()
	End Sub

	Private Sub pageNext_click(ByVal sender As Object, ByVal e As EventArgs)
		' Same boundary rule as pagePrev_click, for the last page.
		If prnSource.PageNo = prnSource.MaxPage Then Exit Sub

		Me.picPreview.Image = Nothing
		prnSource.setPage(prnSource.PageNo + 1)
		FormReload()
	End Sub

	''' <summary>
	''' Beep
	''' </summary>
	''' <param name="sender"></param>
	''' <param name="e"></param>
	''' <remarks></remarks>
	Private Sub ClickBeep(ByVal sender As Object, ByVal e As MouseEventArgs)
		' Only a left-button press beeps; other buttons pass silently.
		If e.Button = Windows.Forms.MouseButtons.Left Then
			BeepShort()
		End If
	End Sub

	''' <summary>
	''' The snapshot button and the PrintScreen key both call SnapShot, each with a different first
	''' argument.
	''' </summary>
	Private Sub SnapShotMe(ByVal sender As Object, ByVal e As EventArgs)
		SnapShot("device", Nothing)
	End Sub

	''' <summary>
	''' Handles key presses that reach the form itself; only PrintScreen is acted on.
	''' </summary>
	Private Sub frmMain_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

	Select Case e.KeyCode

		Case Keys.PrintScreen
			SnapShot("pendrive", Nothing)

	End Select
	End Sub

#End Region

End Class
