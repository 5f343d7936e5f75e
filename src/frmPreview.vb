' Modal print-preview window that shows one page bitmap from the shared prnSource template in a
' scrollable panel, with a button bar beneath it. ShowDialog can first rebuild prnSource from an
' image file found by record ID. FormShow then puts the bitmap at natural size, and FormReload
' refreshes the status bar and paging buttons. The zoom buttons resize the stretched picture box
' in 10% steps and keep repeating while held; MouseDown loops poll the bolAutoReg flag, which
' MouseUp or a zoom limit clears. Dragging the picture pans the panel, and paging swaps in the
' template's next or previous bitmap.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D

Public Class frmPreview

	Private pContainer As System.Windows.Forms.Panel
	Private picTmpl As System.Windows.Forms.PictureBox ' Container predlohy (slajdu)
	Private strFormTitle As String
	''' <summary>
	''' Current display size as a percentage of the page bitmap's pixel size; multiples of 10 come
	''' from the zoom steps, and any other value is a fit-to-panel size set by zoomOut.
	''' </summary>
	Private intZoom As Integer = 100
	''' <summary>
	''' Set by a zoom button's MouseDown to start auto-repeat; cleared by MouseUp (zoomBtn_up) or by
	''' zoomIn/zoomOut at a limit, which ends the polling loops.
	''' </summary>
	Private bolAutoReg As Boolean

	''' <summary>
	''' Screen coordinates from Control.MousePosition rather than picture coordinates, so they stay
	''' comparable while the panel scrolls under the cursor.
	''' </summary>
	Private x, y As Integer ' urceni pozice pro pohyb obrazkem	

	Private Const HORZRES As Integer = 8
	Private Const VERTRES As Integer = 10
	Private Const cMOVE As Integer = 5 ' nejmensi vzdalenost pro pohyb obrazkem
	Private Const cSTEP As Integer = 10

	Private btnZoomIn As mGraphicButton
	Private btnZoomOut As mGraphicButton
	Private btnScrollUp As mGraphicButton
	Private btnScrollDown As mGraphicButton
	Private btnSave As mGraphicButton

    ''' <summary>
    ''' Placeholders only; CreateForm replaces both with fonts built from the shared log-font
    ''' definitions.
    ''' </summary>
    Private Font1 As System.Drawing.Font = New System.Drawing.Font("Arial",1,FontStyle.Regular)
    Private Font4 As System.Drawing.Font = New System.Drawing.Font("Arial",1,FontStyle.Regular)

	''' <summary>
	''' Sizes the form to the 640-wide area below a 50-pixel strip at the top, and turns on
	''' KeyPreview so the form's KeyDown sees PrintScreen even when a child control has focus.
	''' </summary>
	Public Sub New()
		MyBase.New
        
		InitializeComponent
		Me.SuspendLayout
		Me.Size = New System.Drawing.Size(640,480-50)
		Me.Location = New Point(0,50)
		Me.BackColor = Color.FromArgb(113,147,174)
		Me.KeyPreview = True
		CreateForm
	End Sub

	''' <summary>
	''' Does nothing when the template has no page bitmap, leaving the placeholder image; otherwise
	''' disposes the picture box's current image before showing the page at its natural size.
	''' </summary>
	Private Sub FormShow
		If prnSource.BmpPage Is Nothing Then Exit Sub

		If Not picTmpl.Image Is Nothing Then
			picTmpl.Image.Dispose
		End If

		picTmpl.Image = prnSource.BmpPage
		picTmpl.Width = prnSource.BmpPage.Width
		picTmpl.Height = prnSource.BmpPage.Height

		' For a page wider than the panel this scrolls to the horizontal middle: a width of 1000
		' in the 640 panel gives -((640-1000)/2) = 180.
		pContainer.AutoScrollPosition = New Point(-((pContainer.Width-picTmpl.Width)/2),0)

		' A narrower page is centred through its Left; a wider one is placed at the scroll origin,
		' because child positions in an auto-scrolling panel are offset by the current scroll
		' position.
		If prnSource.BmpPage.Width < pContainer.Width Then
			picTmpl.Left = ((pContainer.Width-prnSource.BmpPage.Width)/2)
		Else
			picTmpl.Left = pContainer.AutoScrollPosition.X
		End If

		FormReload
	End Sub
	
	''' <summary>
	''' Shows page number, page count and zoom percent, and enables the paging buttons only when the
	''' template holds more than one page.
	''' </summary>
	Private Sub FormReload()
		
		StatusBar.Text = arrLang.Item("frmPreview_001") & ": " & prnSource.PageNo.ToString & "/" & prnSource.MaxPage.ToString & ", " & arrLang.Item("frmPreview_001") & " : " & intZoom & "%"
		
		If prnSource.MaxPage > 1 Then
			btnScrollDown.Enabled = True
			btnScrollUp.Enabled   = True
		Else
			btnScrollDown.Enabled = False
			btnScrollUp.Enabled   = False
		End If
		
		StatusBar.HideQuickMenuIco 
	End Sub

	''' <summary>
	''' Shared MouseUp handler for both zoom buttons; clearing the flag ends whichever hold loop is
	''' running.
	''' </summary>
	Private Sub zoomBtn_up(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
		bolAutoReg = False
	End Sub

	''' <summary>
	''' Waits up to ten 50 ms slices while pumping messages so a MouseUp can arrive; a quick release
	''' exits here and leaves the single step to the Click handler. A longer hold then zooms out
	''' every 50 ms until release or until zoomOut reaches its floor.
	''' </summary>
	Private Sub zoomOut_down(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        bolAutoReg = True

        For i As Integer = 1 To 10 Step 1
            System.Threading.Thread.Sleep(50)
            DoEvents()
            If bolAutoReg = False Then Exit Sub
        Next

        Do While bolAutoReg = True
            zoomOut()
            System.Threading.Thread.Sleep(50)
            DoEvents()
        Loop
    End Sub
    Private Sub zoomOut_click(ByVal sender As Object, ByVal e As System.EventArgs)
        zoomOut()
    End Sub

    ''' <summary>
    ''' Same hold-to-repeat scheme as zoomOut_down, stepping zoomIn until release or the 100% cap.
    ''' </summary>
    Private Sub zoomIn_down(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        bolAutoReg = True

        For i As Integer = 1 To 10 Step 1
            System.Threading.Thread.Sleep(50)
            DoEvents()
            If bolAutoReg = False Then Exit Sub
        Next

        Do While bolAutoReg = True
            zoomIn()
            System.Threading.Thread.Sleep(50)
            DoEvents()
        Loop
    End Sub
    Private Sub zoomIn_click(ByVal sender As Object, ByVal e As System.EventArgs)
        zoomIn()
    End Sub

	Private Sub zoomOut
		' A zoom that is not a multiple of 10 is already the fit-to-panel size, so zooming out
		' stops here and halts any auto-repeat.
		If intZoom Mod 10 <> 0 Then 
			bolAutoReg = False
			Exit Sub
		End If

		Dim NewZoom As Integer = intZoom-10
		Dim PageHeight, PageWidth As Integer

		If prnSource.BmpPage Is Nothing Then Exit Sub

		PageWidth  = (prnSource.BmpPage.Width  * NewZoom)/100
		PageHeight = (prnSource.BmpPage.Height * NewZoom)/100

		' Once a 10% step leaves the page smaller than the panel in both directions, the zoom
		' snaps to the largest value that still fits, capped at 100. Example: a 1000x800 page in
		' the 640x380 panel stepping to 40% (400x320) gives height ratio Int(47.5) = 47 and width
		' ratio 64, so the zoom becomes 47 and the page 470x376.
		If PageWidth < pContainer.Width And PageHeight < pContainer.Height Then
			Dim newZoomH As Integer = Int(pContainer.Height/CDbl(prnSource.BmpPage.Height)*100)
			Dim newZoomW As Integer = Int(pContainer.Width/CDbl(prnSource.BmpPage.Width)*100)

			If newZoomH < newZoomW Then
				NewZoom = newZoomH
			Else
				NewZoom = newZoomW
			End If
			If NewZoom > 100 Then NewZoom = 100
			
			PageWidth  = (prnSource.BmpPage.Width  * NewZoom)/100
			PageHeight = (prnSource.BmpPage.Height * NewZoom)/100
		End If

		' Stretch mode makes the bitmap fill whatever size the box is given, which is how the zoom
		' is rendered.
		picTmpl.SizeMode = PictureBoxSizeMode.StretchImage
		picTmpl.Width  = PageWidth
		picTmpl.Height = PageHeight

		' Same centring rule as FormShow, applied to the scaled width.
		If PageWidth < pContainer.Width Then
			picTmpl.Left = ((pContainer.Width-PageWidth)/2)
		Else
			picTmpl.Left = pContainer.AutoScrollPosition.X
		End If

		intZoom = NewZoom
		
		FormReload
	End Sub

	Private Sub zoomIn
		' Rounds a fit-to-panel zoom down to its multiple of 10 before stepping, so 47 becomes 40
		' and then 50.
		If intZoom Mod 10 <> 0 Then intZoom = Int(intZoom/10)*10
		
		Dim NewZoom As Integer = intZoom+10
		Dim PageHeight, PageWidth As Integer

		If prnSource.BmpPage Is Nothing Then Exit Sub

		PageWidth  = (prnSource.BmpPage.Width  * NewZoom)/100
		PageHeight = (prnSource.BmpPage.Height * NewZoom)/100

		' Refuses to enlarge past the bitmap's own size: from 100 the step to 110 exceeds both
		' dimensions, so the zoom stays put and auto-repeat stops.
		If PageWidth > prnSource.BmpPage.Width And PageHeight > prnSource.BmpPage.Height Then
			bolAutoReg = False
			Exit Sub
		End If

		picTmpl.SizeMode = PictureBoxSizeMode.StretchImage
		picTmpl.Width = PageWidth
		picTmpl.Height = PageHeight

		If PageWidth < pContainer.Width Then
			picTmpl.Left = ((pContainer.Width-PageWidth)/2)
		Else
			picTmpl.Left = pContainer.AutoScrollPosition.X
		End If

		intZoom = NewZoom
		
		FormReload
	End Sub

	''' <summary>
	''' Once the cursor has moved at least 5 pixels from the anchor on an axis, the panel scrolls
	''' one step on that axis and the anchor moves to the cursor. The step is 10 * (100 / intZoom)
	''' pixels, so 20 at 50% and 10 at 100%.
	''' </summary>
	Private Sub Pic_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
		If e.Button = MouseButtons.Left Then
			Dim dx,dy,intX,intY As Integer

			dx = Control.MousePosition.X-x
			dy = Control.MousePosition.Y-y
			' AutoScrollPosition reads back as negative offsets but is set with positive ones,
			' hence the negation.
			intX = 0 - pContainer.AutoScrollPosition.X
			intY = 0 - pContainer.AutoScrollPosition.Y

			' A cursor moving right lowers the scroll offset, so the page follows the drag
			' direction.
			If dx >= 5 Then
				intX = 0 - pContainer.AutoScrollPosition.X - 10 * (100/intZoom)
				x = Control.MousePosition.X
			ElseIf dx <= -5 Then
				intX = 0 - pContainer.AutoScrollPosition.X + 10 * (100/intZoom)
				x = Control.MousePosition.X
			End If

			If dy >= 5 Then
				intY = 0 - pContainer.AutoScrollPosition.Y - 10 * (100/intZoom)
				y = Control.MousePosition.Y
			ElseIf dy <= -5 Then
				intY = 0 - pContainer.AutoScrollPosition.Y + 10 * (100/intZoom)
				y = Control.MousePosition.Y
			End If
			
			pContainer.AutoScrollPosition = New Point(intX,intY)
		End If
  	End Sub

	''' <summary>
	''' Records the drag anchor that Pic_MouseMove measures against.
	''' </summary>
	Private Sub Pic_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
		x = Control.MousePosition.X
		y = Control.MousePosition.Y
  	End Sub
	
	''' <summary>
	''' Stops at the last page. The picture box keeps its current size and stretch mode, so the new
	''' page is stretched to the size set by the last zoom.
	''' </summary>
	Private Sub pageNext_click(ByVal sender As Object, ByVal e As System.EventArgs)
		If prnSource.PageNo = prnSource.MaxPage Then Exit Sub
		prnSource.setPage(prnSource.PageNo+1)
		picTmpl.Image = prnSource.BmpPage
		FormReload
	End Sub	
	
	''' <summary>
	''' Stops at page 1; otherwise mirrors pageNext_click.
	''' </summary>
	Private Sub pagePrev_click(ByVal sender As Object, ByVal e As System.EventArgs)
		If prnSource.PageNo = 1 Then Exit Sub
		prnSource.setPage(prnSource.PageNo-1)
		picTmpl.Image = prnSource.BmpPage
		FormReload
	End Sub

	Private Sub SnapShotMe(ByVal sender As Object, ByVal e As System.EventArgs)
		SnapShot("device", Nothing)
    End Sub

	''' <summary>
	''' Clears the status text and restores the quick-menu icon that FormReload and ShowDialog hide,
	''' then closes.
	''' </summary>
	Public Sub FormClose(ByVal sender As Object, ByVal e As System.EventArgs)
		StatusBar.Text = ""
		StatusBar.ShowQuickMenuIco
		Me.Close
	End Sub

    Private bolDisposeImage As Boolean
	''' <summary>
	''' With intID 0 the window shows whatever page prnSource already holds; a positive ID replaces
	''' prnSource with a new template whose bitmap comes from the image file recorded for that ID.
	''' </summary>
	Public Overloads Sub ShowDialog(Optional ByVal intID As Integer = 0)
		strFormTitle = "Print Preview"
		StatusBar.Text = strFormTitle

        If intID > 0 Then
            Try

                ' Looks up the IndexFile record by I_ID; its I_PATCH field supplies the image file
                ' path.
                Dim srcFoto As Microsoft.VisualBasic.Collection = clsDataBase.mGetRecord(clsDataBase.TableName.IndexFile, "*", "I_ID=" & intID, "")
                If Not srcFoto Is Nothing Then
                    prnSource = Nothing
                    prnSource = New clsPrintTemplate

                    If System.IO.File.Exists(srcFoto("I_PATCH").ToString) = True Then
                        If Not prnSource.BmpPage Is Nothing Then prnSource.BmpPage.Dispose()

                        Dim imgSource As ImageLoader.ImgLoader = ImageLoader.ImgLoader.CreateFromFile(srcFoto("I_PATCH").ToString)

                        If Not prnSource.BmpPage Is Nothing Then prnSource.BmpPage.Dispose()
                        ' The loaded image is rendered into a fresh bitmap of the same size
                        ' through a device context, so the page no longer depends on the loader,
                        ' which is disposed next.
                        prnSource.BmpPage = New Bitmap(imgSource.Width, imgSource.Height)

                        Dim InfoGraphics As Graphics = Graphics.FromImage(prnSource.BmpPage)
                        Dim InfoGraphicsHdc As IntPtr = InfoGraphics.GetHdc()

                        imgSource.Image.Draw(InfoGraphicsHdc, New Rectangle(0, 0, prnSource.BmpPage.Width, prnSource.BmpPage.Height), Nothing)

                        ' The HDC must be released before the Graphics is disposed, since GDI+
                        ' drawing on that Graphics is blocked while the handle is held.
                        InfoGraphics.ReleaseHdc(InfoGraphicsHdc)
                        InfoGraphics.Dispose()
                        imgSource.Dispose()
                        bolDisposeImage = True
                    End If
                Else
                    ' With no record the page is cleared, so FormShow leaves the placeholder in
                    ' view.
                    If Not prnSource.BmpPage Is Nothing Then prnSource.BmpPage.Dispose()
                    prnSource.BmpPage = Nothing
                End If
            Catch ex As Exception
                ' Load errors are reported and the window still opens with whatever page state
                ' remains.
                MsgBox(ex.Message, MsgBoxStyle.Exclamation, strFormTitle)

            End Try
		End If

		FormShow
		StatusBar.HideQuickMenuIco
		' Set before the modal ShowDialog so the preview stays above other windows.
		Me.TopMost = True
		MyBase.ShowDialog
		
	End Sub
	
	''' <summary>
	''' Builds the 640x380 scrolling panel holding the picture box, then a row of 50x50 buttons
	''' along its bottom edge at y = 380.
	''' </summary>
	Private Sub CreateForm
		Me.SuspendLayout

		Font1 = FontFromLogFont(Font_24px_normal)
		Font4 = FontFromLogFont(Font_14px_bold)

		' container pro stenu

		pContainer = New System.Windows.Forms.Panel
		pContainer.AutoScroll = True
		pContainer.BackColor = Color.FromArgb(CInt(-5913646))
		pContainer.Location = New Point(0,0)
		pContainer.Size = New Size(640,480-50-50)

		Me.Controls.Add(pContainer)

		picTmpl = New PictureBox
		picTmpl.Location = New Point(0,0)
		picTmpl.Size = New Size(640,480-50-50)
		picTmpl.SizeMode = PictureBoxSizeMode.StretchImage
		' Placeholder shown until FormShow replaces and disposes it.
		picTmpl.Image = clsResources.getBitmap("no_image")
		AddHandler picTmpl.MouseMove, AddressOf Pic_MouseMove
		AddHandler picTmpl.MouseDown, AddressOf Pic_MouseDown
		pContainer.Controls.Add(picTmpl)

		Dim btnZoomOut As New mGraphicButton
		btnZoomOut.Name = "btnZoomOut"
		btnZoomOut.Text = ""
		btnZoomOut.Location = New Point(290,480-50-50)
		btnZoomOut.Size = New Size(50,50)
		btnZoomOut.PlacementType = PlacementType.ONLY_ICO
		btnZoomOut.IcoFilePath = "btn_50x50_zoomOut_Up"
		Me.Controls.Add(btnZoomOut)
		AddHandler btnZoomOut.Click, AddressOf zoomOut_click
		AddHandler btnZoomOut.MouseDown, AddressOf  zoomOut_down
		AddHandler btnZoomOut.MouseUp, AddressOf  zoomBtn_up

		Dim btnZoomIn As New mGraphicButton
		btnZoomIn.Name = "btnZoomIn"
		btnZoomIn.Text = ""
		btnZoomIn.Location = New Point(340,480-50-50)
		btnZoomIn.Size = New Size(50,50)
		btnZoomIn.PlacementType = PlacementType.ONLY_ICO
		btnZoomIn.IcoFilePath = "btn_50x50_zoomIn_Up"
		Me.Controls.Add(btnZoomIn)
		AddHandler btnZoomIn.Click, AddressOf zoomIn_click
		AddHandler btnZoomIn.MouseDown, AddressOf  zoomIn_down
		AddHandler btnZoomIn.MouseUp, AddressOf  zoomBtn_up

		Dim btnClose As New mGraphicButton
		btnClose.Name = "btnClose"
		btnClose.Text = ""
		btnClose.Location = New Point(0,480-50-50)
		btnClose.Size = New Size(50,50)
		btnClose.PlacementType = PlacementType.ONLY_ICO
		btnClose.IcoFilePath = "btn_46x46_cancel"
		Me.Controls.Add(btnClose)
		AddHandler btnClose.Click, AddressOf  FormClose

		' The paging buttons start disabled; FormReload enables them for multi-page templates.
		btnScrollUp = New mGraphicButton
		btnScrollUp.Name = "btnScrollUp"
		btnScrollUp.Text = ""
		btnScrollUp.Location = New Point(190+400,480-50-50)
		btnScrollUp.Size = New Size(50,50)
		btnScrollUp.PlacementType = PlacementType.ONLY_ICO
		btnScrollUp.IcoFilePath = "ico_46x46_up"
		btnScrollUp.GreyedIcoFilePath = "ico_46x46_up_OFF"
		btnScrollUp.Enabled = False
		Me.Controls.Add(btnScrollUp)
		AddHandler btnScrollUp.Click, AddressOf  pagePrev_click

		btnScrollDown = New mGraphicButton
		btnScrollDown.Name = "btnScrollDown"
		btnScrollDown.Text = ""
		btnScrollDown.Location = New Point(140+400,480-50-50)
		btnScrollDown.Size = New Size(50,50)
		btnScrollDown.PlacementType = PlacementType.ONLY_ICO
		btnScrollDown.IcoFilePath = "ico_46x46_down"
		btnScrollDown.GreyedIcoFilePath = "ico_46x46_down_OFF"
		btnScrollDown.Enabled = False
		Me.Controls.Add(btnScrollDown)
		AddHandler btnScrollDown.Click, AddressOf  pageNext_click
       
		Dim btnTakeSnapShot As New mGraphicButton
		btnTakeSnapShot.Name = "btnSnapShot"
		btnTakeSnapShot.Text = ""
		btnTakeSnapShot.Location = New Point(90+400,480-50-50)
		btnTakeSnapShot.Size = New Size(50,50)
		btnTakeSnapShot.PlacementType = PlacementType.ONLY_ICO
		btnTakeSnapShot.IcoFilePath = "ico_46x46_snapshot"
		Me.Controls.Add(btnTakeSnapShot)
		AddHandler btnTakeSnapShot.Click, AddressOf SnapShotMe
      
		Dim btnHelpShow As New mGraphicButton
		btnHelpShow.Name = "btnHelpShow"
		btnHelpShow.Text = ""
		btnHelpShow.Location = New Point(40+400,480-50-50)
		btnHelpShow.Size = New Size(50,50)
		btnHelpShow.PlacementType = PlacementType.ONLY_ICO
		btnHelpShow.IcoFilePath = "ico_46x46_help"
		AddHandler btnHelpShow.Click, AddressOf ShowScreenHelp
		Me.Controls.Add(btnHelpShow)

		btnSave = New mGraphicButton
		btnSave.Name = "btnSave"
		btnSave.Text = ""
		btnSave.Location = New Point(40+350,480-50-50)
		btnSave.Size = New Size(50,50)
		btnSave.PlacementType = PlacementType.ONLY_ICO
		btnSave.IcoFilePath = "btn_Save"
		btnSave.GreyedIcoFilePath = "ico_46x46_save_OFF"
		btnSave.Enabled = False
		Me.Controls.Add(btnSave)

		' Added last, so it sits behind the buttons in z-order and serves as the bar's background.
		Dim DolnaBelka As New mStretchPictbox
		DolnaBelka.Name = "DolnaBelka"
		DolnaBelka.Location = New Point(0,480-50-50)
		DolnaBelka.Size = New Size(640,50)
		DolnaBelka.Image = clsResources.getBitmap("bg_menuBar")
		Me.Controls.Add(DolnaBelka)

	End Sub
    ''' <summary>
    ''' Relies on KeyPreview: PrintScreen anywhere in the form takes a snapshot with the pendrive
    ''' target, while the snapshot button uses the device target.
    ''' </summary>
    Private Sub frmMain_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown	
				
	    Select Case e.KeyCode
		    Case Keys.PrintScreen
			     SnapShot("pendrive", Nothing)
	    End Select
    End Sub
End Class
