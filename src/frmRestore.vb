' Lists backup files for restore, four to a page, and restores the chosen database backup.
' ShowDialog resets the list state, picks a title by FileType_, calls FindFiles to fill arrFiles
' from the backup folder, and opens the form only if that succeeds. FormReload maps the current
' page onto the four arrPanel labels and enables the scroll buttons. ScrollUp and ScrolDown change
' the page, SelectData turns a clicked label into intIndex, and RecoverySelected passes
' arrFiles(intIndex).path to clsDataBase.mRecoverDatabase. FileType_ must be set before
' ShowDialog, because FindFiles and RecoverySelected both branch on it.
Option Explicit On 

Partial Public Class frmRestore
#Region "Properties"

    ''' <summary>
    ''' Page size. FormReload, ScrolDown and SelectData multiply intDisplayLine by it, and it
    ''' matches the four labels in arrPanel; FormReload also uses a literal 4 for the same count.
    ''' </summary>
    Private Const FILES_ON_PAGE As Integer = 4

    Public FileType_ As Constans.FileType
    ''' <summary>
    ''' Index into arrFiles of the selected entry. ShowDialog resets it to 0 and SelectData sets it;
    ''' RecoverySelected reads it.
    ''' </summary>
    Private intIndex As Integer
    ''' <summary>
    ''' Zero-based page number. The first row shows file intDisplayLine * FILES_ON_PAGE minus
    ''' intPrzesuniecie.
    ''' </summary>
    Private intDisplayLine As Integer = 0

    Private arrFiles As InfoFile() = Nothing

    ''' <summary>
    ''' Backward shift applied on the last page so that all four rows are filled. FormReload
    ''' computes it and SelectData reuses it, so both map rows to the same files.
    ''' </summary>
    Private intPrzesuniecie As Integer

    Private Font1 As New System.Drawing.Font("Arial", 20, Drawing.FontStyle.Regular)

    'zmienne kolorow
    Private clrObjectStart As System.Drawing.Color = Drawing.Color.FromArgb(239, 238, 227)
    Private clrObjectSelect As System.Drawing.Color = Color.FromArgb(252, 240, 200)
    Private clrObjectFrame As System.Drawing.Color = Color.FromArgb(54, 29, 19)

    Private clrButtonPress As System.Drawing.Color = Drawing.Color.FromArgb(172, 94, 39)
    Private clrButtonReleased As System.Drawing.Color = Drawing.Color.FromArgb(172, 94, 39)
    Private clrButtonBorderLeftTop As System.Drawing.Color = Drawing.Color.FromArgb(250, 220, 108)
    Private clrButtonBorderRightBottom As System.Drawing.Color = Drawing.Color.FromArgb(54, 29, 19)

    'zmienne obiektow
    Private arrPanel(3) As mFrameLabel

    ''' <summary>
    ''' Currently highlighted row. It starts as a placeholder that is never added to the form, so
    ''' ScrollUp and ScrolDown can test IsFrame before any row has been clicked.
    ''' </summary>
    Private lblLabelClick As mFrameLabel

    Private btnScrolUp As mGraphicButton
    Private btnScrolDown As mGraphicButton

    Private btnOK As mGraphicButton
    Private btnCancel As mGraphicButton

    Private lblInfo As clsLabel2

    Private TytulOkna As mStretchPictbox

    ''' <summary>
    ''' One restorable entry: the name shown in a row, the full path passed to the restore call, and
    ''' the date shown in lblInfo on selection.
    ''' </summary>
    Private Structure InfoFile
        Public name As String
        Public path As String
        Public creationdate As Date
    End Structure

#End Region

