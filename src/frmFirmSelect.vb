''' <summary>
''' Shows active companies six at a time in clickable panels and returns the one the user picks to
''' the calling form. The constructor builds all controls, loads the company rows and their image
''' paths, and draws the first page. Callers must use the ShowDialog overload, which stores the
''' caller type and the starting company ID, marks it if it is in the list, and opens the form
''' modally. Clicking a panel turns its row into the current selection, and the scroll buttons
''' change the page. OK writes the chosen row into the owner's DataCollection, and Cancel clears it.
''' </summary>
Public Class frmFirmSelect

  ''' <summary>
  ''' strFormLoad picks the owner type to cast to on close. intSelectID is the selected C_ID, with 0
  ''' meaning nothing selected. intSelectIDstart keeps the ID passed to ShowDialog. intSelectIndex
  ''' is the selected row's index in arrData, where each Collection holds one company's columns
  ''' keyed by name.
  ''' </summary>
  Private strFormLoad As String,
          intSelectID As Integer,
          intSelectIDstart As Integer,
          intSelectIndex As Integer,
          arrData() As Microsoft.VisualBasic.Collection,
          arrImage() As Microsoft.VisualBasic.Collection

  ''' <summary>
  ''' intDisplayLine is the zero-based page of six rows. intPrzesuniecie is how far the last page is
  ''' pulled back so that it stays full.
  ''' </summary>
  Private intDisplayLine As Integer = 0,
          intPrzesuniecie As Integer,
          bolCancelVisible As Boolean,
          Font1 As New System.Drawing.Font("Arial", 20, FontStyle.Regular)



  Dim clrStart As Color = Color.FromArgb(239, 238, 227), ' jasny kolor tła
      clrSelect As Color = Color.FromArgb(252, 240, 200), ' jasny kolor tła zaznaczenia
      clrFrame As System.Drawing.Color = System.Drawing.Color.FromArgb(54, 29, 19),
      clrButtonPress As Color = Color.FromArgb(172, 94, 39),
      clrButtonReleased As Color = Color.FromArgb(172, 94, 39),
      clrButtonBorderLeftTop As Color = Color.FromArgb(250, 220, 108),
      clrButtonBorderRightBottom As Color = Color.FromArgb(54, 29, 19)

  ''' <summary>
  ''' The six panels make up one page of the list.
  ''' </summary>
  Dim arrPanel(5) As mFrameLabel,
      lblLabelClick As mFrameLabel

  ' obrazek
  Private Obrazek As mStretchPictbox
  Private bmpFirmImage As Bitmap

  ' Przyciski
  Private btnScrolUp As mGraphicButton,
          btnScrolDown As mGraphicButton,
          btnOK As mGraphicButton, btnCancel As mGraphicButton

  Private lblInfo As clsLabel2
  Public Sub New()
    ' Wymagane dla Projektanta formularzy systemu Windows
    Dim i As Integer,
        mTloFormy As mStretchPictbox,
        mTytulOkna As mStretchPictbox

    InitializeComponent()
    Me.SuspendLayout()

    ' ustawienie rozmiarów i pozycji formularza
    Me.Size = New Size(640, 430)
    Me.Location = New Point(0, 50)
    Me.BackColor = Color.FromArgb(113, 147, 174)
    Me.KeyPreview = True

    ' This is a placeholder that is never added to the form, so the scroll handlers can read
    ' IsFrame before any panel has been clicked.
    lblLabelClick = New mFrameLabel

    Obrazek = New mStretchPictbox
    With Obrazek
      .Name = "Obrazek"
      .Location = New Point(44, 63)
      .Size = New Size(110, 160)
      .Image = getBitmap("no_image")
      .Visible = False
    End With
    Me.Controls.Add(Obrazek)


    ' tło okna
    mTloFormy = New mStretchPictbox
    With mTloFormy
      .Name = "TloFormy"
      .Location = New Point(0, 0)
      .Size = New Size(640, 430)
      .Image = getBitmap("frm_Dialog_logowanie")
    End With
    Me.Controls.Add(mTloFormy)


    ' tytuł  okna
    mTytulOkna = New mStretchPictbox
    With mTytulOkna
      .Name = "TytulOkna"
      .MainText = arrLang("frmFirmSel_001")
      .MainFont = Font1
      .Location = New Point(37, 13)
      .Size = New Size(560, 39)
      .Image = getBitmap("frm_Dialog_belka")
    End With
    Me.Controls.Add(mTytulOkna)

    ' Buttons --------------------------------------------------------------------------------------------------OK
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
      ' The default font is disposed before the shared Font1 is assigned. Font1 is reused by the
      ' title, both text buttons and all panels.
      .Font.Dispose()
      .Font = Font1
      .Border_LeftTop = clrButtonBorderLeftTop
      .Border_RightBottom = clrButtonBorderRightBottom
    End With
    Me.Controls.Add(btnOK)
    AddHandler btnOK.Click, AddressOf FormSelectClose

    ' Buttons -------------------------------------------------------------------------------------------Cancel
    btnCancel = New mGraphicButton
    With btnCancel
      .Name = "btnCancel"
      .Text = arrLang("txtCancel")
      ' Cancel starts at the same spot as OK, and FormReload moves both buttons depending on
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

    ' Buttons --------------------------------------------------------------------------------------------------UP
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

    ' Buttons --------------------------------------------------------------------------------------------------Down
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

    ' Informacje o firmie
    lblInfo = New clsLabel2
    With lblInfo
      .Name = "lblInfo"
      .Text = ""
      .Font = FontFromLogFont(Font_12px_bold)
      .TextAlign = clsLabel2.TextAlignType.TopLeft
      .BackColor = clrStart
    End With
    With lblInfo
      .Size = New Size(112, 57)
      .Location = New Point(42, 239)
    End With
    Me.Controls.Add(lblInfo)

    ' Listing wyboru firmy
    For i = 0 To 5
      arrPanel(i) = New mFrameLabel
      With arrPanel(i)
        .Name = "lblName_" & CStr(i)
        .Text = "data " & CStr(i)
        .Font = Font1
        .TextAlignment = mFrameLabel.Alignment.Left
        .FrameColor = clrFrame
        .IsFrame = False
        .BackColor = clrStart
      End With
      ' Rows are 39 pixels high and placed every 39 pixels from y=62, so the six panels form one
      ' block with no gaps.
      arrPanel(i).Size = New Size(365 - 10, 39)
      arrPanel(i).Location = New Point(172, 62 + (i * 39))
      arrPanel(i).Visible = False
      Me.Controls.Add(arrPanel(i))
      ' All panels share one handler, which tells them apart by the last character of Name
      ' (lblName_0 to lblName_5).
      AddHandler arrPanel(i).Click, AddressOf DataSelect
    Next i

    ' The background is added after the picture box, and SendToBack puts it beneath every other
    ' control.
    mTloFormy.SendToBack()

    ' Data must be loaded before the first reload. ShowDialog reloads again once the selected ID
    ' is known.
    MakeData()
    FormReload()
  End Sub

#Region " Obsługa - Obsługa TouchScreen"
  Private Sub ScrollUp(ByVal sender As Object, ByVal e As System.EventArgs)
    ' On the first page nothing happens.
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

    ' The page is advanced on trial and rolled back if it would start past the end. For example,
    ' with 14 rows, page 2 gives 14-12=2>0 and is kept, while page 3 gives 14-18<0 and is undone.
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
#End Region

#Region " Obsługa - Zdarzenia"

  Private Sub MakeData()
    ' Only active companies are loaded, sorted by name. The result is checked for Nothing before
    ' any use.
    arrData = clsDataBase.mGetRecords(clsDataBase.TableName.Company, "*", "C_ACTIVE = 1", "C_NAME ASC")
    If arrData Is Nothing = False Then
      ' Image index rows are read only when there are companies to match them against.
      arrImage = clsDataBase.mGetRecords(clsDataBase.TableName.IndexFile, "*", "I_TYPE=0", "")
      If arrImage Is Nothing = False Then
        LoadUserImage()
      End If
    End If
  End Sub
  Private Sub LoadUserImage()
    Dim i As Integer,
        j As Integer

    For i = 0 To arrData.Length - 1
      For j = 0 To arrImage.Length - 1
        ' The first matching image wins. Companies without a match get no ImageFullPath key, and
        ' the display code then shows the generic company icon.
        If arrData(i)("C_IMAGE") = arrImage(j)("I_ID") Then
          arrData(i).Add(arrImage(j)("I_PATCH"), "ImageFullPath")
          Exit For
        End If
      Next j
    Next i
  End Sub

  ''' <summary>
  ''' Repaints the current page from arrData, intDisplayLine and intSelectID, then sets the scroll,
  ''' OK and Cancel buttons to match.
  ''' </summary>
  Private Sub FormReload()
    Dim i As Integer,
        j As Integer
    Me.SuspendLayout()

    ' reset panels
    For i = 0 To 5
      arrPanel(i).BackColor = clrStart
      arrPanel(i).IsFrame = False
      arrPanel(i).Text = ""
    Next i

    If arrData Is Nothing = False Then
      ' j is the number of rows left from this page on. With 14 rows on page 2, j=2, so the shift
      ' is 4 and the panels show rows 8 to 13 instead of 12 to 13 followed by blanks. Lists of six
      ' rows or fewer are never shifted.
      j = arrData.Length - (6 * intDisplayLine)
      If arrData.Length > 6 And j < 6 Then
        intPrzesuniecie = 6 - j
      Else
        intPrzesuniecie = 0
      End If

      For i = 0 To 5
        j = i + (intDisplayLine * 6) - intPrzesuniecie
        ' Panels past the last row are hidden.
        If arrData.Length > j Then
          arrPanel(i).Text = arrData(j)("C_NAME")
          arrPanel(i).BackColor = clrStart
          arrPanel(i).Visible = True

          ' Only the selected row refreshes the info label and the picture. If the selection is on
          ' another page, both keep their previous content.
          If arrData(j)("C_ID") = intSelectID Then
            arrPanel(i).IsFrame = True
            arrPanel(i).BackColor = clrSelect

            ' obsługa info firmy
            If arrData(j).Contains("C_INFO") = True Then
              lblInfo.Text = arrLang("frmObjParam_005") & ":" & vbNewLine & arrData(j)("C_INFO")
            Else
              lblInfo.Text = arrLang("frmObjParam_005") & ":"
            End If

            ' obsługa obrazków
            If arrData(j).Contains("ImageFullPath") = True Then
              If Len(arrData(j)("ImageFullPath")) > 0 And System.IO.File.Exists(arrData(j)("ImageFullPath")) = True Then
                ShowFileImage(Obrazek, bmpFirmImage, arrData(j)("ImageFullPath").ToString)
                Obrazek.Visible = True
              Else
                Obrazek.Image = getBitmap("ico_110x160_Firma")
                Obrazek.Visible = True
              End If
            Else
              Obrazek.Image = getBitmap("ico_110x160_Firma")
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
      ' With no company data, a single panel shows the default text. DataSelect then exits at once
      ' if that panel is clicked.
      For j = 0 To 5
        arrPanel(j).Visible = False
      Next j
      arrPanel(0).Text = arrLang("txtDefault")
      arrPanel(0).Visible = True
    End If

    ' jeżeli mamy co najmniej jedną pozycję  możemy skrollować
    If intDisplayLine > 0 Then
      btnScrolUp.Enabled = True
    Else
      btnScrolUp.Enabled = False
    End If


    If arrData Is Nothing = False Then
      ' Down is enabled only if rows exist beyond this page. For example, with 12 rows on page 1,
      ' 12-12=0, so the button is disabled.
      If arrData.Length - ((intDisplayLine + 1) * 6) > 0 Then
        btnScrolDown.Enabled = True
      Else
        btnScrolDown.Enabled = False
      End If
    Else
      btnScrolDown.Enabled = False
    End If

    ' OK
    btnOK.Visible = CBool(IIf(intSelectID > 0, True, False)) 'wyświetlamy przycisk OK gdy posiadamy wybrane dane

    ' #########################################################
    ' #                                                       #
    ' #   Rysujemy odpowiednie lokalizacje przycisków         #
    ' #                                                       #
    ' #########################################################

    If bolCancelVisible = True Then
      ' With Cancel shown, the two buttons sit side by side. Otherwise OK alone is centred.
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
  ''' Turns the clicked panel into the current selection and updates the highlight, info text, OK
  ''' button and picture. The row index uses the same page and shift formula as FormReload.
  ''' </summary>
  Private Sub DataSelect(ByVal sender As Object, ByVal e As System.EventArgs)
    Dim mDecisionWindow As mDecisionWindow
    Try
      Dim intIndexMain As Integer, i As Integer, NazwaLicznik As Integer, fullpath As String, strName As String

      BeepShort()
      Me.SuspendLayout()

      ' Exit Sub inside Try still runs Finally, so the layout is resumed.
      If arrData Is Nothing = True Then
        Exit Sub
      End If

      ' reset paneli nazwy
      For i = 0 To 5
        arrPanel(i).BackColor = clrStart
        arrPanel(i).IsFrame = False
      Next i

      lblLabelClick = DirectCast(sender, mFrameLabel)
      lblLabelClick.BackColor = clrSelect
      lblLabelClick.IsFrame = True

      strName = lblLabelClick.Name
      ' Reading a single character works because the panel suffixes are the digits 0 to 5.
      NazwaLicznik = Val(strName.Substring(strName.Length - 1, 1))
      ' For example, panel 1 on page 2 with shift 4 gives 1+12-4=9, which is the same row
      ' FormReload put in that panel.
      intIndexMain = NazwaLicznik + (intDisplayLine * 6) - intPrzesuniecie
      intSelectID = arrData(intIndexMain)("C_ID")
      intSelectIndex = intIndexMain

      ' info firmy
      If arrData(intIndexMain).Contains("C_INFO") = True Then
        lblInfo.Text = arrLang("frmObjParam_005") & ":" & vbNewLine & arrData(intIndexMain)("C_INFO")
      Else
        lblInfo.Text = arrLang("frmObjParam_005") & ":"
      End If

      ' przycisk OK
      btnOK.Visible = CBool(IIf(intSelectID > 0, True, False)) 'wyświetlamy przycisk OK gdy posiadamy wybrane dane

      ' obsługa obrazków
      Dim bmpOld As Bitmap = bmpFirmImage
      ' The previous bitmap is kept until the new image has been assigned, and only then disposed,
      ' so the picture box never holds a disposed bitmap.
      bmpFirmImage = Nothing
      If arrData(intIndexMain).Contains("ImageFullPath") = True Then
        fullpath = arrData(intIndexMain)("ImageFullPath")
        If fullpath.Length > 0 And System.IO.File.Exists(fullpath) = True Then
          bmpFirmImage = BitmapFromFile(fullpath)
          Obrazek.Image = bmpFirmImage
          Obrazek.Visible = True
        Else
          Obrazek.Image = getBitmap("ico_110x160_Firma")
          Obrazek.Visible = True
        End If
      Else
        Obrazek.Image = getBitmap("ico_110x160_Firma")
        Obrazek.Visible = True
      End If
      If bmpOld IsNot Nothing Then bmpOld.Dispose()

    Catch ex As Exception
      ' Any failure while selecting is shown in a message box with the full exception text, and
      ' the form stays open.
      mDecisionWindow = New mDecisionWindow(cDecisionWindow.MESSAGE_BOX, _
                                             cDecisionIco.EXCLAMATION, _
                                             arrLang("frmFirmSel_001"), _
                                             ex.ToString, _
                                             True, clsLabel2.TextAlignType.TopLeft, _
                                             Nothing, Nothing)

      mDecisionWindow.ShowDialog()
      mDecisionWindow.Dispose()
    Finally
      Me.ResumeLayout()
    End Try
  End Sub

  Private Sub FormClose(ByVal sender As Object, ByVal e As System.EventArgs)
    ' The caller must have set Owner to a form of the type named in strFormLoad, because the
    ' DirectCast relies on it.
    If strFormLoad = "frmObjectParameters" Then
      DirectCast(Me.Owner, frmObjectParameters).DataCollection = Nothing

    ElseIf strFormLoad = "mMenu" Then
      DirectCast(Me.Owner, mMenu).DataCollection = Nothing

    End If
    Me.Close()
  End Sub
  Private Sub FormSelectClose(ByVal sender As Object, ByVal e As System.EventArgs)

    If strFormLoad = "frmObjectParameters" Then
      DirectCast(Me.Owner, frmObjectParameters).DataCollection = Nothing

    ElseIf strFormLoad = "mMenu" Then
      DirectCast(Me.Owner, mMenu).DataCollection = Nothing

    End If


    ' If the selection is unchanged, DataCollection stays Nothing, exactly as after Cancel. A
    ' selection clicked away and then back also counts as unchanged.
    If intSelectIDstart <> intSelectID Then
      If arrData Is Nothing = False Then
        If strFormLoad = "frmObjectParameters" Then
          DirectCast(Me.Owner, frmObjectParameters).DataCollection = arrData(intSelectIndex)
        ElseIf strFormLoad = "mMenu" Then
          DirectCast(Me.Owner, mMenu).DataCollection = arrData(intSelectIndex)
        End If
      End If
    End If

    Me.Close()
  End Sub
