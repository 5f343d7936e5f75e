' Modal dialog for choosing the active operator from the global arrUser list, shown six names at a
' time with up and down paging. The constructor builds all controls, attaches a photo path to each
' operator from the image index table, then calls FormReload to fill the first page. FormReload
' and SelectData share intDisplayLine, intPrzesuniecie and intSelectOperatorID, and both turn a
' slot number into an arrUser index with the same page-and-shift formula, so the two must stay in
' step. ShowDialog preselects the last stored operator before showing the form. OK writes the
' choice to the database and sets ActiveUserID; Cancel only closes.
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Data.SqlServerCe


Public Class frmOperatorSelect

    ' Zmienne
    Private intSelectOperatorID As Integer 'Wybrane ID operatora
    ''' <summary>
    ''' Records from the image index table, read once in MakeOperatorData and matched to operators
    ''' by I_ID.
    ''' </summary>
    Private arrImage() As Collection
    ''' <summary>
    ''' Zero-based page number; page n starts at arrUser index n * 6 before the shift is subtracted.
    ''' </summary>
    Private intDisplayLine As Integer = 0
    ''' <summary>
    ''' Set by FormReload and read by SelectData. On a short last page it pulls the window back so
    ''' all six slots stay filled. Example: with 8 operators on page 1 it is 4, so slots 0..5 show
    ''' indexes 2..7.
    ''' </summary>
    Private intPrzesuniecie As Integer    ' wiersz przesuniecia - operator 1 pozycja 6 ukladu Date
    ''' <summary>
    ''' Copied from the ShowDialog argument; FormReload uses it to show Cancel and place the
    ''' buttons.
    ''' </summary>
    Private bolCancelVisible As Boolean ' Widocznosc przycisku Cancel

    ' Konfiguracja
    Private Font1 As System.Drawing.Font = FontFromLogFont(Font_24px_normal)

    Private clrOperatorStart As Color = Color.FromArgb(239, 238, 227)
    Private clrOperatorSelect As Color = Color.FromArgb(252, 240, 200)
    Private clrOperatorFrame As Color = Color.FromArgb(54, 29, 19)
    Private clrButtonPress As Color = Color.FromArgb(172, 94, 39)
    Private clrButtonReleased As Color = Color.FromArgb(172, 94, 39)
    Private clrButtonBorderLeftTop As Color = Color.FromArgb(250, 220, 108)
    Private clrButtonBorderRightBottom As Color = Color.FromArgb(54, 29, 19)

    ' Wskazniki
    Private arrPanel(5) As mFrameLabel
    ''' <summary>
    ''' Last clicked panel. It starts as a panel that is never added to the form, so the scroll
    ''' handlers can read IsFrame before the first click.
    ''' </summary>
    Private lblLabelClick As mFrameLabel
    Private ObrazekOperatora As mStretchPictbox
    Private btnScrolUp As mGraphicButton
    Private btnScrolDown As mGraphicButton
    Private btnOK As mGraphicButton
    Private btnCancel As mGraphicButton
    Private lblInfo As clsLabel2
    ''' <summary>
    ''' Handed to ShowFileImage together with the photo path each time a photo file is shown.
    ''' </summary>
    Private bmpOperatorFile As Bitmap

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' KeyPreview lets the form's KeyDown handler see Print Screen even when a child control
        ' has focus.
        Me.SuspendLayout()
        Me.Size = New Size(640, 430) 'Przesuniecie w gore o 5 linijek
        Me.Location = New Point(0, 50) 'Przesuniecie w gore o 5 linijek
        Me.BackColor = Color.FromArgb(113, 147, 174)
        Me.KeyPreview = True

        ' Placeholder until SelectData replaces it with the panel that raised Click.
        lblLabelClick = New mFrameLabel

       

        'Zdjecie operatora
        ObrazekOperatora = New mStretchPictbox
        ObrazekOperatora.Name = "ObrazekOperatora"
        ObrazekOperatora.Location = New Point(44, 63)
        ObrazekOperatora.Size = New Size(110, 160)
        ObrazekOperatora.Image = getBitmap("no_image")
        ' Stays hidden until a selection shows either a photo or the default operator icon.
        ObrazekOperatora.Visible = False
        Me.Controls.Add(ObrazekOperatora)

        'Tlo formy
        Dim patch As New mStretchPictbox
        patch.Name = "TloFormy"
        patch.Location = New Point(0, 0)
        patch.Size = New Size(640, 430)
        patch.Image = getBitmap("frm_Dialog_logowanie")
        Me.Controls.Add(patch)

        ' Tytul
        Dim lblFormulaWagi As New mStretchPictbox
        lblFormulaWagi.Name = "TytulOkna"
        lblFormulaWagi.MainText = arrLang("frmOperSel_002") 'Wybor operatora
        lblFormulaWagi.MainFont = Font1
        lblFormulaWagi.Location = New Point(37, 13)
        lblFormulaWagi.Size = New Size(560, 39)
        lblFormulaWagi.Image = getBitmap("frm_Dialog_belka")
        Me.Controls.Add(lblFormulaWagi)


        '######################################
        'Przycisk OK zatwierdz zmiany
        btnOK = New mGraphicButton()
        btnOK.Name = "btnClose"
        btnOK.Text = "OK"
        btnOK.Location = New Point(220, 310)
        btnOK.Size = New Size(200, 50)
        btnOK.PressedColor = clrButtonPress
        btnOK.ReleasedColor = clrButtonReleased
        btnOK.IcoFilePath = "btn_OK_piasek"
        btnOK.PlacementType = PlacementType.ICO_NEXT_TO_TEXT
        ' The button's starting font is disposed before the shared Font1 replaces it.
        btnOK.Font.Dispose()
        btnOK.Font = Font1
        btnOK.Border_LeftTop = clrButtonBorderLeftTop
        btnOK.Border_RightBottom = clrButtonBorderRightBottom
        Me.Controls.Add(btnOK)
        AddHandler btnOK.Click, AddressOf FormSelectClose

        'Przycisk Cancel 
        btnCancel = New mGraphicButton()
        btnCancel.Name = "btnCancel"
        btnCancel.Text = arrLang("txtCancel") 'Anuluj
        ' Same position as OK; FormReload moves both buttons when Cancel is shown.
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

        'STrzalka w gore
        btnScrolUp = New mGraphicButton()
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

        'STrzalka w dol
        btnScrolDown = New mGraphicButton()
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
        '######################################


        ' Etykieta informacji o ostatnim logowaniu
        lblInfo = New clsLabel2
        lblInfo.Name = "lblInfo"
        lblInfo.Text = ""
        lblInfo.Font = FontFromLogFont(Font_12px_bold)
        lblInfo.TextAlign = clsLabel2.TextAlignType.TopLeft
        lblInfo.BackColor = clrOperatorStart
        lblInfo.Size = New Size(112, 57)
        lblInfo.Location = New Point(42, 239)
        Me.Controls.Add(lblInfo)

        'Tworzenie etykiet z operatorami
        Dim i As Integer
        ' Six fixed slots, 39 px tall, stacked from y 62 with no gap, so the last one ends at y
        ' 296. The slot number is the last character of each Name, which SelectData reads back.
        For i = 0 To 5

            arrPanel(i) = New mFrameLabel
            arrPanel(i).Name = "lblOperatorName_" & i
            arrPanel(i).Text = "operatorek " & i
            arrPanel(i).Font = Font1
            arrPanel(i).TextAlignment = mFrameLabel.Alignment.Left
            arrPanel(i).FrameColor = clrOperatorFrame
            arrPanel(i).IsFrame = False
            arrPanel(i).BackColor = clrOperatorStart
            arrPanel(i).Size = New Size(355, 39)
            arrPanel(i).Location = New Point(172, 62 + ((i * 39)))
            arrPanel(i).Visible = False
            Me.Controls.Add(arrPanel(i))
            ' Every slot shares one Click handler; SelectData tells the slots apart by their Name.
            AddHandler arrPanel(i).Click, AddressOf SelectData

        Next


        ' The full-size background was added early, so it is sent to the back to keep it behind
        ' the other controls.
        patch.SendToBack()
        ' Must run before FormReload so the ImageFullPath keys already exist when the photos are
        ' looked up.
        Call MakeOperatorData()
        Call FormReload()
    End Sub


    '************** Nacisniecie przycisku w gore ****************************
    Private Sub ScrollUp(ByVal sender As Object, ByVal e As System.EventArgs)
        'Obliczanie danych operatorow
        If intDisplayLine > 0 Then
            ' A lower page is always full, so no range check is needed beyond staying above 0.
            intDisplayLine -= 1

            ' FormReload also clears every slot, but this also resets the detached lblLabelClick
            ' reference.
            If lblLabelClick.IsFrame Then
                lblLabelClick.IsFrame = False
                lblLabelClick.BackColor = clrOperatorStart
            End If

            Call FormReload()
        End If
    End Sub

    '************** Nacisniecie przycisku w dol ****************************
    Private Sub ScrolDown(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim intCount As Integer


        ' Steps forward on trial and steps back if the new page would be empty. With 12 operators,
        ' moving from page 1 to 2 gives 12 - 12 = 0, so intDisplayLine returns to 1.
        intDisplayLine += 1
        intCount = arrUser.Length - intDisplayLine * 6

        'Obliczanie danych operatorow
        If intCount > 0 Then
            If lblLabelClick.IsFrame Then
                lblLabelClick.IsFrame = False
                lblLabelClick.BackColor = clrOperatorStart
            End If

            Call FormReload()
        Else
            intDisplayLine -= 1
        End If

    End Sub


    Private Sub MakeOperatorData()
        If arrUser IsNot Nothing Then
            ' Appends a marker to the global strUser on each call; with no operator list it only
            ' appends the other marker.
            strUser &= "MakeOperatorData"
            'Tworzenie tablicy z obrazkami
            arrImage = clsDataBase.mGetRecords(clsDataBase.TableName.IndexFile, "*", "I_TYPE=" & Constans.FileType.Image, "")
            If arrImage IsNot Nothing Then LoadUserImage()
        Else
            strUser &= "Pusty MakeOperatorData"
        End If
    End Sub

    Private Sub LoadUserImage()
        Dim i, j As Integer

        For i = 0 To arrUser.Length - 1
            For j = 0 To arrImage.Length - 1
                ' Links each operator's P_IMAGE to an index record's I_ID and stores that record's
                ' I_PATCH under the key ImageFullPath. Only the first match counts, and an
                ' operator with no match gets no key.
                If arrUser(i)("P_IMAGE") = arrImage(j)("I_ID") Then
                    arrUser(i).Add(arrImage(j)("I_PATCH"), "ImageFullPath")
                    Exit For
                End If
            Next
        Next

    End Sub

    ' Odswiezanie formy
    Private Sub FormReload()
        Dim intCount, i As Integer
        Dim strLastLogData As String

        Me.SuspendLayout()

        'Czyszczenie buttonow
        For i = 0 To 5
            arrPanel(i).BackColor = clrOperatorStart
            arrPanel(i).IsFrame = False
            arrPanel(i).Text = ""
        Next


        If arrUser IsNot Nothing Then

            'Obsluga przeciagania listy do gory jesli jest jej mniej niz 6 wierszy
            intCount = arrUser.Length - (6 * intDisplayLine)
            ' The shift applies only when the whole list is longer than one page; a single short
            ' page keeps its rows at the top.
            If arrUser.Length > 6 And intCount < 6 Then ' jesli wiersy sie koncza to przesun je w gore
                intPrzesuniecie = 6 - intCount
            Else
                intPrzesuniecie = 0
            End If

            'Obliczanie danych operatorow
            For i = 0 To 5
                ' Same slot-to-index formula as SelectData. Example: 8 operators, page 1, shift 4,
                ' slot 0 maps to index 2.
                intCount = (i) + (intDisplayLine * 6) - intPrzesuniecie

                If arrUser.Length > (intCount) Then
                    'Dziala
                    arrPanel(i).Text = arrUser((intCount))("P_FIRST_NAME") & " " & arrUser((intCount))("P_LAST_NAME")
                    arrPanel(i).BackColor = clrOperatorStart
                    arrPanel(i).Visible = True

                    'Zaznaczenie aktualnego operatora
                    If arrUser((intCount))("P_ID") = intSelectOperatorID Then
                        arrPanel(i).IsFrame = True
                        arrPanel(i).BackColor = clrOperatorSelect
                        'Pokazanie daty ostatniego logowania

                        strLastLogData = CDate(arrUser((intCount))("P_LAST_LOG")).ToString(strDateTimeFormat)
                        Dim intWynik = strLastLogData.IndexOf(" ")
                        Dim dateString = strLastLogData.Remove(intWynik, strLastLogData.Length - intWynik)
                        lblInfo.Text = arrLang("frmOperSel_001") & vbCrLf & dateString & vbCrLf & strLastLogData.Replace(dateString & " ", "")


                        'Pokazywanie zdjecia operatora jesli jest dostepne
                        If arrUser((intCount)).Contains("ImageFullPath") Then
                            ' A stored path is used only if it is non-empty and the file exists.
                            ' Otherwise the built-in operator icon is shown.
                            If Len(arrUser((intCount))("ImageFullPath")) > 0 And IO.File.Exists(arrUser((intCount))("ImageFullPath")) Then
                                ShowFileImage(ObrazekOperatora, bmpOperatorFile, arrUser((intCount))("ImageFullPath").ToString)
                                ObrazekOperatora.Visible = True
                            Else
                                ObrazekOperatora.Image = getBitmap("ico_110x160_Operator")
                                ObrazekOperatora.Visible = True
                            End If
                        Else
                            ObrazekOperatora.Image = getBitmap("ico_110x160_Operator")
                            ObrazekOperatora.Visible = True

                        End If

                    Else
                        arrPanel(i).IsFrame = False
                    End If

                Else
                    arrPanel(i).Visible = False
                End If


            Next i


        Else 'Jesli pusta tablica to uproszczone okno

            ' With no operator list, one default entry is shown in slot 0.
            For i = 0 To 5
                arrPanel(i).Visible = False
            Next
            arrPanel(0).Text = arrLang("txtDefault") 'Jakies inne menu
            arrPanel(0).Visible = True

        End If

        If intDisplayLine > 0 Then
            btnScrolUp.Enabled = True
        Else : btnScrolUp.Enabled = False
        End If

        ' Tries again to load photo data when arrUser was empty at build time; without a list this
        ' only appends the marker.
        If arrUser Is Nothing Then Call MakeOperatorData()


        ' Down is enabled only while operators remain past the current page. With 8 operators it
        ' is enabled on page 0 (8 - 6 = 2) and disabled on page 1.
        If arrUser IsNot Nothing AndAlso arrUser.Length - ((intDisplayLine + 1) * 6) > 0 Then
            btnScrolDown.Enabled = True
        Else
            btnScrolDown.Enabled = False

        End If

        btnOK.Visible = IIf(intSelectOperatorID > 0, True, False)

        'pokazanie przycisku Cancel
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

    '************** Wybor operatora z listy ****************************
    ' Wybor operatora
    Private Sub SelectData(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim intCount, i, intCount2 As Integer
        Dim strName As String
        Dim strLastLogData As String
        Dim intWynik As Integer

        BeepShort()
        Me.SuspendLayout()


        'Czyszczenie buttonow
        For i = 0 To 5
            arrPanel(i).BackColor = clrOperatorStart
            arrPanel(i).IsFrame = False
        Next i

        'Dziala
        lblLabelClick = sender
        lblLabelClick.BackColor = clrOperatorSelect
        lblLabelClick.IsFrame = True


        'Pobranie ID wybranego operatora
        strName = lblLabelClick.Name
        ' Works because there are at most six slots, so the index is a single digit.
        intCount2 = Val(strName.Substring(strName.Length - 1, 1))

        ' The default entry shown with no operator list gets the highlight but sets no operator
        ' ID.
        If arrUser Is Nothing Then
            Me.ResumeLayout()
            Exit Sub
        End If

        ' Must match FormReload's formula and use the intPrzesuniecie value from the last reload,
        ' or the wrong operator would be chosen.
        intCount = intCount2 + (intDisplayLine * 6) - intPrzesuniecie
        intSelectOperatorID = arrUser(intCount)("P_ID")

        'Pokazanie danych ostatniego logowania 
        strLastLogData = CDate(arrUser((intCount))("P_LAST_LOG")).ToString(strDateTimeFormat)
        intWynik = strLastLogData.IndexOf(" ")
        Dim dateString = strLastLogData.Remove(intWynik, strLastLogData.Length - intWynik)

        lblInfo.Text = arrLang("frmOperSel_001") & vbCrLf & dateString & vbCrLf & strLastLogData.Replace(dateString & " ", "")


        'Pokazywanie zdjecia operatora jesli jest dostepne
        If arrUser((intCount)).Contains("ImageFullPath") Then
            If Len(arrUser((intCount))("ImageFullPath")) > 0 And IO.File.Exists(arrUser((intCount))("ImageFullPath")) Then
                ShowFileImage(ObrazekOperatora, bmpOperatorFile, arrUser((intCount))("ImageFullPath").ToString)
                ObrazekOperatora.Visible = True
            Else
                ObrazekOperatora.Image = getBitmap("ico_110x160_Operator")
                ObrazekOperatora.Visible = True
            End If

        Else
            ObrazekOperatora.Image = getBitmap("ico_110x160_Operator")
            ObrazekOperatora.Visible = True

        End If

        btnOK.Visible = IIf(intSelectOperatorID > 0, True, False)

        Me.ResumeLayout()

    End Sub

    

    '************* Zamkniecie formy poprzez przycisk anuluj
    Private Sub FormClose(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    '*********************** Zatwierdzenie wyboru operatora ******************************
    Private Sub FormSelectClose(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Without a selection OK does nothing and the dialog stays open.
        If intSelectOperatorID = 0 Then Exit Sub



        ActiveUserID = intSelectOperatorID

        ' Choosing an operator clears both password-level flags. Leaving level 2 while in
        ' continuous mode's warming phase also presses the navigation bar's BreakOff button.
        If bolLevel2Pswd Then
            bolLevel2Pswd = False
            If WorkMode = Work_Mode.Continous And ContinousPhase = Continous.Warming Then
                NaviBar.SelectLeftButton(LeftBtn.BreakOff)
                Debug.WriteLine("Kasuje tryb serwisowy")
            End If
        End If
        If bolLevel1Pswd Then bolLevel1Pswd = False


        ' Save selected user to Settings DataBase --------------------
        clsDataBase.mSaveRecord(clsDataBase.TableName.Settings, "SET_LAST_USER", ActiveUserID.ToString, "SET_ID=1")
        'Ustawianie datownika
        clsDataBase.mSaveRecord(clsDataBase.TableName.Person, "P_LAST_LOG", "GETDATE()", "P_ID=" & ActiveUserID.ToString)

        Me.Close()
    End Sub


    ''' <summary>
    ''' Hides the base ShowDialog, so the caller can choose whether Cancel appears. The page
    ''' position is not reset, so the dialog opens on whatever page was last shown.
    ''' </summary>
    Public Overloads Sub ShowDialog(Optional ByVal btnCancelVisible As Boolean = False)
        Dim Field As Collection
        ' Get ActiveUserID from Settings DataBase --------------------
        Field = clsDataBase.mGetRecord(clsDataBase.TableName.Settings, "SET_LAST_USER", "", "")
        ' The stored value is converted with CInt, so the Settings row must hold a number.
        ActiveUserID = CInt(Field.Item("SET_LAST_USER"))
        Dim i As Integer
        Dim iUserExist As Boolean = False
        ' A stored user that is no longer in arrUser, or with no operator left, is reset to 0.
        If ActiveUserID > 0 Then
            If arrUser IsNot Nothing Then
                For i = 0 To arrUser.Length - 1
                    If arrUser(i)("P_ID") = ActiveUserID Then
                        iUserExist = True
                        Exit For
                    End If
                Next
            End If
            If Not iUserExist Then ActiveUserID = 0
        End If


        bolCancelVisible = btnCancelVisible
        ' Preselects the stored operator so OK is available at once when one was found.
        intSelectOperatorID = ActiveUserID
        ' Repaints before the modal loop starts, so the first frame already shows the selection
        ' and the chosen button layout.
        Call FormReload()
        MyBase.ShowDialog()
    End Sub

    Private Sub mTemp_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        Select Case e.KeyCode

            ' Print Screen calls SnapShot with the "pendrive" target.
            Case System.Windows.Forms.Keys.Snapshot
                SnapShot("pendrive", Nothing)


        End Select
    End Sub
End Class