#Region "Methods"
    ''' <summary>
    ''' Builds every visible control in code on top of the designer form. Without the cancel button,
    ''' the OK button is moved to x=183 so that it sits alone near the middle.
    ''' </summary>
    Sub New(Optional ByVal bolShowCancelBtn As Boolean = True)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

        SuspendLayout()

        'rozmiar formy 

        Me.Size = New System.Drawing.Size(565, 354)
        Me.Location = New System.Drawing.Point(37, 63)
        Me.BackColor = Color.FromArgb(113, 147, 174)

        KeyPreview = True

        lblLabelClick = New mFrameLabel

        Dim TloFormy As mStretchPictbox = New mStretchPictbox
        TloFormy.Name = "TloFormy"
        TloFormy.Location = New System.Drawing.Point(0, 0)
        TloFormy.Size = New System.Drawing.Size(565, 354)
        TloFormy.Image = clsResources.getBitmap("frmRestore")
        Controls.Add(TloFormy)

        'Tytul okna
        TytulOkna = New mStretchPictbox
        TytulOkna.Name = "TytulOkna"
        TytulOkna.MainText = GlobalVariables.arrLang("frmRestore_001") ' "Przywracanie ustawień"
        TytulOkna.MainFont = Font1

        TytulOkna.Location = New System.Drawing.Point(14, 7)
        TytulOkna.Size = New System.Drawing.Size(538, 37)

        TytulOkna.Image = clsResources.getBitmap("frmRestore_topBar")
        Controls.Add(TytulOkna)

        'Przycisk Odzyskaj
        btnOK = New mGraphicButton
        btnOK.Name = "btnRecover"
        btnOK.Text = GlobalVariables.arrLang("frmRestore_003")

        btnOK.Location = New System.Drawing.Point(55, 292)
        btnOK.Size = New System.Drawing.Size(200, 50)

        btnOK.PressedColor = clrButtonPress
        btnOK.ReleasedColor = clrButtonReleased

        btnOK.IcoFilePath = "btn_OK_piasek"
        btnOK.PlacementType = PlacementType.ICO_NEXT_TO_TEXT

        ' The button's default font is disposed before the shared Font1 replaces it. All buttons
        ' and rows then share that single Font object.
        btnOK.Font.Dispose()
        btnOK.Font = Font1
        btnOK.Border_LeftTop = clrButtonBorderLeftTop
        btnOK.Border_RightBottom = clrButtonBorderRightBottom

        Controls.Add(btnOK)

        AddHandler btnOK.Click, AddressOf RecoverySelected

        If bolShowCancelBtn Then
            'Przycisk ESC
            btnCancel = New mGraphicButton
            btnCancel.Name = "btnCancel"
            btnCancel.Text = GlobalVariables.arrLang("txtClose")

            btnCancel.Location = New System.Drawing.Point(311, 292)
            btnCancel.Size = New System.Drawing.Size(200, 50)

            btnCancel.PressedColor = clrButtonPress
            btnCancel.ReleasedColor = clrButtonReleased

            btnCancel.IcoFilePath = "btn_cancel_piasek"
            btnCancel.PlacementType = PlacementType.ICO_NEXT_TO_TEXT

            btnCancel.Font.Dispose()
            btnCancel.Font = Font1
            btnCancel.Border_LeftTop = clrButtonBorderLeftTop
            btnCancel.Border_RightBottom = clrButtonBorderRightBottom
            btnCancel.Visible = True

            Me.Controls.Add(btnCancel)

            AddHandler btnCancel.Click, AddressOf FormClose

        Else
            btnOK.Location = New System.Drawing.Point(183, 292)
        End If

        'Przycisk scroll_up
        btnScrolUp = New mGraphicButton
        btnScrolUp.Name = "btnScrollUp"
        btnScrolUp.Text = ""

        btnScrolUp.Location = New System.Drawing.Point(501, 51)
        btnScrolUp.Size = New System.Drawing.Size(50, 50)

        btnScrolUp.PlacementType = PlacementType.ONLY_ICO
        btnScrolUp.IcoFilePath = "btn_up"
        btnScrolUp.GreyedIcoFilePath = "btn_up_OFF"
        btnScrolUp.Border_LeftTop = clrButtonBorderLeftTop
        btnScrolUp.Border_RightBottom = clrButtonBorderRightBottom

        Me.Controls.Add(btnScrolUp)

        AddHandler btnScrolUp.Click, AddressOf ScrollUp

        'Przycisk scroll_down
        btnScrolDown = New mGraphicButton
        btnScrolDown.Name = "btnScrolDown"
        btnScrolDown.Text = ""

        btnScrolDown.Location = New System.Drawing.Point(501, 180)
        btnScrolDown.Size = New System.Drawing.Size(50, 50)

        btnScrolDown.PlacementType = PlacementType.ONLY_ICO
        btnScrolDown.IcoFilePath = "btn_down"
        btnScrolDown.GreyedIcoFilePath = "btn_down_OFF"
        btnScrolDown.Border_LeftTop = clrButtonBorderLeftTop
        btnScrolDown.Border_RightBottom = clrButtonBorderRightBottom

        Me.Controls.Add(btnScrolDown)

        AddHandler btnScrolDown.Click, AddressOf ScrolDown

        'Label ktory pokazuje informacje
        lblInfo = New clsLabel2
        lblInfo.Name = "lblInfo"
        lblInfo.Text = ""
        lblInfo.Font = FontFromLogFont(GlobalVariables.Font_12px_bold)
        lblInfo.TextAlign = clsLabel2.TextAlignType.TopLeft
        lblInfo.BackColor = clrObjectStart
        lblInfo.Size = New System.Drawing.Size(532, 35)
        lblInfo.Location = New System.Drawing.Point(17, 242)
        Me.Controls.Add(lblInfo)

        'Utworzenie obrzeza dla labeli
        For i As Integer = 0 To 3
            arrPanel(i) = New mFrameLabel

            arrPanel(i).Name = "lblOperatorName_" & i
            arrPanel(i).Text = "operatorek " & i
            arrPanel(i).Font = Font1
            arrPanel(i).TextAlignment = mFrameLabel.Alignment.Left
            arrPanel(i).FrameColor = clrObjectFrame
            arrPanel(i).IsFrame = False
            arrPanel(i).BackColor = clrObjectStart
            arrPanel(i).Size = New System.Drawing.Size(466, 39)
            arrPanel(i).Location = New System.Drawing.Point(17, 53 + (i * 39))

            arrPanel(i).Visible = False

            Me.Controls.Add(arrPanel(i))

            AddHandler arrPanel(i).Click, AddressOf SelectData
        Next

        ' The background picture was added first; sending it to the back keeps it below every
        ' other control.
        TloFormy.SendToBack()

        ' arrFiles is still Nothing at this point, so this call only clears the rows and disables
        ' the Up button; the list is filled later by ShowDialog.
        FormReload()
    End Sub

    Private Sub ScrollUp(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Stops at page 0. The highlight is cleared because after the reload the same row shows a
        ' different file.
        If intDisplayLine > 0 Then
            intDisplayLine -= 1

            If lblLabelClick.IsFrame = True Then
                lblLabelClick.IsFrame = False
                lblLabelClick.BackColor = clrObjectStart
            End If

            FormReload()
        End If
    End Sub

    Private Sub ScrolDown(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The page is advanced tentatively and reverted if it would start past the end. With 6
        ' files, moving to page 1 leaves 6 - 4 = 2 > 0 and is kept; moving to page 2 leaves 6 - 8
        ' < 0 and is undone.
        intDisplayLine += 1

        If (arrFiles.Length - (intDisplayLine * FILES_ON_PAGE)) > 0 Then
            If lblLabelClick.IsFrame = True Then
                lblLabelClick.IsFrame = False
                lblLabelClick.BackColor = clrObjectStart
            End If

            FormReload()
        Else
            intDisplayLine -= 1
        End If
    End Sub

    ''' <summary>
    ''' Returns False after telling the user the backup folder is missing, when no firmware backup
    ''' matches, or on any exception. For database backups it returns True even when no file matches.
    ''' </summary>
    Private Function FindFiles() As Boolean
        Dim strPattern As String = ""
        Dim DirInfo As System.IO.DirectoryInfo
        Dim FileArray As System.IO.FileInfo()
        Dim intItr As Integer = 0

        FileArray = Nothing

        Select Case FileType_
            Case Constans.FileType.DataBaseBackup
                strPattern = "mPhotonBase2_bkp*.sdf"
            Case Constans.FileType.FirmwareBackup
                strPattern = "mPhoton_S_bkp_*.exe"
        End Select

        Try
            If System.IO.Directory.Exists(Constans.strBackup_Path) Then
                DirInfo = New System.IO.DirectoryInfo(Constans.strBackup_Path)
            Else
                'Backup directory doesn't exists
                modMain.MyMsgBox(cDecisionIco.EXCLAMATION, _
                                   GlobalVariables.arrLang("mDecision_016"), _
                                   GlobalVariables.arrLang("mDecision_086") & vbNewLine & Constans.strBackup_Path)
                Return False
            End If

            FileArray = DirInfo.GetFiles(strPattern)

            ' For database backups the list starts with a default entry pointing at the live
            ' database file, followed by the automatic backup if it exists, and then the matched
            ' files. The array gets one slot more than the number of matches to make room for the
            ' default entry.
            If FileType_ = Constans.FileType.DataBaseBackup Then
                ReDim arrFiles(FileArray.Length)
                arrFiles(intItr).name = arrLang("frmRestore_004") 'Domyslne
                arrFiles(intItr).path = Constans.strDB_FilePath
                arrFiles(intItr).creationdate = Date.Now
                intItr += 1
                If System.IO.File.Exists(Constans.strDBAutoBackup_FilePath) Then
                    arrFiles(intItr).name = "mPhotonBase2_bkp_Auto.sdf"
                    arrFiles(intItr).path = Constans.strDBAutoBackup_FilePath
                    arrFiles(intItr).creationdate = System.IO.File.GetLastWriteTime(Constans.strDBAutoBackup_FilePath)
                    intItr += 1
                End If
            Else
                ' One slot per match. With no matches there is nothing to restore.
                If FileArray.Length = 0 Then
                    Return False
                End If
                ReDim arrFiles(FileArray.Length - 1)
            End If

            ' Matched files fill the slots after the fixed entries, in the order GetFiles returns
            ' them; intItr carries on from where those entries stopped.
            For i As Integer = 0 To FileArray.Length - 1


                'no way not to show a backup...
                If FileArray(i).Name = "mPhotonBase2_bkp_Auto.sdf" Then
                    Continue For
                End If


                If Not arrFiles Is Nothing Then
                    arrFiles(intItr).name = FileArray(i).Name
                    arrFiles(intItr).path = FileArray(i).FullName
                    arrFiles(intItr).creationdate = FileArray(i).LastWriteTime
                    intItr += 1
                End If
            Next

            Return True
        Catch ex As Exception
            Return False
        Finally
            ' Runs on every exit path, including the early Return False cases and the exception
            ' path.
            If FileArray IsNot Nothing Then
                Array.Clear(FileArray, 0, FileArray.Length)
            End If
        End Try
    End Function

    Private Sub FormReload()

        Dim pom As Integer
        Dim intIndexFile As Integer
        Dim intIndexLabel As Integer

        SuspendLayout()

        'wstepkowanie wyczyszczenia labeli
        For intIndexLabel = 0 To arrPanel.Length - 1
            arrPanel(intIndexLabel).BackColor = clrObjectStart
            arrPanel(intIndexLabel).IsFrame = False
            arrPanel(intIndexLabel).Text = ""
        Next

        If arrFiles IsNot Nothing Then
            'przesuniecie wynikajace z usuniecia nadmiarowych nazw.
            pom = arrFiles.Length - (FILES_ON_PAGE * intDisplayLine)
            If (arrFiles.Length > 4) And (pom < 4) Then
                intPrzesuniecie = 4 - pom
            Else
                intPrzesuniecie = 0
            End If

            For intIndexLabel = 0 To arrPanel.Length - 1
                intIndexFile = intIndexLabel + (intDisplayLine * FILES_ON_PAGE) - intPrzesuniecie

                ' Rows past the end of arrFiles are hidden. Because of the shift, this only
                ' happens when the whole list holds fewer than four entries.
                If arrFiles.Length > intIndexFile Then
                    arrPanel(intIndexLabel).Text = arrFiles(intIndexFile).name
                    arrPanel(intIndexLabel).BackColor = clrObjectStart
                    arrPanel(intIndexLabel).Visible = True
                Else
                    arrPanel(intIndexLabel).Visible = False
                End If
            Next
        End If

        'wylaczamy przycisk UP jesli nie jest to potrzebne
        If intDisplayLine > 0 Then
            btnScrolUp.Enabled = True
        Else
            btnScrolUp.Enabled = False
        End If

        'wylaczamy przycisk DWN jesli nie ma potrzeby
        If arrFiles IsNot Nothing Then
            ' Down stays enabled while files remain beyond the current page: 5 files on page 0
            ' gives 5 - 4 = 1 > 0, while page 1 gives 5 - 8 < 0.
            If (arrFiles.Length - ((intDisplayLine + 1) * FILES_ON_PAGE)) > 0 Then
                btnScrolDown.Enabled = True
            Else
                btnScrolDown.Enabled = False
            End If
        End If

        ResumeLayout()
    End Sub

    Private Sub SelectData(ByVal sender As Object, ByVal e As EventArgs)
        Dim intPom As Integer
        Dim strPom As String
        Dim dtPom As Date
        Dim intIndexLabel As Integer

        BeepShort()

        SuspendLayout()

        'wyczyszczenie zaznaczenia
        For intIndexLabel = 0 To arrPanel.Length - 1
            arrPanel(intIndexLabel).BackColor = clrObjectStart
            arrPanel(intIndexLabel).IsFrame = False
        Next
        ' sender is the clicked mFrameLabel. It is kept so that a later scroll can remove its
        ' highlight.
        lblLabelClick = sender

        lblLabelClick.BackColor = clrObjectSelect
        lblLabelClick.IsFrame = True

        'pobranie z nazry labela
        strPom = lblLabelClick.Name
        ' The row number comes from the last character of the Name given in the constructor
        ' (lblOperatorName_0 to lblOperatorName_3).
        intPom = Val(strPom.Substring(strPom.Length - 1, 1))

        'sprawdzamy index w arey
        intIndex = intPom + (intDisplayLine * FILES_ON_PAGE) - intPrzesuniecie
        dtPom = arrFiles(intIndex).creationdate

        lblInfo.Text = dtPom.ToString(strDateTimeFormat)

        ResumeLayout()
    End Sub

    Private Sub FormClose(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    Private Sub RecoverySelected(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim bolIsDefault As Boolean = False

        ' intIndex starts at 0, so pressing OK without a selection acts on the first entry, which
        ' is passed as the default for database backups.
        If intIndex = 0 AndAlso FileType_ = Constans.FileType.DataBaseBackup Then
            bolIsDefault = True
        End If

        ' Only database backups are restored. For any other file type, or when mRecoverDatabase
        ' returns False, an error message is shown and the form stays open for another choice.
        If FileType_ <> Constans.FileType.DataBaseBackup OrElse Not clsDataBase.mRecoverDatabase(arrFiles(intIndex).path, bolIsDefault) Then
            Dim frmWrong As New mDecisionWindow(cDecisionWindow.MESSAGE_BOX, _
                cDecisionIco.EXCLAMATION, _
                arrLang("frmRestore_005"), _
                arrLang("frmRestore_006"), _
                False, _
                clsLabel2.TextAlignType.MiddleCenter, _
                Nothing, _
                Nothing)

            frmWrong.ShowDialog()
            frmWrong.Dispose()
        Else
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Shadows the base ShowDialog so that the list is rebuilt on every call. The old entries, the
    ''' selection and the page are reset first, so nothing carries over from a previous showing.
    ''' </summary>
    Public Overloads Sub ShowDialog()
        Dim bolstatus As Boolean = False

        If Not arrFiles Is Nothing Then
            Array.Clear(arrFiles, 0, arrFiles.Length)
        End If

        arrFiles = Nothing
        intIndex = 0
        intDisplayLine = 0

        Select Case FileType_
            Case Constans.FileType.DataBaseBackup
                TytulOkna.MainText = arrLang("frmRestore_001") 'Przywracanie ustawień
            Case Constans.FileType.FirmwareBackup
                TytulOkna.MainText = arrLang("frmRestore_002") 'Przywracanie plików systemu
        End Select

        bolstatus = FindFiles()

        ' When FindFiles fails the form is never shown. In the missing-folder case FindFiles has
        ' already shown its own message, and this message follows it.
        If Not bolstatus Then
            MyMsgBox(cDecisionIco.INFO, _
                   GlobalVariables.arrLang("mDecision_088"), _
                   GlobalVariables.arrLang("mDecision_090") & ": " & vbNewLine & Constans.strBackup_Path & vbNewLine & arrLang("mDecision_095"))

            Exit Sub
        End If

        FormReload()

        MyBase.ShowDialog()
    End Sub

    ''' <summary>
    ''' Print Screen takes a snapshot, as it does in frmProgressDialog.
    ''' </summary>
    Private Sub mTemp_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Windows.Forms.Keys.Snapshot
                SnapShot("pendrive", Nothing)
        End Select
    End Sub
#End Region
End Class
