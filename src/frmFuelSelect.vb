''' <summary>
''' Shows a modal picker of active fuel records, six rows per page, and hands the picked record back
''' to the form that opened it. The constructor builds every control and loads the records once
''' through MakeData. ShowDialog must therefore follow construction: it checks the passed ID against
''' those records and calls FormReload before showing the form. FormReload paints the page set by
''' intDisplayLine and intPrzesuniecie, and DataSelect reuses that index formula to map a clicked
''' row to a record. OK and Cancel write the result into the owner's DataCollection, chosen by
''' strFormLoad.
''' </summary>
Public Class frmFuelSelect

#Region " Members "

    Private strFormLoad As String          'formularz na którym otwarto okienko
    Private intSelectID As Integer          'id wybranego paliwa
    Private intSelectIDstart As Integer     'id paliwa wybranego wcześniej
    Private intSelectIndex As Integer 'Id Indexu kolekcji, na którym znajduje się wybrana (intDisplayLine)
    ''' <summary>
    ''' FormReload and DataSelect both check for Nothing; with no data FormReload shows a single
    ''' default row and keeps both scroll buttons disabled.
    ''' </summary>
    Private arrData() As Collection         'rekordy bazy
    ''' <summary>
    ''' Counts pages, not lines: each step moves the visible window by six records.
    ''' </summary>
    Private intDisplayLine As Integer = 0 'ID pierwszej linii na formie aktualnie
    ''' <summary>
    ''' Only non-zero on the last page of a list longer than six, where it pulls the window back so
    ''' six rows stay filled.
    ''' </summary>
    Private intPrzesuniecie As Integer 'zmienna pomocnicza przy przesuwaniu listy(5 ta linia wybrana)
    Private bolCancelVisible As Boolean     'czy przycisk anuluj ma być widoczny

    Dim Font1 As New Font("Arial", 20, FontStyle.Regular)
    Dim clrStart As Color = Color.FromArgb(239, 238, 227)
    Dim clrSelect As Color = Color.FromArgb(252, 240, 200)
    Dim clrFrame As Color = Color.FromArgb(54, 29, 19)

    Dim clrButtonPress As Color = Color.FromArgb(172, 94, 39)
    Dim clrButtonReleased As Color = Color.FromArgb(172, 94, 39)
    Dim clrButtonBorderLeftTop As Color = Color.FromArgb(250, 220, 108)
    Dim clrButtonBorderRightBottom As Color = Color.FromArgb(54, 29, 19)

    ''' <summary>
    ''' Six row labels, indexes 0 to 5; each name ends with its index digit, which DataSelect
    ''' parses.
    ''' </summary>
    Private arrPanel(5) As mFrameLabel

    ''' <summary>
    ''' Starts as a label that is never added to the form, so the scroll handlers can read IsFrame
    ''' before any row has been clicked.
    ''' </summary>
    Private lblLabelClick As mFrameLabel
    Private Obrazek As mStretchPictbox

    Private btnScrolUp As mGraphicButton
    Private btnScrolDown As mGraphicButton
    Private btnOK As mGraphicButton
    Private btnCancel As mGraphicButton

    Private lblInfo As clsLabel2

#End Region

