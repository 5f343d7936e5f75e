''' <summary>
''' Modal picker that lists the active object rows, sorted by name, in six clickable panels paged by
''' up and down buttons, and stores the chosen row as the active object. The constructor builds the
''' controls, loads the rows and joins each to its image path, then draws the first page. FormReload
''' fills a page from intDisplayLine and intPrzesuniecie, and SelectData maps a clicked panel back
''' to its row with the same arithmetic. intSelectObjectID is the shared selection: FormReload
''' highlights the row carrying that ID, SelectData sets it, and OK saves it. The ShowDialog
''' overload seeds the selection from the stored setting before showing the form and copies the kept
''' row's company afterwards.
''' </summary>
Public Class frmObjectSelect
    ''' <summary>
    ''' O_ID of the highlighted row; 0 means nothing is chosen, and then OK does nothing.
    ''' </summary>
    Dim intSelectObjectID As Integer
    ''' <summary>
    ''' Loaded object rows in name order, or Nothing when the query returned none; each row may gain
    ''' an "ImageFullPath" entry from LoadUserImage.
    ''' </summary>
    Dim arrObject() As Collection
    Dim arrImage() As Collection
    ''' <summary>
    ''' Zero-based page index; page n starts at row n*6 before the shift below is applied.
    ''' </summary>
    Dim intDisplayLine As Integer = 0
    ''' <summary>
    ''' Number of rows the last page is pulled back so that it still fills all six panels; 0 on
    ''' every other page and whenever there are six rows or fewer.
    ''' </summary>
    Dim intPrzesuniecie As Integer
    ''' <summary>
    ''' Set by ShowDialog; when True, FormReload shows Cancel and moves OK to the left.
    ''' </summary>
    Dim bolCancelVisible As Boolean
    Dim Font1 As New Font("Arial", 20, FontStyle.Regular)
    Dim clrObjectStart As Color = Color.FromArgb(239, 238, 227) 'ramka i background po wejściu
    Dim clrObjectSelect As Color = Color.FromArgb(252, 240, 200) 'ramka i background przy selection
    Dim clrObjectFrame As Color = Color.FromArgb(54, 29, 19)
    Dim clrButtonPress As Color = Color.FromArgb(172, 94, 39)
    Dim clrButtonReleased As Color = Color.FromArgb(172, 94, 39)
    Dim clrButtonBorderLeftTop As Color = Color.FromArgb(250, 220, 108)
    Dim clrButtonBorderRightBottom As Color = Color.FromArgb(54, 29, 19)
    ''' <summary>
    ''' Six panels, indices 0 to 5; SelectData reads the panel index from the last character of each
    ''' panel's name, so the count must stay within one digit.
    ''' </summary>
    Dim arrPanel(5) As mFrameLabel
    ''' <summary>
    ''' Last clicked panel; it starts as a detached label so the scroll handlers can read IsFrame
    ''' before any click.
    ''' </summary>
    Dim lblLabelClick As mFrameLabel
    Dim ObrazekObiektu As mStretchPictbox
    Dim btnScrolUp As mGraphicButton
    Dim btnScrolDown As mGraphicButton
    Dim btnOK As mGraphicButton
    Dim btnCancel As mGraphicButton
    Dim lblInfo As clsLabel2
    ''' <summary>
    ''' Row index used after the dialog closes to look up the company; ShowDialog sets it for the
    ''' stored object and SelectData sets it on each click.
    ''' </summary>
    Dim intSelIndex As Integer
    Dim bmpObrazPliku As Bitmap
    Public Sub New()
        InitializeComponent()
        Me.SuspendLayout()
        Me.Size = New Size(640, 430)
        Me.Location = New Point(0, 50)
        Me.BackColor = Color.FromArgb(113, 147, 174)
        ' Lets the form see key presses first, so mTemp_KeyDown catches Print Screen whichever
        ' control has focus.
        Me.KeyPreview = True
        lblLabelClick = New mFrameLabel
        ObrazekObiektu = New mStretchPictbox
        With ObrazekObiektu
            .Name = "ObrazekObiektu"
            .Location = New Point(44, 63)
            .Size = New Size(110, 160)
            .Image = clsResources.getBitmap("no_image")
            .Visible = False
        End With
        Me.Controls.Add(ObrazekObiektu)

        Dim TloFormy As New mStretchPictbox
        With TloFormy
            .Name = "TloFormy"
            .Location = New Point(0, 0)
            .Size = New Size(640, 430)
            .Image = clsResources.getBitmap("frm_Dialog_logowanie")
            Me.Controls.Add(TloFormy)
        End With
        Dim TytulOkna As New mStretchPictbox
        With TytulOkna
            .Name = "TytulOkna"
            .MainText = arrLang.Item("frmObjectSel_001")
            .MainFont = Font1
            .Location = New Point(37, 13)
            .Size = New Size(560, 39)
            .Image = clsResources.getBitmap("frm_Dialog_belka")
            Me.Controls.Add(TytulOkna)
        End With
        btnOK = New mGraphicButton
        With btnOK
            .Name = "btnClose"
            .Text = "OK"
            .Location = New Point(220, 310)
            .Size = New Size(200, 50)
            .PressedColor = clrButtonPress
            .ReleasedColor = clrButtonReleased
            .IcoFilePath = "btn_OK_piasek"
            .PlacementType = PlacementType.ICO_NEXT_TO_TEXT
            ' The button's own font is disposed before the shared Font1 replaces it; Font1 is used
            ' by many controls at once, so it must live as long as the form.
            .Font.Dispose()
            .Font = Font1
            .Border_LeftTop = clrButtonBorderLeftTop
            .Border_RightBottom = clrButtonBorderRightBottom
        End With
        Me.Controls.Add(btnOK)
        AddHandler btnOK.Click, AddressOf FormSelectClose

        btnCancel = New mGraphicButton
        With btnCancel
            .Name = "btnCancel"
            .Text = arrLang.Item("txtCancel")
            ' Starts at the same spot as OK; FormReload places both buttons according to
            ' bolCancelVisible.
            .Location = New Point(220, 310)
            .Size = New Size(200, 50)
            .PressedColor = clrButtonPress
            .ReleasedColor = clrButtonReleased
            .IcoFilePath = "btn_cancel_piasek"
            .PlacementType = PlacementType.ICO_NEXT_TO_TEXT
            .Font.Dispose()
            .Font = Font1
            .Border_LeftTop = clrButtonBorderLeftTop
            .Border_RightBottom = clrButtonBorderRightBottom
        End With
        Me.Controls.Add(btnCancel)
        AddHandler btnCancel.Click, AddressOf FormClose

        btnScrolUp = New mGraphicButton
        With btnScrolUp
            .Name = "btnScrollUp"
            .Text = ""

            .Location = New Point(540, 60)
            .Size = New Size(50, 50)
            .PlacementType = PlacementType.ONLY_ICO
            .IcoFilePath = "btn_up"
            .GreyedIcoFilePath = "btn_up_OFF"

            .Border_LeftTop = clrButtonBorderLeftTop
            .Border_RightBottom = clrButtonBorderRightBottom
        End With
        Me.Controls.Add(btnScrolUp)
        AddHandler btnScrolUp.Click, AddressOf ScrollUp

        btnScrolDown = New mGraphicButton
        With btnScrolDown
            .Name = "btnScrolDown"
            .Text = ""

            .Location = New Point(540, 250)
            .Size = New Size(50, 50)
            .PlacementType = PlacementType.ONLY_ICO
            .IcoFilePath = "btn_down"
            .GreyedIcoFilePath = "btn_down_OFF"

            .Border_LeftTop = clrButtonBorderLeftTop
            .Border_RightBottom = clrButtonBorderRightBottom
        End With
        Me.Controls.Add(btnScrolDown)
        AddHandler btnScrolDown.Click, AddressOf ScrolDown

        lblInfo = New clsLabel2
        With lblInfo
            .Name = "lblInfo"
            .Text = ""
            .Font = FontFromLogFont(Font_12px_bold)
            .TextAlign = clsLabel2.TextAlignType.TopLeft
            .BackColor = clrObjectStart
            .Size = New Size(112, 57)
            .Location = New Point(42, 239)
        End With
        Me.Controls.Add(lblInfo)
        Dim i As Integer
        For i = 0 To 5 Step 1
            arrPanel(i) = New mFrameLabel
            With arrPanel(i)

                ' SelectData parses the trailing digit of this name as the panel index.
                .Name = "lblOperatorName_" & i
                .Text = "operatorek " & i
                .Font = Font1
                .TextAlignment = mFrameLabel.Alignment.Left
                .FrameColor = clrObjectFrame
                .IsFrame = False
                .BackColor = clrObjectStart
                .Size = New Size(355, 39)
                ' Panels stack 39 pixels apart from y=62, so panel 5 sits at y=257.
                .Location = New Point(172, 62 + (i * 39))
                .Visible = False
            End With
            Me.Controls.Add(arrPanel(i))
            AddHandler arrPanel(i).Click, AddressOf SelectData
        Next

        ' The background was added after the image box, so it is pushed behind every other control
        ' here.
        TloFormy.SendToBack()
        ' Rows must be loaded before the first redraw, because FormReload reads arrObject.
        MakeOperatorData()
        FormReload()
    End Sub
    ''' <summary>
    ''' Moves one page back and drops the old click highlight; on the first page nothing happens.
    ''' FormReload then re-highlights the selected row if it lies on the new page.
    ''' </summary>
    Private Sub ScrollUp(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If intDisplayLine > 0 Then
            intDisplayLine -= 1
            If lblLabelClick.IsFrame Then
                lblLabelClick.IsFrame = False
                lblLabelClick.BackColor = clrObjectStart
            End If
            FormReload()
        End If
    End Sub
    ''' <summary>
    ''' Moves one page forward only if that page would start before the end of the rows; otherwise
    ''' it undoes the step. With 14 rows, page 2 gives 14-12=2&gt;0 and is shown, while page 3 gives
    ''' 14-18&lt;0 and is rejected.
    ''' </summary>
    Private Sub ScrolDown(ByVal sender As System.Object, ByVal e As System.EventArgs)
        intDisplayLine += 1
        If (arrObject.Length - (intDisplayLine * 6)) > 0 Then
            If lblLabelClick.IsFrame Then
                lblLabelClick.IsFrame = False
                lblLabelClick.BackColor = clrObjectStart
            End If
            FormReload()
        Else
            intDisplayLine -= 1
        End If
    End Sub
    ''' <summary>
    ''' Loads the active objects by name and, only when some exist, the index rows with I_TYPE 0
    ''' that hold image paths.
    ''' </summary>
    Private Sub MakeOperatorData()
        arrObject = clsDataBase.mGetRecords(clsDataBase.TableName.Object_tab, "*", "O_ACTIVE = 1", "O_NAME ASC")
        If arrObject IsNot Nothing Then
            arrImage = clsDataBase.mGetRecords(clsDataBase.TableName.IndexFile, "*", "I_TYPE=" & 0, "")
            If arrImage IsNot Nothing Then LoadUserImage()
        End If
    End Sub
    ''' <summary>
    ''' For each object, copies the I_PATCH of the first index row whose I_ID equals O_IMAGE into
    ''' the object's collection under "ImageFullPath". Objects with no match get no entry and later
    ''' show the default icon.
    ''' </summary>
    Private Sub LoadUserImage()
        For intObject = 0 To arrObject.Length - 1 Step 1
            For intImage = 0 To arrImage.Length - 1 Step 1
                If arrObject(intObject).Item("O_IMAGE") = arrImage(intImage).Item("I_ID") Then
                    arrObject(intObject).Add(arrImage(intImage).Item("I_PATCH"), "ImageFullPath")
                    Exit For
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' Draws the current page. It clears all six panels, fills them from arrObject, and highlights
    ''' the row matching intSelectObjectID along with its info and image. It then sets the scroll
    ''' and button state. Info and image are only refreshed when the selected row is on this page.
    ''' </summary>
    Private Sub FormReload()
        Me.SuspendLayout()
        For i As Integer = 0 To 5 Step 1
            arrPanel(i).BackColor = clrObjectStart
            arrPanel(i).IsFrame = False
            arrPanel(i).Text = ""

        Next
        If arrObject IsNot Nothing Then
            Dim intEnd As Integer
            ' intEnd is the number of rows from the start of this page to the end of the list.
            intEnd = arrObject.Length - (6 * intDisplayLine)
            ' On a short last page of a list longer than six, the window is shifted back so it
            ' stays full. With 14 rows on page 2, intEnd=2 and the shift is 6-2=4, so panels 0 to
            ' 5 show rows 8 to 13 instead of only rows 12 and 13.
            If (arrObject.Length > 6) And (intEnd < 6) Then
                intPrzesuniecie = CInt(6 - intEnd)
            Else
                intPrzesuniecie = 0
            End If
            For tmpPanel As Integer = 0 To 5 Step 1
                Dim intListIndex As Integer = tmpPanel + (intDisplayLine * 6) - intPrzesuniecie
                ' A panel past the end of the list is hidden; this happens only when the whole
                ' list has fewer than six rows.
                If arrObject.Length > intListIndex Then
                    arrPanel(tmpPanel).Text = arrObject(intListIndex).Item("O_NAME")
                    arrPanel(tmpPanel).BackColor = clrObjectStart
                    arrPanel(tmpPanel).Visible = True
                    If arrObject(intListIndex).Item("O_ID") = intSelectObjectID Then
                        arrPanel(tmpPanel).IsFrame = True
                        arrPanel(tmpPanel).BackColor = clrObjectSelect
                        If arrObject(intListIndex).Contains("O_INFO") Then
                            lblInfo.Text = arrObject(intListIndex).Item("O_INFO").ToString
                        Else
                            lblInfo.Text = ""
                        End If
                        If arrObject(intListIndex).Contains("ImageFullPath") Then
                            ' An empty path or a missing file falls back to the built-in object
                            ' icon, as does a row without an image path.
                            If Len(arrObject(intListIndex).Item("ImageFullPath")) > 0 And System.IO.File.Exists(arrObject(intListIndex).Item("ImageFullPath")) Then
                                ShowFileImage(ObrazekObiektu, bmpObrazPliku, arrObject(intListIndex).Item("ImageFullPath").ToString)
                                ObrazekObiektu.Visible = True
                            Else
                                ObrazekObiektu.Image = clsResources.getBitmap("ico_110x160_Objekt")
                                ObrazekObiektu.Visible = True
                            End If
                        Else
                            ObrazekObiektu.Image = clsResources.getBitmap("ico_110x160_Objekt")
                            ObrazekObiektu.Visible = True
                        End If
                    Else
                        arrPanel(tmpPanel).IsFrame = False
                    End If
                Else
                    arrPanel(tmpPanel).Visible = False
                End If
            Next
        Else ' jeżeli nie ma żadnego operatora w bazie
            ' With no rows, only panel 0 is shown, holding the default text; clicking it
            ' highlights it but selects nothing.
            For i As Integer = 0 To 5 Step 1
                arrPanel(i).Visible = False
            Next

            arrPanel(0).Text = arrLang.Item("txtDefault")
            arrPanel(0).Visible = True

        End If
        '///// Włączanie/Wyłączanie scrolla
        If intDisplayLine > 0 Then
            btnScrolUp.Enabled = True
        Else
            btnScrolUp.Enabled = False
        End If

        ' Down stays enabled only while rows exist beyond the current page, which is the same test
        ' ScrolDown applies to the next page.
        If arrObject IsNot Nothing AndAlso (arrObject.Length - ((intDisplayLine + 1) * 6)) > 0 Then
            btnScrolDown.Enabled = True
        Else
            btnScrolDown.Enabled = False
        End If
        ' With Cancel shown, OK and Cancel sit side by side at x=110 and x=330; otherwise OK is
        ' centred alone at x=220.
        If bolCancelVisible Then
            btnCancel.Visible = True
            btnOK.Location = New Point(110, 310)
            btnCancel.Location = New Point(330, 310)
        Else
            btnCancel.Visible = False
            btnOK.Location = New Point(220, 310)
        End If

        Me.ResumeLayout()
    End Sub
    ''' <summary>
    ''' Click handler shared by all six panels. It highlights the clicked panel and maps it back to
    ''' its row to set the selection, the info text and the picture.
    ''' </summary>
    Private Sub SelectData(ByVal sender As Object, ByVal e As System.EventArgs)
        BeepShort()
        Me.SuspendLayout()
        For i As Integer = 0 To 5 Step 1
            arrPanel(i).BackColor = clrObjectStart
            arrPanel(i).IsFrame = False
        Next
        lblLabelClick = sender

        lblLabelClick.BackColor = clrObjectSelect
        lblLabelClick.IsFrame = True
        Dim pozycja As Integer
        Dim strTemp As String
        strTemp = lblLabelClick.Name
        ' The last character of the name is the panel index, 0 to 5.
        pozycja = Val(strTemp.Substring(strTemp.Length - 1, 1))
        ' Same mapping as FormReload: with 14 rows on page 2 the shift is 4, so panel 0 gives
        ' 0+12-4, which is row 8.
        Dim indeks As Integer = CInt(pozycja) + (intDisplayLine * 6) - intPrzesuniecie
        ' An empty list leaves only the default panel visible, so there is no row to read; the
        ' highlight stays but the selection is unchanged.
        If arrObject Is Nothing Then
            Me.ResumeLayout()
            Exit Sub
        End If
        intSelectObjectID = arrObject(indeks).Item("O_ID")
        intSelIndex = indeks
        If arrObject(indeks).Contains("O_INFO") Then
            lblInfo.Text = arrObject(indeks).Item("O_INFO").ToString
        Else
            lblInfo.Text = ""
        End If
        If arrObject(indeks).Contains("ImageFullPath") Then
            If Len(arrObject(indeks).Item("ImageFullPath")) > 0 And System.IO.File.Exists(arrObject(indeks).Item("ImageFullPath")) Then
                ShowFileImage(ObrazekObiektu, bmpObrazPliku, arrObject(indeks).Item("ImageFullPath").ToString)
                ObrazekObiektu.Visible = True
            Else
                ObrazekObiektu.Image = clsResources.getBitmap("ico_110x160_Objekt")
                ObrazekObiektu.Visible = True
            End If
        Else
            ObrazekObiektu.Image = clsResources.getBitmap("ico_110x160_Objekt")
            ObrazekObiektu.Visible = True
        End If
        Me.ResumeLayout()
    End Sub
    Private Sub FormClose(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub
    ''' <summary>
    ''' OK handler, ignored until some row is selected. Otherwise it makes the selection the active
    ''' object, writes it to the settings row with SET_ID=1, passes GETDATE() as that object's
    ''' O_DATETIME value, and closes the form.
    ''' </summary>
    Private Sub FormSelectClose(ByVal sender As Object, ByVal e As System.EventArgs)
        If intSelectObjectID = 0 Then Exit Sub
        ActiveObjectID = intSelectObjectID
        clsDataBase.mSaveRecord(clsDataBase.TableName.Settings, "SET_ACTIVE_OBJECT", ActiveObjectID.ToString, "SET_ID=1")
        clsDataBase.mSaveRecord(clsDataBase.TableName.Object_tab, "O_DATETIME", "GETDATE()", "O_ID=" & ActiveObjectID.ToString)
        Me.Close()
    End Sub
    ''' <summary>
    ''' Opens the form modally; btnCancelVisible decides whether Cancel is offered next to OK.
    ''' </summary>
    Public Overloads Sub ShowDialog(Optional ByVal btnCancelVisible As Boolean = False)
        ' The stored active object is kept only if it is among the loaded active rows. Otherwise
        ' ActiveObjectID falls to 0, so OK stays inert until the user clicks a row.
        Dim arrAktivObj As Collection = clsDataBase.mGetRecord(clsDataBase.TableName.Settings, "SET_ACTIVE_OBJECT", "", "")
        ActiveObjectID = CInt(arrAktivObj.Item("SET_ACTIVE_OBJECT"))
        Dim bolTMP As Boolean = False
        If ActiveObjectID > 0 Then
            If arrObject IsNot Nothing Then
                For indexObj As Integer = 0 To arrObject.Length - 1
                    If arrObject(indexObj).Item("O_ID") = ActiveObjectID Then
                        bolTMP = True
                        intSelIndex = indexObj
                        Exit For
                    End If
                Next
            End If
            If Not bolTMP Then ActiveObjectID = 0
        End If
        ' The stored object is highlighted only if it lies on the page currently shown, because
        ' intDisplayLine is not moved to it.
        intSelectObjectID = ActiveObjectID
        bolCancelVisible = btnCancelVisible
        FormReload()
        MyBase.ShowDialog()
        ' The company comes from the row at intSelIndex: the row confirmed with OK, else the stored
        ' active site's row, else row 0. After Cancel from another clicked row it is left as it was.
        If arrObject IsNot Nothing AndAlso intSelectObjectID = ActiveObjectID Then ActiveCompanyID = arrObject(intSelIndex).Item("O_Firm")
    End Sub
    ''' <summary>
    ''' Print Screen hands off to SnapShot with the "pendrive" argument; all other keys pass through
    ''' untouched.
    ''' </summary>
    Private Sub mTemp_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Snapshot Then SnapShot("pendrive", Nothing)
    End Sub
End Class
