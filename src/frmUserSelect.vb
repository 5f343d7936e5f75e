''' <summary>
''' Shows a modal picker that lists active persons of type 1, six per page, lets the user click one,
''' and passes the chosen record back to the owning form. The constructor builds the controls, loads
''' the records and their image paths through MakeData, then draws the first page with FormReload.
''' Callers then use the ShowDialog overload, which checks the preselected ID and stores which owner
''' form type to write to. FormReload, the scroll handlers and DataSelect share the paging state
''' (intDisplayLine, intPrzesuniecie) and the selection state (intSelectID, intSelectIndex), so all
''' of them must map rows to records the same way. OK and Cancel both clear the owner's
''' DataCollection, and OK then sets it to the chosen record only when the selection changed.
''' </summary>
Public Class frmUserSelect
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Name of the calling form, set by ShowDialog. Only "frmObjectParameters" and
    ''' "frmFirmParameters" make the close handlers write to the owner; any other value leaves the
    ''' owner untouched.
    ''' </summary>
    Dim strFormLoad As String
    ''' <summary>
    ''' intSelectID is the P_ID of the chosen person, and 0 means nothing is chosen.
    ''' intSelectIDstart keeps the value it had when the dialog opened, so a change can be detected.
    ''' intSelectIndex is the arrData index of the last clicked row and is set only by DataSelect.
    ''' </summary>
    Dim intSelectID, intSelectIDstart, intSelectIndex As Integer
    ''' <summary>
    ''' One Collection per person record, keyed by column name, plus an "ImageFullPath" key added by
    ''' LoadUserImage when a matching image record exists. Nothing means the query returned no
    ''' records.
    ''' </summary>
    Dim arrData() As Collection
    Dim arrImage() As Collection
    ''' <summary>
    ''' Zero-based page number. Each page is six rows, so page n starts at record 6*n before the
    ''' last-page shift is applied.
    ''' </summary>
    Dim intDisplayLine As Integer = 0
    ''' <summary>
    ''' Number of rows the last page is pulled back so that it still shows six records. It is
    ''' computed in FormReload and reused by DataSelect, so a click maps to the same record the row
    ''' displays.
    ''' </summary>
    Dim intPrzesuniecie As Integer
    Dim bolCancelVisible As Boolean
    'ZMIENNE STANDARDOWE
    Dim Font1 As New Font("Arial", 20, FontStyle.Regular)
    Dim clrStart As Color = Color.FromArgb(239, 238, 227)
    Dim clrSelect As Color = Color.FromArgb(252, 240, 200)
    Dim clrFrame As Color = Color.FromArgb(54, 29, 19)
    Dim clrButtonPress As Color = Color.FromArgb(172, 94, 39)
    Dim clrButtonReleased As Color = Color.FromArgb(172, 94, 39)
    Dim clrButtonBorderLeftTop As Color = Color.FromArgb(250, 220, 108)
    Dim clrButtonBorderRightBottom As Color = Color.FromArgb(54, 29, 19)
    'KONTROLKI
    Dim arrPanel(5) As mFrameLabel
    ''' <summary>
    ''' Starts as a placeholder that is never added to Controls, so the scroll handlers can read
    ''' IsFrame before any row has been clicked. DataSelect replaces it with the clicked panel.
    ''' </summary>
    Dim lblLabelClick As mFrameLabel
    Dim Obrazek As mStretchPictbox

    Dim btnScrolUp As mGraphicButton
    Dim btnScrolDown As mGraphicButton
    Dim btnOK As mGraphicButton
    Dim btnCancel As mGraphicButton

    Dim lblInfo As clsLabel2
    Dim bmpUser As System.Drawing.Bitmap

    Sub New()
        MyBase.New()
        Dim i As Integer
        'FORM PARAMETERS
        InitializeComponent()
        Me.SuspendLayout()
        Me.Size = New Size(640, 430)
        Me.Location = New Point(0, 50)
        Me.BackColor = Color.FromArgb(113, 147, 174)
        Me.KeyPreview = True
        '************************************************************
        'OBIEKTY
        '************************************************************
        'OBIEKT WYBRANY
        lblLabelClick = New mFrameLabel

        Obrazek = New mStretchPictbox
        Obrazek.Name = "Obrazek"
        Obrazek.Location = New Point(44, 63)
        Obrazek.Size = New Size(110, 160)
        Obrazek.Image = clsResources.getBitmap("no_image")
        Obrazek.Visible = False
        Me.Controls.Add(Obrazek)

        'TLO
        Dim tloFormy As New mStretchPictbox
        tloFormy.Name = "TloFormy"
        tloFormy.Location = New Point(0, 0)
        tloFormy.Size = New Size(640, 430)
        tloFormy.Image = clsResources.getBitmap("frm_Dialog_logowanie")
        Me.Controls.Add(tloFormy)
        'TYTUŁ
        Dim tytulOkna As New mStretchPictbox
        tytulOkna.Name = "TytulOkna"
        tytulOkna.MainText = arrLang("frm_Select_001")
        tytulOkna.MainFont = Font1
        tytulOkna.Location = New Point(37, 13)
        tytulOkna.Size = New Size(560, 39)
        tytulOkna.Image = clsResources.getBitmap("frm_Dialog_belka")
        Me.Controls.Add(tytulOkna)

        'PRZYCISK ACCEPT
        btnOK = New mGraphicButton
        btnOK.Name = "btnClose"
        btnOK.Text = "OK"
        btnOK.Location = New Point(220, 310)
        btnOK.Size = New Size(200, 50)
        btnOK.PressedColor = clrButtonPress
        btnOK.ReleasedColor = clrButtonReleased
        btnOK.IcoFilePath = "btn_OK_piasek"
        btnOK.PlacementType = PlacementType.ICO_NEXT_TO_TEXT
        ' OK and Cancel both start at the same spot. FormReload later either centres OK alone
        ' ((640-200)/2 = 220) or places the two side by side at 110 and 330, leaving a 20 px gap.
        btnOK.Font.Dispose()
        btnOK.Font = Font1
        btnOK.Border_LeftTop = clrButtonBorderLeftTop
        btnOK.Border_RightBottom = clrButtonBorderRightBottom
        Me.Controls.Add(btnOK)
        AddHandler btnOK.Click, AddressOf FormSelectClose

        'PRZYCISK CANCEL
        btnCancel = New mGraphicButton
        btnCancel.Name = "btnCancel"
        btnCancel.Text = arrLang("txtCancel")
        btnCancel.Location = New Point(220, 310)
        btnCancel.Size = New Size(200, 50)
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

        'PRZYCISK SCROLL UP
        btnScrolUp = New mGraphicButton
        btnScrolUp.Name = "btnScrollUp"
        btnScrolUp.Text = ""
        btnScrolUp.Location = New Point(540, 60)
        btnScrolUp.Size = New Size(50, 50)
        btnScrolUp.PlacementType = PlacementType.ONLY_ICO
        btnScrolUp.IcoFilePath = "btn_up"
        btnScrolUp.GreyedIcoFilePath = "btn_up_OFF"
        btnScrolUp.Border_LeftTop = clrButtonBorderLeftTop
        btnScrolUp.Border_RightBottom = clrButtonBorderRightBottom
        Me.Controls.Add(btnScrolUp)
        AddHandler btnScrolUp.Click, AddressOf ScrollUp
        'PRZYCISK SCROLL Down
        btnScrolDown = New mGraphicButton
        btnScrolDown.Name = "btnScrolDown"
        btnScrolDown.Text = ""
        btnScrolDown.Location = New Point(540, 250)
        btnScrolDown.Size = New Size(50, 50)
        btnScrolDown.PlacementType = PlacementType.ONLY_ICO
        btnScrolDown.IcoFilePath = "btn_down"
        btnScrolDown.GreyedIcoFilePath = "btn_down_OFF"
        btnScrolDown.Border_LeftTop = clrButtonBorderLeftTop
        btnScrolDown.Border_RightBottom = clrButtonBorderRightBottom
        Me.Controls.Add(btnScrolDown)
        AddHandler btnScrolDown.Click, AddressOf ScrolDown


        'OBIEKT OPISU UŻYTKOWNIKA
        lblInfo = New clsLabel2
        lblInfo.Name = "lblInfo"
        lblInfo.Text = ""
        lblInfo.Font = FontFromLogFont(Font_12px_bold)
        lblInfo.TextAlign = clsLabel2.TextAlignType.TopLeft
        lblInfo.BackColor = clrStart
        lblInfo.Size = New Size(112, 57)
        lblInfo.Location = New Point(42, 239)
        Me.Controls.Add(lblInfo)

        'UTWORZENIE TABLICY KONTROLEK
        For i = 0 To 5
            arrPanel(i) = New mFrameLabel()
            arrPanel(i).Name = "lblName_" & i
            arrPanel(i).Text = "data " & i
            arrPanel(i).Font = Font1
            arrPanel(i).TextAlignment = mFrameLabel.Alignment.Left
            arrPanel(i).FrameColor = clrFrame
            arrPanel(i).IsFrame = False
            arrPanel(i).BackColor = clrStart
            arrPanel(i).Size = New System.Drawing.Size(355, 39)
            ' Rows are stacked 39 px apart with no gap, so the six rows span y = 62 to 296; row 5
            ' sits at 257. The number after "lblName_" is what DataSelect reads back as the row
            ' index.
            arrPanel(i).Location = New System.Drawing.Point(172, 62 + i * 39)
            arrPanel(i).Visible = False
            Me.Controls.Add(arrPanel(i))
            ' Every row shares one Click handler, which works out the row from the sender's Name.
            AddHandler arrPanel(i).Click, AddressOf DataSelect
        Next i

        'UMIESZCZENIE OBIEKTU GRAFICZNEGO NA SPODZIE
        tloFormy.SendToBack()
        '************************************************************
        'KONIEC OBIEKTÓW
        '************************************************************

        'UZUPELNIENIE LISTY
        MakeData()
        'ZAŁADOWANIE KONTROLEK
        FormReload()

    End Sub

    ''' <summary>
    ''' Goes back one page and redraws. FormReload clears every highlight and re-marks a row only if
    ''' the record with intSelectID lands on the new page.
    ''' </summary>
    Private Sub ScrollUp(ByVal sender As Object, ByVal e As System.EventArgs)
        'jeśli jesteśmy na górnej granicy listy, to koniec
        If (intDisplayLine > 0) Then
            intDisplayLine -= 1
            If lblLabelClick.IsFrame Then
                lblLabelClick.IsFrame = False
                lblLabelClick.BackColor = clrStart
            End If
            FormReload()
        End If

    End Sub

    ''' <summary>
    ''' Tentatively moves forward a page and keeps the move only if records remain from
    ''' 6*intDisplayLine on. For example, with 10 records going from page 0 to 1 gives 10-6 = 4 &gt;
    ''' 0 and redraws, but going from 1 to 2 gives 10-12 ≤ 0 and reverts.
    ''' </summary>
    Private Sub ScrolDown(ByVal sender As Object, ByVal e As System.EventArgs)
        'jeśli liczba wierszy jest mnejsza niż maksymlna linia na ekranie, to ...
        intDisplayLine += 1
        If (arrData.Length - (intDisplayLine * 6)) > 0 Then
            If lblLabelClick.IsFrame Then
                lblLabelClick.IsFrame = False
                lblLabelClick.BackColor = clrStart
            End If
            FormReload()
        Else
            intDisplayLine -= 1
        End If
    End Sub

    Private Sub MakeData()
        ' Persons with P_TYPE=1 and P_ACTIVE = 1, sorted by first name and then last name. Image
        ' records are queried only when at least one person was found.
        arrData = mGetRecords(TableName.Person, "*", "P_TYPE=1 AND P_ACTIVE = 1", "P_FIRST_NAME, P_LAST_NAME ASC")
        If Not arrData Is Nothing Then
            arrImage = mGetRecords(TableName.IndexFile, "*", "I_TYPE=" & Constans.FileType.Image, "")
            If Not arrImage Is Nothing Then
                LoadUserImage()
            End If
        End If
    End Sub

    'Dodajemy do kazdego uzytkownika sciezke pliku zdjęcia
    Private Sub LoadUserImage()
        Dim i, j As Integer
        For i = 0 To arrData.Length - 1
            'Przypisanie aktorwi zdjęcia
            For j = 0 To arrImage.Length - 1
                If arrData(i).Item("P_IMAGE") = arrImage(j).Item("I_ID") Then
                    arrData(i).Add(arrImage(j).Item("I_PATCH"), "ImageFullPath")
                    Exit For
                End If
            Next j
        Next i
    End Sub


    ''' <summary>
    ''' Redraws the current page: it resets all six rows, fills them from arrData, highlights and
    ''' describes the selected record, then updates the scroll buttons and the OK/Cancel layout.
    ''' </summary>
    Private Sub FormReload()
        Me.SuspendLayout()
        Dim i, j, k As Integer
        Dim intRoznica As Integer
        'Najpierw resetujemy listę do warunków początkowych
        For i = 0 To 5
            arrPanel(i).BackColor = clrStart
            arrPanel(i).IsFrame = False
            arrPanel(i).Text = ""
        Next i
        'Jeśli mamy pasujące rekordy
        If Not arrData Is Nothing Then
            'sprawdzamy, które na ekran nie mieszczą się
            intRoznica = arrData.Length - (6 * intDisplayLine)
            '...mamy przesunięcie
            If arrData.Length > 6 And intRoznica < 6 Then
                intPrzesuniecie = 6 - intRoznica
            Else
                intPrzesuniecie = 0
            End If
            For i = 0 To 5
                j = i + (intDisplayLine * 6) - intPrzesuniecie
                If arrData.Length > j Then
                    arrPanel(i).Text = arrData(j).Item("P_FIRST_NAME") & " " & arrData(j).Item("P_LAST_NAME")
                    arrPanel(i).BackColor = clrStart
                    arrPanel(i).Visible = True
                    ' The photo and info label are updated only when the selected record is on
                    ' this page. Otherwise they keep whatever was shown before.
                    If arrData(j).Item("P_ID") = intSelectID Then
                        arrPanel(i).IsFrame = True
                        arrPanel(i).BackColor = clrSelect
                        'Wyświetlanie INFO usera
                        If arrData(j).Contains("P_INFO") Then
                            lblInfo.Text = arrLang("frmObjParam_005") & ":" & vbNewLine & arrData(j).Item("P_INFO")
                        Else
                            lblInfo.Text = arrLang("frmObjParam_005") & ":"
                        End If
                        If arrData(j).Contains("ImageFullPath") Then
                            ' The stored path must be non-empty and the file must still exist on
                            ' disk. Otherwise the default user icon is shown.
                            If Len(arrData(j).Item("ImageFullPath")) > 0 And IO.File.Exists(arrData(j).Item("ImageFullPath")) Then
                                'Załadowanie zdjęcia
                                ShowFileImage(Obrazek, bmpUser, arrData(j).Item("ImageFullPath").ToString)
                                Obrazek.Visible = True
                            Else
                                Obrazek.Image = clsResources.getBitmap("ico_110x160_Uzytkownik")
                                Obrazek.Visible = True
                            End If
                        Else
                            Obrazek.Image = clsResources.getBitmap("ico_110x160_Uzytkownik")
                            Obrazek.Visible = True
                        End If

                    Else
                        arrPanel(i).IsFrame = False
                    End If
                Else
                    arrPanel(i).Visible = False
                End If
            Next i
        Else
            'Resetujemy listę do warunków początkowych
            For k = 0 To 5
                arrPanel(k).Visible = False
            Next k
            'Dodajemy tylko jedna pozycjęz tekstem "Default"
            arrPanel(0).Text = arrLang("txtDefault")
            arrPanel(0).Visible = True
        End If
        'Kontrola przycisku SCROL
        If intDisplayLine > 0 Then
            btnScrolUp.Enabled = True
        Else
            btnScrolUp.Enabled = False
        End If
        If Not arrData Is Nothing Then
            ' Uses the same test as ScrolDown: enabled only if records exist beyond the current
            ' page. On the shifted last page this is false, so no empty page can be reached.
            If arrData.Length - ((intDisplayLine + 1) * 6) > 0 Then
                btnScrolDown.Enabled = True
            Else
                btnScrolDown.Enabled = False
            End If
        Else
            btnScrolDown.Enabled = False
        End If

        'przycisk SELECT
        btnOK.Visible = IIf(intSelectID > 0, True, False)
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
    ''' Highlights the clicked row and maps it back to a record using the formula FormReload used.
    ''' For example, with 10 records, a click on row 0 of page 1 (shift 2) gives 0+6-2 = 4, which is
    ''' the record that row displays.
    ''' </summary>
    Private Sub DataSelect(ByVal sender As Object, ByVal e As System.EventArgs)
        BeepShort()
        Me.SuspendLayout()
        Dim i As Integer
        Dim intNumber As Integer
        Dim strName As String
        Dim intCounter As Integer
        'odznaczam wszystkie linie
        For i = 0 To 5
            arrPanel(i).BackColor = clrStart
            arrPanel(i).IsFrame = False
        Next i
        'obraz LABEL'a, który kliknąłem
        lblLabelClick = CType(sender, mFrameLabel)
        'zmiana koloru wybranego label'a na 'SELECT COLOR'
        lblLabelClick.BackColor = clrSelect
        lblLabelClick.IsFrame = True
        'przypisaanie do zmiennej numeru klikniętef linii
        strName = lblLabelClick.Name
        ' Reads the last character of the panel's Name ("lblName_3" gives 3). This works because
        ' there are only rows 0 to 5.
        intNumber = Val(strName.Substring(strName.Length - 1, 1))
        'Numer klikniętej linii + krok scrolowania (6) x ilość przesunięć scrola = numer klikniętego spotkania
        If arrData Is Nothing Then
            Me.ResumeLayout()
            Exit Sub
        End If
        intCounter = intNumber + (intDisplayLine * 6) - intPrzesuniecie
        intSelectID = arrData(intCounter).Item("P_ID")
        intSelectIndex = intCounter
        'WYŚWIETLANIE INFO
        If arrData(intCounter).Contains("P_INFO") Then
            lblInfo.Text = arrLang("frmObjParam_005") & ":" & vbNewLine & arrData(intCounter).Item("P_INFO")
        Else
            lblInfo.Text = arrLang("frmObjParam_005") & ":"
        End If
        If arrData(intCounter).Contains("ImageFullPath") Then
            If Len(arrData(intCounter).Item("ImageFullPath")) > 0 And IO.File.Exists(arrData(intCounter).Item("ImageFullPath")) Then
                'Załadowanie zdjęcia
                ShowFileImage(Obrazek, bmpUser, arrData(intCounter).Item("ImageFullPath").ToString)
                Obrazek.Visible = True
            Else
                Obrazek.Image = clsResources.getBitmap("ico_110x160_Uzytkownik")
                Obrazek.Visible = True
            End If
        Else
            Obrazek.Image = clsResources.getBitmap("ico_110x160_Uzytkownik")
            Obrazek.Visible = True
        End If
        'przycisk SELECT
        btnOK.Visible = IIf(intSelectID > 0, True, False)
        Me.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Cancel clears the owner's DataCollection so that it receives Nothing, casting Owner to the
    ''' form type named in strFormLoad.
    ''' </summary>
    Private Sub FormClose(ByVal sender As Object, ByVal e As System.EventArgs)
        If strFormLoad = "frmObjectParameters" Then
            CType(Me.Owner, frmObjectParameters).DataCollection = Nothing
        ElseIf strFormLoad = "frmFirmParameters" Then
            CType(Me.Owner, frmFirmParameters).DataCollection = Nothing
        End If

        Me.Close()
    End Sub

    ''' <summary>
    ''' Clears the owner's result first and overwrites it only when the selection differs from the
    ''' one passed to ShowDialog. Confirming an unchanged preselection therefore leaves the owner
    ''' with Nothing, the same as Cancel.
    ''' </summary>
    Private Sub FormSelectClose(ByVal sender As Object, ByVal e As System.EventArgs)
        'ZAPISUJEMY WYNIKI
        If strFormLoad = "frmObjectParameters" Then
            CType(Me.Owner, frmObjectParameters).DataCollection = Nothing
        ElseIf strFormLoad = "frmFirmParameters" Then
            CType(Me.Owner, frmFirmParameters).DataCollection = Nothing
        End If
        If arrData Is Nothing Then
            Exit Sub
        End If
        If Not (intSelectIDstart = intSelectID) Then
            If strFormLoad = "frmObjectParameters" Then
                ' Hands over the whole Collection of the clicked record, including "ImageFullPath"
                ' if it was added.
                CType(Me.Owner, frmObjectParameters).DataCollection = arrData(intSelectIndex)
            ElseIf strFormLoad = "frmFirmParameters" Then
                CType(Me.Owner, frmFirmParameters).DataCollection = arrData(intSelectIndex)
            End If
        End If
        Me.Close()

    End Sub

    ''' <summary>
    ''' Hides the base ShowDialog and adds the preselected ID, the caller's name and Cancel
    ''' visibility. The outcome reaches the caller only through the owner's DataCollection, because
    ''' the base ShowDialog result is dropped.
    ''' </summary>
    Public Overloads Sub ShowDialog(ByVal intID As Integer, ByVal FormaWolajaca As String, Optional ByVal btnCancelVisible As Boolean = False)
        Dim bolFind As Boolean
        strFormLoad = FormaWolajaca
        'Zmiana komunikatu w barze statusu
        StatusBar.Text = arrLang("frm_Select_001")
        'Spr czy dane ID mieści sie w danych z bazy
        bolFind = False
        ' An ID that is zero or negative, or that matches no loaded P_ID, becomes 0, so the dialog
        ' opens with nothing selected and OK hidden.
        If Not intID <= 0 Then
            Dim i As Integer
            If Not arrData Is Nothing Then
                For i = 0 To arrData.Length - 1
                    If arrData(i).Item("P_ID") = intID Then
                        bolFind = True
                        Exit For
                    End If
                Next
            End If
            If Not bolFind Then
                intID = 0
            End If
        End If
        intSelectID = intID
        intSelectIDstart = intSelectID
        bolCancelVisible = btnCancelVisible
        ' Redraws before the dialog is shown so that the preselected highlight, photo and button
        ' layout reflect the values just set. The page stays at intDisplayLine, so a preselected
        ' record on a later page is not scrolled into view.
        FormReload()
        MyBase.ShowDialog()
    End Sub


    ''' <summary>
    ''' KeyPreview, set in the constructor, sends key presses to the form first, so PrintScreen
    ''' reaches this handler whichever control has focus.
    ''' </summary>
    Private Sub mTemp_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case System.Windows.Forms.Keys.PrintScreen
                SnapShot("pendrive", Nothing)
        End Select
    End Sub

End Class