#Region " Constructor "

    Public Sub New()

        InitializeComponent()
        Me.SuspendLayout()
        Dim TloFormy, TytulOkna As mStretchPictbox
        Me.Size = New System.Drawing.Size(640, 430)
        Me.Location = New System.Drawing.Point(0, 50)
        Me.BackColor = Color.FromArgb(113, 147, 174)
        ' Lets the form's KeyDown handler see PrintScreen even while a child control has focus.
        Me.KeyPreview = True

        lblLabelClick = New mFrameLabel

        Obrazek = New mStretchPictbox
        Obrazek.Name = "Obrazek"
        Obrazek.Location = New System.Drawing.Point(44, 63)
        Obrazek.Size = New System.Drawing.Size(110, 160)
        Obrazek.Image = clsResources.getBitmap("no_image")
        Me.Controls.Add(Obrazek)

        TloFormy = New mStretchPictbox
        With TloFormy
            .Name = "TloFormy"
            .Location = New System.Drawing.Point(0, 0)
            .Size = New System.Drawing.Size(640, 430)
            .Image = clsResources.getBitmap("frm_Dialog_logowanie")
            Me.Controls.Add(TloFormy)
        End With

        TytulOkna = New mStretchPictbox
        With TytulOkna
            .Name = "TytulOkna"
            .MainText = arrLang("frmFuelSelect_001")
            .MainFont = Font1
            .Location = New System.Drawing.Point(37, 13)
            .Size = New System.Drawing.Size(560, 39)
            .Image = clsResources.getBitmap("frm_Dialog_belka")
            Me.Controls.Add(TytulOkna)
        End With

        btnOK = New mGraphicButton
        btnOK.Name = "btnClose"
        btnOK.Text = "OK"
        btnOK.Location = New Point(220, 310)
        btnOK.Size = New System.Drawing.Size(200, 50)
        btnOK.PressedColor = clrButtonPress
        btnOK.ReleasedColor = clrButtonReleased
        btnOK.IcoFilePath = "btn_OK_piasek"
        btnOK.PlacementType = PlacementType.ICO_NEXT_TO_TEXT
        btnOK.Font.Dispose()
        btnOK.Font = Font1
        btnOK.Border_LeftTop = clrButtonBorderLeftTop
        btnOK.Border_RightBottom = clrButtonBorderRightBottom
        Me.Controls.Add(btnOK)
        AddHandler btnOK.Click, AddressOf FormSelectClose

        btnCancel = New mGraphicButton
        btnCancel.Name = "btnCancel"
        btnCancel.Text = arrLang("txtCancel")
        ' Shares OK's position here; FormReload moves both buttons apart when Cancel is shown.
        btnCancel.Location = New System.Drawing.Point(220, 310)
        btnCancel.Size = New System.Drawing.Size(200, 50)
        btnCancel.PressedColor = clrButtonPress
        btnCancel.ReleasedColor = clrButtonReleased
        btnCancel.IcoFilePath = "btn_cancel_piasek"
        btnCancel.PlacementType = PlacementType.ICO_NEXT_TO_TEXT
        btnCancel.Font.Dispose()
        btnCancel.Font = Font1
        btnCancel.Border_LeftTop = clrButtonBorderLeftTop
        btnCancel.Border_RightBottom = clrButtonBorderRightBottom
        Me.Controls.Add(btnCancel)
        AddHandler btnCancel.Click, AddressOf FormClose

        btnScrolUp = New mGraphicButton
        btnScrolUp.Name = "btnScrollUp"
        btnScrolUp.Text = ""
        btnScrolUp.Location = New Point(540, 60)
        btnScrolUp.Size = New System.Drawing.Size(50, 50)
        btnScrolUp.PlacementType = PlacementType.ONLY_ICO
        btnScrolUp.IcoFilePath = "btn_up"
        btnScrolUp.GreyedIcoFilePath = "btn_up_OFF"
        btnScrolUp.Border_LeftTop = clrButtonBorderLeftTop
        btnScrolUp.Border_RightBottom = clrButtonBorderRightBottom
        Me.Controls.Add(btnScrolUp)
        AddHandler btnScrolUp.Click, AddressOf ScrollUp

        btnScrolDown = New mGraphicButton
        btnScrolDown.Name = "btnScrolDown"
        btnScrolDown.Text = ""
        btnScrolDown.Location = New Point(540, 250)
        btnScrolDown.Size = New System.Drawing.Size(50, 50)
        btnScrolDown.PlacementType = PlacementType.ONLY_ICO
        btnScrolDown.IcoFilePath = "btn_down"
        btnScrolDown.GreyedIcoFilePath = "btn_down_OFF"
        btnScrolDown.Border_LeftTop = clrButtonBorderLeftTop
        btnScrolDown.Border_RightBottom = clrButtonBorderRightBottom
        Me.Controls.Add(btnScrolDown)
        AddHandler btnScrolDown.Click, AddressOf ScrolDown

        lblInfo = New clsLabel2
        lblInfo.Name = "lblInfo"
        lblInfo.Text = ""
        lblInfo.Font = FontFromLogFont(Font_12px_bold)
        lblInfo.TextAlign = clsLabel2.TextAlignType.TopLeft
        lblInfo.BackColor = clrStart
        lblInfo.Size = New Size(112, 57)
        lblInfo.Location = New Point(42, 239)
        Me.Controls.Add(lblInfo)

        ' Rows are stacked 39 px apart from y = 62 and stay hidden until FormReload fills them.
        For i As Integer = 0 To 5
            arrPanel(i) = New mFrameLabel
            arrPanel(i).Name = "lblName_" & i
            arrPanel(i).Text = "data " & i
            arrPanel(i).Font = Font1
            arrPanel(i).TextAlignment = mFrameLabel.Alignment.Left
            arrPanel(i).FrameColor = clrFrame
            arrPanel(i).IsFrame = False
            arrPanel(i).BackColor = clrStart
            arrPanel(i).Size = New Size(355, 39)
            arrPanel(i).Location = New Point(172, 62 + i * 39)
            arrPanel(i).Visible = False
            Me.Controls.Add(arrPanel(i))
            AddHandler arrPanel(i).Click, AddressOf DataSelect
        Next i

        ' Sent to the back after every other control has been added, so the full-size background
        ' image covers none of them.
        TloFormy.SendToBack()

        ' Records must be loaded here because ShowDialog validates the starting ID against
        ' arrData.
        MakeData()
        FormReload()

    End Sub