#End Region

#Region " Obsługa - Main"
  ''' <summary>
  ''' Hides the base ShowDialog with this signature. An intID that is not in the loaded list is
  ''' reset to 0, so nothing is marked and OK stays hidden.
  ''' </summary>
  Public Overloads Sub ShowDialog(ByVal FormaWolajaca As String, _
                        ByVal intID As Integer, _
                        Optional ByVal btnCancelVisible As Boolean = False)
    strFormLoad = FormaWolajaca

    StatusBar.Text = arrLang("frmFirmSel_001")

    ' sprawdzamy czy dane istnieją na liście wyboru
    Dim i As Integer, bolExistsData As Boolean = False
    If intID > 0 Then
      If arrData Is Nothing = False Then
        For i = 0 To arrData.Length - 1
          If arrData(i)("C_ID") = intID Then
            bolExistsData = True
            Exit For
          End If
        Next i
      End If
      If bolExistsData = False Then
        intID = 0
      End If
    End If

    intSelectID = intID
    ' The starting ID is compared in FormSelectClose to decide whether anything is returned.
    intSelectIDstart = intSelectID 'Pamiętamy id przed wywołaniem funkcji
    bolCancelVisible = btnCancelVisible
    FormReload()
    ' Blocks until FormClose or FormSelectClose closes the form.
    MyBase.ShowDialog()
  End Sub
#End Region


  Private Sub mTemp_KeyDown(ByVal sender As System.Object, _
                            ByVal e As System.Windows.Forms.KeyEventArgs) _
                            Handles Me.KeyDown
    ' Because KeyPreview is set in the constructor, this handler runs even when a child control
    ' has focus.
    Select Case e.KeyCode
      Case Keys.PrintScreen
        Call SnapShot("pendrive", Nothing)
    End Select
  End Sub

End Class
