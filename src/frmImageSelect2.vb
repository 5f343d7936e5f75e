''' <summary>
''' A modal picker that lists files from the import folder on the active USB drive and copies the
''' chosen one into a local data folder, where it is indexed in the IndexFile table. The caller sets
''' FileType_ and then calls ShowDialog. ShowDialog runs FindFiles, which fills arrImageData using
''' extension rules for that type. FormReload then pages that array through six clickable rows. A
''' row click runs SelectData, which sets intIndex and, for type codes below 100, previews the image
''' and decides bolAllowAdd. The OK button runs AddImage, which copies the file, inserts or updates
''' its database row, and may set bolLangReload for the caller to read.
''' </summary>
Public Class frmImageSelect2
    ''' <summary>
    ''' One entry per file that passed the filter in FindFiles; path is the full source path on the
    ''' USB drive and name is the bare file name used for the target path and database text.
    ''' </summary>
    Private Structure InfoFile
        Dim name As String
        Dim path As String
        Dim creationdate As Date
    End Structure

    '-------------------------------------<Zmienne wymagane do pracy metody>
    Public FileType_ As Constans.FileType

    '------------------------------------</Zmienne wymagane do pracy metody>

    '------------------------------------<Zmienne roboczne>
    Dim strSelName As String
    ''' <summary>
    ''' Position in arrImageData of the row the user clicked, computed in SelectData; AddImage reads
    ''' every file detail through it.
    ''' </summary>
    Dim intIndex As Integer
    ''' <summary>
    ''' Zero-based page number of the row list, with six rows per page; only ScrollUp and ScrolDown
    ''' change it.
    ''' </summary>
    Dim intDisplayLine As Integer = 0
    ''' <summary>
    ''' Backward shift applied on the last page so that it is filled with the final six files;
    ''' FormReload sets it and SelectData subtracts it again when mapping a row to an index.
    ''' </summary>
    Dim intPrzesuniecie As Integer
    Dim bolCancelVisible As Boolean
    ''' <summary>
    ''' Relative destination folder, with the hard disk prefix removed; FindFiles sets it from the
    ''' file type and AddImage may replace it before building the target path.
    ''' </summary>
    Dim DiscInfo As IO.DirectoryInfo
    Dim FilesSearchPattern As New ArrayList
    Dim Path As String = ""
    Dim Directory As String = ""
    ''' <summary>
    ''' True only after SelectData accepts a previewed image; AddImage refuses to copy Image-type
    ''' files while it is False.
    ''' </summary>
    Dim bolAllowAdd As Boolean = False

    ''' <summary>
    ''' Grown one slot at a time by ReDim Preserve in FindFiles; it stays Nothing when no file
    ''' matched, which ShowDialog and FormReload test for.
    ''' </summary>
    Dim arrImageData() As InfoFile
    '-----------------------------------</Zmienne robocze>

    '-------------------------------------<Pola wyglądu>
    Dim Font1 As New Font("Arial", 20, FontStyle.Regular)
    Dim Font2 As New Font("Arial", 12, FontStyle.Regular)

    Dim clrObjectStart As Color = Color.FromArgb(&HEF, &HEE, &HE3)
    Dim clrObjectSelect As Color = Color.FromArgb(&HFC, &HF0, &HC8)
    Dim clrObjectFrame As Color = Color.FromArgb(&H36, &H1D, &H13)
    Dim clrButtonPress As Color = Color.FromArgb(&HAC, &H5E, &H27)
    Dim clrButtonReleased As Color = Color.FromArgb(&HAC, &H5E, &H27)
    Dim clrButtonBorderLeftTop As Color = Color.FromArgb(&HFA, &HDC, &H6C)
    Dim clrButtonBorderRightBottom As Color = Color.FromArgb(&H36, &H1D, &H13)

    Dim arrPanel(5) As mFrameLabel
    ''' <summary>
    ''' Created as an unattached label in the constructor so that ScrollUp and ScrolDown can read
    ''' IsFrame before any row has been clicked.
    ''' </summary>
    Dim lblLabelClick As mFrameLabel 'obsługa kliknięcia obiektu typu mFrameLabel

    Dim ObrazekPliku As Photon_Lib.mStretchPictbox
    Dim btnScrolUp As Photon_Lib.mGraphicButton
    Dim btnScrolDown As Photon_Lib.mGraphicButton

    Dim btnOK As Photon_Lib.mGraphicButton
    Dim btnCancel As Photon_Lib.mGraphicButton

    Dim lblInfo As clsLabel2

    '------------------------------------</Pola wyglądu>

    Public bolLangReload As Boolean = False

    ''' <summary>
    ''' Builds every control in code and wires the click handlers; the file list itself is filled
    ''' later by ShowDialog, so the FormReload call at the end sees an empty arrImageData.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        InitializeComponent()
        ' The matching ResumeLayout is not called here, so the layout suspended for the build
        ' stays in effect until a later FormReload or SelectData resumes it.
        Me.SuspendLayout()

        Me.Size = New Size(640, 430)
        Me.Location = New Point(0, 50)
        Me.BackColor = Color.FromArgb(&H71, &H93, &HAE)
        ' Lets the form see key presses before the focused child control does, so the Snapshot key
        ' handler in frmMain_KeyDown fires whichever control has focus.
        Me.KeyPreview = True

        lblLabelClick = New mFrameLabel

        Dim TloFormy As Photon_Lib.mStretchPictbox
        Dim TytulOkna As Photon_Lib.mStretchPictbox

        ' Preview box added before the full-size background so that, together with the later
        ' SendToBack on the background, the preview stays visible on top of it.
        ObrazekPliku = New Photon_Lib.mStretchPictbox
        With ObrazekPliku
            .Name = "ObrazekPliku"
            .Location = New Point(44, 63)
            .Size = New Size(110, 160)
            .Image = clsResources.getBitmap("no_image")
            .Visible = True
        End With
        Me.Controls.Add(ObrazekPliku)


        Dim i As Integer

        '--------------------------------------------------------------------------<TloFormy>
        TloFormy = New Photon_Lib.mStretchPictbox
        With TloFormy
            .Name = "TloFormy"
            .Location = New Point(0, 0)
            .Size = New Size(640, 430)
            .Image = clsResources.getBitmap("frm_Dialog_logowanie")
        End With
        Me.Controls.Add(TloFormy)
        '--------------------------------------------------------------------------</TloFormy>

        '--------------------------------------------------------------------------<Tytuł okna>
        TytulOkna = New Photon_Lib.mStretchPictbox
        With TytulOkna
            .Name = "TytulOkna"
            .MainText = GlobalVariables.arrLang("mDecision_088")
            .MainFont = Font1
            .Location = New Point(37, 13)
            .Size = New Size(560, 39)
            .Image = clsResources.getBitmap("frm_Dialog_belka")
        End With
        Me.Controls.Add(TytulOkna)
        '--------------------------------------------------------------------------</Tytuł okna>

        '------------------------------------------------------------------<Button OK>
        btnOK = New Photon_Lib.mGraphicButton
        With btnOK
            .Name = "btnClose"
            .Text = "+"
            .Location = New Point(110, 310)
            .Size = New Size(200, 50)
            .PressedColor = clrButtonPress
            .ReleasedColor = clrButtonReleased
            .IcoFilePath = "btn_OK_piasek"
            .PlacementType = Photon_Lib.PlacementType.ICO_NEXT_TO_TEXT
            ' The button's own font is disposed before the shared Font1 replaces it; the same
            ' Font1 instance is then shared by the title, both buttons and all six rows.
            .Font.Dispose()
            .Font = Font1
            .Border_LeftTop = clrButtonBorderLeftTop
            .Border_RightBottom = clrButtonBorderRightBottom
        End With
        Me.Controls.Add(btnOK)
        ' Despite its name and its "+" caption, this button is the one that triggers the copy and
        ' database step in AddImage.
        AddHandler btnOK.Click, AddressOf Me.AddImage
        '------------------------------------------------------------------</Button OK>

        '------------------------------------------------------------------<Button Cancel>
        btnCancel = New Photon_Lib.mGraphicButton
        With btnCancel
            .Name = "btnCancel"
            .Text = GlobalVariables.arrLang("txtClose")
            .Location = New Point(330, 310)
            .Size = New Size(200, 50)
            .PressedColor = clrButtonPress
            .ReleasedColor = clrButtonReleased
            .IcoFilePath = "btn_cancel_piasek"
            .PlacementType = Photon_Lib.PlacementType.ICO_NEXT_TO_TEXT
            .Font.Dispose()
            .Font = Font1
            .Border_LeftTop = clrButtonBorderLeftTop
            .Border_RightBottom = clrButtonBorderRightBottom
            .Visible = True
        End With
        Me.Controls.Add(btnCancel)
        AddHandler btnCancel.Click, AddressOf Me.FormClose
        '------------------------------------------------------------------</Button Cancel>

        '------------------------------------------------------------------<Button scroll up>
        btnScrolUp = New Photon_Lib.mGraphicButton
        With btnScrolUp
            .Name = "btnScrollUp"
            .Text = ""
            .Location = New Point(540, 60)
            .Size = New Size(50, 50)
            .PlacementType = Photon_Lib.PlacementType.ONLY_ICO
            .IcoFilePath = "btn_up"
            .GreyedIcoFilePath = "btn_up_OFF"
            .Border_LeftTop = clrButtonBorderLeftTop
            .Border_RightBottom = clrButtonBorderRightBottom
        End With
        Me.Controls.Add(btnScrolUp)
        AddHandler btnScrolUp.Click, AddressOf Me.ScrollUp
        '------------------------------------------------------------------</Button scroll up>

        '------------------------------------------------------------------<Button scroll down>
        btnScrolDown = New Photon_Lib.mGraphicButton
        With btnScrolDown
            .Name = "btnScrolDown"
            .Text = ""
            .Location = New Point(540, 250)
            .Size = New Size(50, 50)
            .PlacementType = Photon_Lib.PlacementType.ONLY_ICO
            .IcoFilePath = "btn_down"
            .GreyedIcoFilePath = "btn_down_OFF"
            .Border_LeftTop = clrButtonBorderLeftTop
            .Border_RightBottom = clrButtonBorderRightBottom
        End With
        Me.Controls.Add(btnScrolDown)
        AddHandler btnScrolDown.Click, AddressOf Me.ScrolDown
        '------------------------------------------------------------------</Button scroll down>


        '------------------------------------------------------------------<lblInfo -image info>
        lblInfo = New clsLabel2
        With lblInfo
            .Name = "lblInfo"
            .Text = ""
            .Font = Font2
            .TextAlign = clsLabel2.TextAlignType.TopLeft
            .BackColor = clrObjectStart
            .Size = New Size(112, 57)
            .Location = New Point(42, 239)
        End With
        Me.Controls.Add(lblInfo)
        '------------------------------------------------------------------</lblInfo -image info>


        '------------------------------------------------------------------<labels with position on the PenDrive>
        For i = 0 To 5
            ' The six rows are reused for every page; only their text and visibility change when
            ' scrolling.
            arrPanel(i) = New mFrameLabel
            With arrPanel(i)

                ' The trailing digit of this name is parsed back by SelectData to find the row
                ' number, so a single digit suffix is required, which holds for 0 to 5.
                .Name = "lblOperatorName_" & i
                .Text = "operatorek " & i
                .Font = Font1
                .TextAlignment = mFrameLabel.Alignment.Left
                .FrameColor = clrObjectFrame
                .IsFrame = False
                .BackColor = clrObjectStart
                .Size = New Size(355, 39)
                ' Rows are stacked at their own 39-pixel height, so row 0 starts at y=62 and row 5
                ' at y=257.
                .Location = New Point(172, 62 + i * 39)
                .Visible = False

            End With
            Me.Controls.Add(arrPanel(i))
            AddHandler arrPanel(i).Click, AddressOf Me.SelectData
        Next
        '------------------------------------------------------------------</labels with position on the PenDrive>

        TloFormy.SendToBack()

        ' At this point arrImageData is still Nothing, so row 0 shows the default text; if no pen
        ' drive is flagged, a message box appears during construction.
        FormReload()

    End Sub

    ''' <summary>
    ''' Fills arrImageData from the import folder on the USB drive, keeping only files whose
    ''' extension suits FileType_, and sets Directory to the matching local data folder. Any
    ''' exception is caught and ignored, leaving the entries gathered so far.
    ''' </summary>
    Private Sub FindFiles()
        Dim Fileinf() As IO.FileInfo = Nothing
        Dim DiskInfo As IO.DirectoryInfo
        Dim i, j As Integer
        Dim ext As String
        Dim strPath As String

        Try
            Fileinf = Nothing
            j = 0
            ' The USB import path is made by swapping the hard disk prefix of the configured
            ' import path for the active USB drive root.
            strPath = Replace(Constans.strImport_Path, Constans.strHardDisk, GlobalVariables.strActiveUSB)
            ' On a missing folder the user is told the path and arrImageData is left untouched, so
            ' ShowDialog then reports that no files were found.
            If IO.Directory.Exists(strPath) = False Then

                MyMsgBox(cDecisionIco.EXCLAMATION, GlobalVariables.arrLang("mDecision_016"), GlobalVariables.arrLang("mDecision_086") & vbCrLf & strPath)
                Exit Sub

            End If
            DiskInfo = New IO.DirectoryInfo(strPath)
            Fileinf = DiskInfo.GetFiles
            ' j counts accepted files and is both the next array slot and, at the end, the entry
            ' count; when no file matches, the array is never created.
            If Fileinf.Length > 0 Then
                'Proste odrzucenie, pliki nie będa nigdzie się pojawiały
                'jeżeli nie bedzie jakiegoś rozszerzenia w proponowanych
                Select Case FileType_
                    Case Constans.FileType.Image
                        ' Removing the hard disk prefix by its length yields the relative folder
                        ' that AddImage later prefixes with the hard disk again.
                        Directory = Constans.strData_Image_Path.Remove(0, Constans.strHardDisk.Length)
                        For i = 0 To Fileinf.Length - 1
                            ext = LCase(Fileinf(i).Extension)
                            Select Case ext
                                Case ".jpg", ".jpeg", ".bmp", ".png", ".gif"
                                    ' Growing the array by one for each match keeps its Length
                                    ' equal to the number of accepted files, which paging and
                                    ' scrolling rely on.
                                    ReDim Preserve arrImageData(j)
                                    arrImageData(j).name = Fileinf(i).Name.ToString
                                    arrImageData(j).path = Fileinf(i).FullName.ToString
                                    arrImageData(j).creationdate = Fileinf(i).CreationTime.ToString
                                    j = j + 1
                            End Select
                        Next
                    ' Every type code from 100 to 210 is handled as a template and accepts .xml
                    ' and .tmp files.
                    Case 100 To 210
                        Directory = Constans.strData_Templates_Path.Remove(0, Constans.strHardDisk.Length)
                        For i = 0 To Fileinf.Length - 1
                            ext = LCase(Fileinf(i).Extension)
                            Select Case ext
                                Case ".xml", ".tmp"
                                    ReDim Preserve arrImageData(j)
                                    arrImageData(j).name = Fileinf(i).Name.ToString
                                    arrImageData(j).path = Fileinf(i).FullName.ToString
                                    arrImageData(j).creationdate = Fileinf(i).CreationTime.ToString
                                    j = j + 1
                            End Select
                        Next
                    Case Constans.FileType.LangFile
                        Directory = Constans.strData_Language_Path.Remove(0, Constans.strHardDisk.Length)
                        For i = 0 To Fileinf.Length - 1
                            ext = LCase(Fileinf(i).Extension)
                            Select Case ext
                                Case ".lng"
                                    ' A language file must be exactly 12 characters and start with
                                    ' "slang_", e.g. "slang_xx.lng" is 6+2+4 characters; AddImage
                                    ' reads the two characters after the prefix as the language
                                    ' code.
                                    If Fileinf(i).Name.Length = 12 _
                                    AndAlso Fileinf(i).Name.Substring(0, 6).ToLower = "slang_" Then
                                        ReDim Preserve arrImageData(j)
                                        arrImageData(j).name = Fileinf(i).Name.ToString
                                        arrImageData(j).path = Fileinf(i).FullName.ToString
                                        arrImageData(j).creationdate = Fileinf(i).CreationTime.ToString
                                        j = j + 1
                                    End If
                            End Select
                        Next
                End Select
            End If
        Catch ex As Exception
        End Try

    End Sub

    '----------------  <Wybranie katalogu - wybieranie plików>

    Private Sub SelectData(ByVal sender As Object, ByVal e As EventArgs)

        ' Sound for taping
        BeepShort()

        ' Every row is first reset to the unselected look, so only the clicked row ends up framed.
        Me.SuspendLayout()

        For i As Integer = 0 To 5
            arrPanel(i).BackColor = clrObjectStart
            arrPanel(i).IsFrame = False
        Next

        ' The sender is always one of the six arrPanel rows, because only their Click events are
        ' wired to this handler.
        lblLabelClick = sender
        lblLabelClick.BackColor = clrObjectSelect
        lblLabelClick.IsFrame = True

        Dim kolejnosc As Integer
        Dim stringT As String = lblLabelClick.Name
        ' Reads the row number from the last character of the control name, e.g.
        ' "lblOperatorName_4" gives 4.
        kolejnosc = Val(stringT.Substring(stringT.Length - 1, 1))
        ' Reverses the paging formula in FormReload: with 8 files on page 1 the shift is 4, so row
        ' 4 gives 4+6-4=6, the seventh file.
        intIndex = kolejnosc + intDisplayLine * 6 - intPrzesuniecie

        strSelName = arrImageData(intIndex).name
        Dim tempCreationDate As Date = arrImageData(intIndex).creationdate

        ' Only type codes below 100 get a preview and size check; for template codes bolAllowAdd
        ' keeps its value, and AddImage checks it only for Image.
        If FileType_ < 100 Then
            lblInfo.Text = tempCreationDate.ToString("yyyy.MM.dd") & vbCrLf & tempCreationDate.ToString("HH:mm:ss")
            If Me.ObrazekPliku.Image IsNot Nothing Then
                Me.ObrazekPliku.Image.Dispose()
            End If

            ' The size check result decides both the preview shown and whether AddImage may copy
            ' the file; the width and height are shown in either case.
            Dim imageDim As ImageDimensions = JPEGImageDimensions(arrImageData(intIndex).path)
            If imageDim.IsAccepted = True Then 'obrazek jest właściwy

                ' The previous image was disposed just above, so the box always receives a new
                ' bitmap or the built-in placeholder.
                Me.ObrazekPliku.Image = BitmapFromFile(arrImageData(intIndex).path)
                With lblInfo
                    .Text &= vbCrLf & imageDim.Width.ToString & " x " & imageDim.Height.ToString
                End With
                bolAllowAdd = True
            Else ' obrazek nie ma odpowiedniego formatu lub wymiaru
                bolAllowAdd = False
                Me.ObrazekPliku.Image = clsResources.getBitmap("no_image")
                With lblInfo
                    .Text &= vbCrLf & imageDim.Width.ToString & " x " & imageDim.Height.ToString & vbCrLf & arrLang("frmImageSelect2_001")
                End With
            End If
        End If

        Me.ResumeLayout()

    End Sub
    '----------------  </Wybranie katalogu - wybieranie plików>

    Private Sub FormClose(ByVal sender As Object, ByVal e As EventArgs)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Doubles single quotes so text can sit inside SQL string literals, e.g. O'Brien.jpg becomes
    ''' O''Brien.jpg.
    ''' </summary>
    Private Function SqlText(ByVal value As String) As String
        Return Replace(value, "'", "''")
    End Function

    ''' <summary>
    ''' Copies the selected file from the USB drive into the local data folder, asks before
    ''' overwriting, then inserts or updates its row in the IndexFile table keyed by target path.
    ''' Template types read their name, type and info from the file itself when possible. Any
    ''' exception shows a generic error message and is written to debug output.
    ''' </summary>
    Private Sub AddImage(ByVal sender As Object, ByVal e As EventArgs)

        Dim bolExistInBase As Boolean = False

        ' The preview check from SelectData gates only the Image type.
        If bolAllowAdd = False And FileType_ = Constans.FileType.Image Then
            MyMsgBox(cDecisionIco.INFO, GlobalVariables.arrLang("mDecision_088"), GlobalVariables.arrLang("mDecision_089"))
            Exit Sub
        End If

        ' strSelName stays Nothing until a row has been clicked, so pressing OK before any
        ' selection does nothing.
        If strSelName Is Nothing Then Exit Sub

        Try
            ' A Byte copy of the type holds every code used here, up to 210; it is the value
            ' written to I_TYPE and may be overridden for .tmp files.
            Dim TempFileType As Byte = FileType_
            ' A .tmp file goes to its own template folder and is recorded as type 210 regardless
            ' of FileType_; for other types Directory keeps what FindFiles set.
            If arrImageData(intIndex).name.ToLower.EndsWith(".tmp") Then
                Directory = Constans.strIxralorTemplates_Path.Remove(0, Constans.strHardDisk.Length)
                TempFileType = 210
            ElseIf FileType_ >= 100 And FileType_ <= 210 Then
                Directory = Constans.strData_Templates_Path.Remove(0, Constans.strHardDisk.Length)
            End If

            ' The target keeps the source file name, so two files with the same name from
            ' different loads map to the same target and database row.
            Dim PatchTarget As String = Constans.strHardDisk & Directory & arrImageData(intIndex).name
            If Not IO.Directory.Exists(Constans.strHardDisk & Directory) Then
                IO.Directory.CreateDirectory(Constans.strHardDisk & Directory)
            End If

            ' A missing target is copied without asking; an existing one is overwritten only after
            ' a Yes answer, and a No stops before any database change.
            If Not IO.File.Exists(PatchTarget) Then
                IO.File.Copy(arrImageData(intIndex).path, PatchTarget, True)
            ElseIf QuestionBoxYN(GlobalVariables.arrLang("mDecision_081"), _
                  GlobalVariables.arrLang("mDecision_082")) = Constans.Answer.YES Then
                IO.File.Copy(arrImageData(intIndex).path, PatchTarget, True)
            Else
                MyMsgBox(cDecisionIco.INFO, GlobalVariables.arrLang("mDecision_081"), GlobalVariables.arrLang("mDecision_084"))
                Exit Sub

            End If

            ' The row count for the exact target path decides whether to insert a new row or
            ' update the existing one.
            If clsDataBase.mCount(clsDataBase.TableName.IndexFile, "I_PATCH = '" & SqlText(PatchTarget) & "'", Nothing) > 0 Then
                bolExistInBase = True
                Debug.WriteLine("Jest w bazie taki plik")
            Else
                Debug.WriteLine("Nie ma w bazie takiego pliku")
                bolExistInBase = False
            End If

            If Not bolExistInBase Then
                Select Case FileType_
                    Case 100 To 210 ' czytanie danych z pliku xml
                        Dim fileXMLInfo As clsTemplateInfo = Nothing
                        ' Files of type 210 are not parsed, so they always take the fallback
                        ' branch that uses the file name as name and info.
                        If TempFileType <> 210 Then
                            fileXMLInfo = clsPrintTemplate.getInfo(PatchTarget)
                        End If

                        ' When template info can be read, its own name, type and info are stored
                        ' rather than the file name.
                        If fileXMLInfo IsNot Nothing Then

                            clsDataBase.mAddRecord2(clsDataBase.TableName.IndexFile _
                            , "I_NAME, I_PATCH, I_TYPE, I_INFO" _
                            , "'" & SqlText(fileXMLInfo.Name) & "', '" _
                            & SqlText(PatchTarget) & "', " _
                            & fileXMLInfo.Type & ", '" _
                            & SqlText(fileXMLInfo.Info) & "'")

                        Else
                            clsDataBase.mAddRecord2(clsDataBase.TableName.IndexFile _
                            , "I_NAME, I_PATCH, I_TYPE, I_INFO" _
                            , "'" & SqlText(arrImageData(intIndex).name) & "', '" _
                            & SqlText(PatchTarget) & "', " _
                            & TempFileType.ToString & ", '" _
                            & SqlText(arrImageData(intIndex).name) & " info'")

                        End If

                    Case Constans.FileType.Image ' czytanie danych z pliku jpeg
                        clsDataBase.mAddRecord2(clsDataBase.TableName.IndexFile _
                        , "I_NAME, I_PATCH, I_TYPE, I_INFO" _
                        , "'" & SqlText(arrImageData(intIndex).name) & "', '" _
                        & SqlText(PatchTarget) & "', " _
                        & TempFileType.ToString & ", '" _
                        & SqlText(arrImageData(intIndex).name) & " info'")
                    ' File types outside the template range and Image get no database row here,
                    ' though the file has already been copied.
                    Case Else
                        Debug.WriteLine("Nie obsługiwany typ pliku!!!")
                End Select
            Else
                Select Case FileType_
                    Case 100 To 210 ' czytanie danych z pliku xml

                        Dim fileXMLCollection As clsTemplateInfo = Nothing

                        ' Same parsing rule as the insert path: type 210 is never read, so it
                        ' always falls to the name-based update.
                        If TempFileType <> 210 Then
                            fileXMLCollection = clsPrintTemplate.getInfo(PatchTarget)
                        End If

                        If fileXMLCollection IsNot Nothing Then

                            ' The type goes in as the @type parameter while the text fields are
                            ' embedded with quotes doubled by SqlText.
                            clsDataBase.mSaveRecord(clsDataBase.TableName.IndexFile _
                            , "I_NAME, I_INFO, I_TYPE" _
                            , "'" _
                            & SqlText(fileXMLCollection.Name) & "', '" _
                            & SqlText(fileXMLCollection.Info) & "', @type" _
                            , "I_PATCH = '" & SqlText(PatchTarget) & "'", New Object() {"@type", CInt(fileXMLCollection.Type)})

                        Else

                            ' The fallback update matches on name and type rather than on the
                            ' target path used in the existence check.
                            clsDataBase.mSaveRecord(clsDataBase.TableName.IndexFile _
                            , "I_INFO" _
                            , "'" & SqlText(arrImageData(intIndex).name) & " info_'" _
                            , "I_NAME = '" & SqlText(arrImageData(intIndex).name) & "' AND I_TYPE = " & TempFileType.ToString)

                        End If

                    Case Constans.FileType.Image ' czytanie danych z pliku jpeg
                        clsDataBase.mSaveRecord(clsDataBase.TableName.IndexFile _
                        , "I_INFO" _
                        , "'" & SqlText(arrImageData(intIndex).name) & " info_'" _
                        , "I_NAME = '" & SqlText(arrImageData(intIndex).name) & "' AND I_TYPE = " & TempFileType.ToString)
                    Case Else
                        Debug.WriteLine("Nie obsługiwany typ pliku!!!")
                End Select

            End If

            ' Success messages differ for language files; they are also shown on the path where no
            ' database row was written.
            If FileType_ = Constans.FileType.LangFile Then
                MyMsgBox(cDecisionIco.INFO, arrLang("mDecision_111"), arrLang("mDecision_112"))
            Else
                MyMsgBox(cDecisionIco.INFO, GlobalVariables.arrLang("mDecision_088"), GlobalVariables.arrLang("mDecision_087") & vbCrLf & arrImageData(intIndex).name)
            End If

            ' Characters 6 and 7 of a name such as "slang_xx.lng" are the language code; if they
            ' match the active language the caller is told through bolLangReload to reload texts.
            If FileType_ = Constans.FileType.LangFile AndAlso arrImageData(intIndex).name.Substring(6, 2).ToLower = clsLang.strLangActive.ToLower Then bolLangReload = True

        Catch ex As Exception
            ' Covers copy, folder creation, database and parsing failures alike with one message.
            MyMsgBox(cDecisionIco.EXCLAMATION, arrLang("mDecision_016"), arrLang("mDecision_083"))
            Debug.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the base ShowDialog and returns no result; the form opens only when a pen drive is
    ''' flagged and at least one matching file was found, otherwise it returns after a message or
    ''' silently.
    ''' </summary>
    Public Overloads Sub ShowDialog()
        Dim bolPenDrive As Boolean = False

        If GlobalVariables.bolPenDrive Then
            FindFiles()
            ' Nothing here means FindFiles matched no file, or the import folder was missing.
            If arrImageData Is Nothing Then
                MyMsgBox(cDecisionIco.INFO, GlobalVariables.arrLang("mDecision_088"), GlobalVariables.arrLang("mDecision_090") & ": " & vbCrLf & "import\" & vbCrLf & GlobalVariables.arrLang("mDecision_091"))
                Exit Sub
            End If
            If arrImageData.Length <= 0 Then
                MyMsgBox(cDecisionIco.INFO, GlobalVariables.arrLang("mDecision_088"), GlobalVariables.arrLang("mDecision_090") & ": " & vbCrLf & "import\" & vbCrLf & GlobalVariables.arrLang("mDecision_091"))
                Exit Sub
            End If


            ' Redraws the rows now that arrImageData is filled, since the constructor's reload ran
            ' on an empty list.
            FormReload()


            MyBase.ShowDialog()
        End If

    End Sub

    ''' <summary>
    ''' Moves one page back when not already on the first page and redraws; strSelName and intIndex
    ''' keep the earlier choice, so OK still acts on it.
    ''' </summary>
    Private Sub ScrollUp(ByVal sender As Object, ByVal e As EventArgs)
        If intDisplayLine > 0 Then
            intDisplayLine -= 1
            ' Clears the highlight on the last clicked row, because after the redraw that row
            ' holds a different file.
            If lblLabelClick.IsFrame Then
                lblLabelClick.IsFrame = False
                lblLabelClick.BackColor = clrObjectStart
            End If
            FormReload()
        End If
    End Sub

    ''' <summary>
    ''' Moves one page forward only if files remain past the new page start, e.g. with 8 files page
    ''' 1 is allowed (8-6=2) but page 2 is not (8-12&lt;0).
    ''' </summary>
    Private Sub ScrolDown(ByVal sender As Object, ByVal e As EventArgs)
        ' The page number is raised first to test the new page, then lowered again below if that
        ' page would be empty.
        intDisplayLine += 1
        If arrImageData.Length - (intDisplayLine * 6) > 0 Then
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
    ''' Redraws the six rows for the current page and enables the scroll buttons to match. Both
    ''' scroll handlers, ShowDialog and the constructor call it.
    ''' </summary>
    Private Sub FormReload()
        Dim intRest As Integer
        Dim i, index As Integer

        Me.SuspendLayout()

        ' Without a pen drive it only shows a message and returns, leaving the rows and layout as
        ' they were.
        If GlobalVariables.bolPenDrive = False Then
            MyMsgBox(cDecisionIco.INFO, GlobalVariables.arrLang("mDecision_016"), GlobalVariables.arrLang("frmStatus_044") & vbCrLf & GlobalVariables.arrLang("frmExport_012"))
            Exit Sub
        End If

        For i = 0 To 5
            arrPanel(i).BackColor = clrObjectStart
            arrPanel(i).IsFrame = False
            arrPanel(i).Text = ""
        Next

        If Not arrImageData Is Nothing Then
            ' intRest is how many files remain from the start of the current page onward.
            intRest = arrImageData.Length - (6 * intDisplayLine)
            ' On a partial last page the view is pulled back so six rows stay filled, e.g. 8 files
            ' on page 1 give intRest=2 and a shift of 4, showing files 2 to 7; a list of six or
            ' fewer is never shifted.
            If arrImageData.Length > 6 And intRest < 6 Then
                intPrzesuniecie = 6 - intRest
            Else
                intPrzesuniecie = 0
            End If

            For i = 0 To 5
                ' Maps a row to an array index; rows past the end of the list are hidden instead
                ' of showing stale text.
                index = i + (intDisplayLine * 6) - intPrzesuniecie
                If arrImageData.Length > index Then
                    arrPanel(i).Text = arrImageData(index).name
                    arrPanel(i).BackColor = clrObjectStart
                    arrPanel(i).Visible = True
                Else
                    arrPanel(i).Visible = False
                End If

            Next
        Else
            ' With no list at all, only row 0 is shown, carrying the default text.
            For i = 0 To 5
                arrPanel(i).Visible = False
            Next
            arrPanel(0).Text = GlobalVariables.arrLang("txtDefault")
            arrPanel(0).Visible = True
        End If

        ' Scrolling up is possible on any page after the first.
        If intDisplayLine > 0 Then
            btnScrolUp.Enabled = True
        Else
            btnScrolUp.Enabled = False
        End If

        If Not arrImageData Is Nothing Then
            ' Scrolling down is enabled only while files remain past the end of the current page,
            ' e.g. 13 files on page 1 give 13-12=1, so it is enabled.
            If arrImageData.Length - ((intDisplayLine + 1) * 6) > 0 Then
                btnScrolDown.Enabled = True
            Else
                btnScrolDown.Enabled = False
            End If
        End If

        Me.ResumeLayout()
    End Sub

    ''' <summary>
    ''' The Snapshot key saves a screen capture under the "pendrive" label; KeyPreview set in the
    ''' constructor lets this run while a child control has focus.
    ''' </summary>
    Private Sub frmMain_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        Select Case e.KeyCode
            Case Keys.Snapshot
                SnapShot("pendrive", Nothing)
                Exit Select
        End Select

    End Sub
End Class