#End Region

#Region " Methods & Functions "

    Private Sub ScrollUp(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Stops at the first page; the old click highlight is cleared, and FormReload re-marks the
        ' selected row if it lands on the new page.
        If intDisplayLine > 0 Then
            intDisplayLine -= 1
            If lblLabelClick.IsFrame = True Then
                lblLabelClick.IsFrame = False
                lblLabelClick.BackColor = clrStart
            End If
            FormReload()
        End If
    End Sub
    Private Sub ScrolDown(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Moves forward first, then steps back if the new page would start past the end. With 14
        ' records, pages 1 and 2 pass (14 - 6 = 8, 14 - 12 = 2) and page 3 is undone (14 - 18 <
        ' 0).
        intDisplayLine += 1
        If (arrData.Length - (intDisplayLine * 6)) > 0 Then
            If lblLabelClick.IsFrame = True Then
                lblLabelClick.IsFrame = False
                lblLabelClick.BackColor = clrStart
            End If
            FormReload()
        Else
            intDisplayLine -= 1
        End If
    End Sub

    Private Sub MakeData()
        arrData = clsDataBase.mGetRecords(clsDataBase.TableName.Fuel, _
                                                  "F_ID, F_NAME, F_INFO, F_UNIT", _
                                                  "F_ACTIVE = 1", "F_NAME ASC")
    End Sub
    ''' <summary>
    ''' Redraws the six rows for the current page, highlights the row whose F_ID matches
    ''' intSelectID, and updates the scroll buttons and the OK and Cancel layout.
    ''' </summary>
    Private Sub FormReload()

        Me.SuspendLayout()

        Dim b, x As Integer

        ' Clears every row first so leftovers from the previous page never remain.
        For i As Integer = 0 To 5
            arrPanel(i).BackColor = clrStart
            arrPanel(i).IsFrame = False
            arrPanel(i).Text = ""
        Next i

        If Not arrData Is Nothing Then
            ' b is how many records remain from the page start. With 14 records on page 2, b = 2,
            ' so the shift is 4 and the rows show records 8 to 13 instead of two rows followed by
            ' four empty ones.
            b = arrData.Length - (6 * intDisplayLine)
            If ((arrData.Length > 6) And (b < 6)) Then
                intPrzesuniecie = (6 - b)
            Else
                intPrzesuniecie = 0
            End If
            For i As Integer = 0 To 5
                ' Record index for row i; DataSelect uses the same formula, so a click maps back
                ' to the record displayed in that row.
                x = i + (intDisplayLine) * 6 - intPrzesuniecie
                ' Rows past the end are hidden; this happens only when the whole list holds fewer
                ' than six records.
                If arrData.Length > x Then
                    arrPanel(i).Text = modMain.FuelName(arrData(x).Item("F_NAME"))
                    arrPanel(i).BackColor = clrStart
                    arrPanel(i).Visible = True
                    ' lblInfo and the picture are refreshed only when the selected record is on
                    ' this page; otherwise they keep their previous content.
                    If arrData(x).Item("F_ID") = intSelectID Then
                        arrPanel(i).IsFrame = True
                        arrPanel(i).BackColor = clrSelect
                        'pokazanie opisu jeśli jest
                        If arrData(x).Contains("F_INFO") Then
                            lblInfo.Text = arrLang("frmObjParam_005") & ":" & vbCrLf & arrData(x).Item("F_INFO")
                        Else
                            lblInfo.Text = arrLang("frmObjParam_005") & ":"
                        End If
                        ' An F_UNIT value of 28 picks the "ico_110x160_PaliwoStale" bitmap; any
                        ' other value picks "ico_110x160_PaliwoGazowe".
                        If arrData(x).Item("F_UNIT") = 28 Then
                            Obrazek.Image = clsResources.getBitmap("ico_110x160_PaliwoStale")
                        Else
                            Obrazek.Image = clsResources.getBitmap("ico_110x160_PaliwoGazowe")
                        End If
                    Else
                        arrPanel(i).IsFrame = False
                    End If
                Else
                    arrPanel(i).Visible = False
                End If
            Next i
        Else
            ' With no records, only the first row shows the default text, and clicking it does
            ' nothing because DataSelect exits early.
            For i As Integer = 0 To 5
                arrPanel(i).Visible = False
            Next
            arrPanel(0).Text = arrLang("txtDefault")
            arrPanel(0).Visible = True
        End If

        If intDisplayLine > 0 Then
            btnScrolUp.Enabled = True
        Else
            btnScrolUp.Enabled = False
        End If

        ' Enabled only when records exist beyond the current page, matching the test in ScrolDown.
        If Not arrData Is Nothing AndAlso (arrData.Length - ((intDisplayLine + 1) * 6)) > 0 Then
            btnScrolDown.Enabled = True
        Else
            btnScrolDown.Enabled = False
        End If

        ' OK appears only once a positive fuel ID is selected, whether through ShowDialog or a
        ' click.
        btnOK.Visible = IIf(intSelectID > 0, True, False)
        ' With Cancel visible, the two buttons sit side by side; otherwise OK is centred alone.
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
    Private Sub DataSelect(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Guards the default row shown when there are no records.
        If arrData Is Nothing Then Exit Sub

        modMain.BeepShort()
        Me.SuspendLayout()

        Dim x, i As Integer
        Dim str As String

        For i = 0 To 5
            arrPanel(i).BackColor = clrStart
            arrPanel(i).IsFrame = False
        Next

        ' sender is always one of the arrPanel rows, because those are the only controls wired to
        ' this handler.
        lblLabelClick = sender
        lblLabelClick.BackColor = clrSelect
        lblLabelClick.IsFrame = True

        str = lblLabelClick.Name
        ' The last character of the name gives the row index; this works only while names stay
        ' "lblName_0" to "lblName_5".
        i = CInt(Val(str.Substring(str.Length - 1, 1)))
        x = (i + (intDisplayLine) * 6) - intPrzesuniecie
        intSelectID = arrData(x).Item("F_ID")
        ' FormSelectClose reads this index to return the record, so it must point at the same
        ' record as intSelectID.
        intSelectIndex = x
        'pokazanie opisu jeśli jest
        If arrData(x).Contains("F_INFO") Then
            lblInfo.Text = arrLang("frmObjParam_005") & ":" & vbCrLf & arrData(x).Item("F_INFO")
        Else
            lblInfo.Text = arrLang("frmObjParam_005") & ":"
        End If
        If arrData(x).Item("F_UNIT") = 28 Then
            Obrazek.Image = clsResources.getBitmap("ico_110x160_PaliwoStale")
        Else
            Obrazek.Image = clsResources.getBitmap("ico_110x160_PaliwoGazowe")
        End If

        btnOK.Visible = IIf(intSelectID > 0, True, False)

        Me.ResumeLayout()

    End Sub
    ''' <summary>
    ''' Cancel clears the owner's DataCollection. Only frmObjectParameters gets its quick-menu icon
    ''' back, after ShowDialog hid it.
    ''' </summary>
    Private Sub FormClose(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If strFormLoad = "frmObjectParameters" Then
            CType(Owner, frmObjectParameters).DataCollection = Nothing
            StatusBar.ShowQuickMenuIco()
        ElseIf strFormLoad = "frmSessionHeader" Then
            CType(Owner, frmSessionHeader).DataCollection = Nothing
        End If
        Me.Close()
    End Sub
    Private Sub FormSelectClose(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If strFormLoad = "frmObjectParameters" Then
            CType(Owner, frmObjectParameters).DataCollection = Nothing
            ' The record is returned only when the ID differs from the starting one, so an
            ' unchanged choice returns Nothing, just like Cancel. A differing ID can only come
            ' from a click, so intSelectIndex has been set before it is read here.
            If intSelectIDstart <> intSelectID Then
                CType(Owner, frmObjectParameters).DataCollection = arrData(intSelectIndex)
            End If
        ElseIf strFormLoad = "frmSessionHeader" Then
            CType(Owner, frmSessionHeader).DataCollection = Nothing
            If intSelectIDstart <> intSelectID Then
                CType(Owner, frmSessionHeader).DataCollection = arrData(intSelectIndex)
            End If
        End If
        Me.Close()
    End Sub

#End Region

#Region " Public Methods & Functions "

    ''' <summary>
    ''' Opens the picker with intID preselected. A non-positive ID, or one not among the loaded
    ''' records, becomes 0, which leaves no row highlighted and hides OK. strFormName selects which
    ''' owner type the close handlers write to.
    ''' </summary>
    Public Overloads Sub ShowDialog(ByVal intID As Integer, Optional ByVal btnCancelVisible As Boolean = False, Optional ByVal strFormName As String = "frmObjectParameters")
        StatusBar.Text = arrLang("frmFuelSelect_001") 'Paliwo
        strFormLoad = strFormName
        Dim bolTemp As Boolean = False
        If intID > 0 Then
            If Not arrData Is Nothing Then
                ' Linear search that stops at the first record with a matching F_ID.
                For i As Integer = 0 To arrData.Length - 1
                    If arrData(i).Item("F_ID") = intID Then
                        bolTemp = True
                        Exit For
                    End If
                Next
            End If
            If Not bolTemp Then intID = 0
        End If
        intSelectID = intID
        ' Kept so FormSelectClose can tell whether the user changed the choice.
        intSelectIDstart = intSelectID
        bolCancelVisible = btnCancelVisible
        StatusBar.HideQuickMenuIco()
        FormReload()
        ' Blocks until FormClose or FormSelectClose closes the form.
        MyBase.ShowDialog()
    End Sub

#End Region

#Region " Event Handlers "

    ''' <summary>
    ''' PrintScreen calls modMain.SnapShot with "pendrive"; all other keys are ignored.
    ''' </summary>
    Private Sub mTemp_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyCode
            Case Keys.PrintScreen
                modMain.SnapShot("pendrive", Nothing)
        End Select
    End Sub

#End Region

End Class
