Public Class frmObjectParameters
    ''' <summary>
    ''' Return channel for the selection dialogs opened from ClickValue and ImageLoad: after each
    ''' dialog closes, a non-Nothing collection is read by its column keys (C_ID, P_ID, A_CITY,
    ''' F_ID, I_ID and so on) and copied into arrDataObject.
    ''' </summary>
    Public DataCollection As Collection
    ''' <summary>
    ''' Database ID of the object being edited; 0 means a new record, which makes LoadDataObject
    ''' force edit mode and SaveDataObject insert instead of update. It must be set before
    ''' ShowDialog, and after a first successful insert it takes the new ID so later saves become
    ''' updates.
    ''' </summary>
    Public LoadObjectID As Integer = 0
    ''' <summary>
    ''' True lets ClickValue change values; when False every click on a value only shows its info
    ''' text. FormReload also picks the value background colour from it.
    ''' </summary>
    Dim bolEdit As Boolean = False
    Dim strFormTitle As String
    ''' <summary>
    ''' Working copy of all object, address, image, fuel, person and company fields, keyed by names
    ''' such as "Name", "X" or "City". Every key is created in LoadDataObject and the rest of the
    ''' form assumes it exists, because Item and Remove on a missing key throw.
    ''' </summary>
    Dim arrDataObject As New Collection
    ''' <summary>
    ''' Snapshot of arrDataObject taken at the end of LoadDataObject; CheckParameterChange compares
    ''' against it, and the address dialog receives its address keys as the starting values.
    ''' </summary>
    Dim arrDataObjectStart As New Collection
    ''' <summary>
    ''' Holds "Object" for the first page, or "ChannelCircle"/"ChannelRectangle" for the channel
    ''' page. FormReload only tests for "Object" and takes the circle or rectangle choice from the
    ''' "Form" value, while ClickValue uses this string to decide whether row 9 edits D or X.
    ''' </summary>
    Dim strScreenType As String = "Object"
    ''' <summary>
    ''' Set only by CheckParameterChange; it enables the Save button and triggers the save prompt in
    ''' FormClose.
    ''' </summary>
    Dim bolChange As Boolean
    Dim btnSave As mGraphicButton
    Dim lblInfo As clsLabel2
    Dim btnSwitch As clsButton

    ''' <summary>
    ''' Row labels indexed 0 to 16, each hosting the value label of the same index from
    ''' arrLabelValue as a child control. Rows 0–6 make up the object page and rows 7–16 the channel
    ''' page.
    ''' </summary>
    Dim controlParameters(16) As clsLabel2
    ''' <summary>
    ''' Value labels paired one to one with controlParameters. The index at the end of each
    ''' control's Name is parsed by ClickLabel and ClickValue, so the arrays and the names must stay
    ''' in step.
    ''' </summary>
    Dim arrLabelValue(16) As clsLabel2
    Dim scrPicture As PictureBox
    ''' <summary>
    ''' Bitmap loaded from ImagePath that is currently shown; kept so the next reload can dispose it
    ''' once the picture box holds its replacement.
    ''' </summary>
    Dim imgFile As Image
    Dim Font1 As New Font("Arial", 17, FontStyle.Regular)
    ''' <summary>
    ''' Background for read-only and computed values; clrParametryTloEdit marks values that can be
    ''' edited.
    ''' </summary>
    Dim clrParametryTlo As Color = Color.FromArgb(176, 181, 181)
    Dim clrParametryTloEdit As Color = Color.FromArgb(214, 220, 221)

    ''' <summary>
    ''' Builds the whole interface in code after the designer call: fixed 640×430 size at (0,50),
    ''' and KeyPreview so frmMain_KeyDown receives the Print Screen key even when a child label has
    ''' focus. No data is loaded here; that happens in ShowDialog.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.SuspendLayout()

        Me.Size = New Size(640, 430)
        Me.Location = New Point(0, 50)
        Me.BackColor = Color.FromArgb(113, 147, 174)
        Me.KeyPreview = True

        CreateForm()

    End Sub

    ''' <summary>
    ''' Redraws the visible page from arrDataObject: it clears and hides all 17 rows, shows and
    ''' fills the rows of the current page, recomputes the derived channel values, then calls
    ''' CheckParameterChange and enables Save from its result. LoadDataObject must have run first,
    ''' because many keys are read directly. Besides drawing, it can rewrite an out-of-range "N" to
    ''' 1 in arrDataObject itself.
    ''' </summary>
    Public Sub FormReload()
        Dim img As Image
        Dim sizeBMP As System.Drawing.Size
        Dim strAdress As String
        Dim s As Single
        Me.SuspendLayout()

        'reset of laybales
        For i As Integer = 0 To 16
            ' Every reload starts from a blank state with all rows hidden, so each page branch
            ' only has to show and fill its own rows.
            arrLabelValue(i).BackColor = IIf(bolEdit, clrParametryTloEdit, clrParametryTlo)
            arrLabelValue(i).Text = ""
            controlParameters(i).Text = ""
            controlParameters(i).Visible = False
        Next

        ' Any value other than "Object" draws the channel page.
        Select Case strScreenType
            Case "Object"
                ' Rows 0–6 are shown and row 4 is hidden right after, so the object page has name,
                ' company, person, address, picture and comment.
                For i As Integer = 0 To 6 Step 1
                    controlParameters(i).Visible = True
                Next

                'Info Object
                controlParameters(4).Visible = False
                arrLabelValue(5).Visible = False
                controlParameters(0).Text = "*" & arrLang("frmObjParam_001")
                controlParameters(1).Text = "*" & arrLang("frmObjParam_002")
                controlParameters(2).Text = "*" & arrLang("frmObjParam_003")
                controlParameters(3).Text = "*" & arrLang("frmObjParam_004")
                controlParameters(6).Text = arrLang("frmObjParam_005")

                arrLabelValue(0).Text = arrDataObject.Item("Name")
                arrLabelValue(1).Text = arrDataObject.Item("FirmName")
                arrLabelValue(2).Text = arrDataObject.Item("PersonName")

                ' The address text joins City and Postcode with a comma on the first line and puts
                ' Street on the second, leaving out an empty part together with its separator. For
                ' City "A", Postcode "B" and Street "C" it reads "A, B" then "C" on a new line;
                ' with no City it reads "B" then "C".
                strAdress = Trim(arrDataObject.Item("City"))
                If Len(strAdress) > 0 Then
                    strAdress = strAdress & ", " & Trim(arrDataObject.Item("Postcode"))
                Else
                    strAdress = Trim(arrDataObject.Item("Postcode"))
                End If

                If Len(strAdress) > 0 Then
                    strAdress = strAdress & vbCrLf & Trim(arrDataObject.Item("Street"))
                Else
                    strAdress = Trim(arrDataObject.Item("Street"))
                End If

                arrLabelValue(3).Text = strAdress
                arrLabelValue(6).Text = arrDataObject.Item("Info")

                ' A non-empty ImagePath loads the file; LoadDataObject has already cleared the
                ' path when the file was missing, so an empty path shows the built-in placeholder
                ' instead.
                If Len(arrDataObject.Item("ImagePath").ToString()) > 0 Then
                    img = BitmapFromFile(arrDataObject.Item("ImagePath").ToString)
                    ' The size returned by modMain.ResizePictureBox is centred on point (83,92)
                    ' inside row 5. A returned size of 150×120 gives Top 92−60=32 and Left
                    ' 83−75=8.
                    sizeBMP = modMain.ResizePictureBox(img.Size, scrPicture.Size)
                    scrPicture.Top = 92 - sizeBMP.Height / 2
                    scrPicture.Left = 83 - sizeBMP.Width / 2
                    scrPicture.Size = sizeBMP
                    scrPicture.Image = img
                    ' The old bitmap is disposed only after the picture box already shows the new
                    ' one, so the box never holds a disposed image.
                    If imgFile IsNot Nothing Then imgFile.Dispose()
                    imgFile = img
                Else
                    img = clsResources.getBitmap("no_image")
                    sizeBMP = modMain.ResizePictureBox(img.Size, scrPicture.Size)
                    scrPicture.Top = 92 - sizeBMP.Height / 2
                    scrPicture.Left = 83 - sizeBMP.Width / 2
                    scrPicture.Size = sizeBMP
                    scrPicture.Image = clsResources.getBitmap("no_image")
                    If imgFile IsNot Nothing Then imgFile.Dispose()
                    ' With the placeholder shown, imgFile is cleared so the next reload has no
                    ' file bitmap left to dispose.
                    imgFile = Nothing
                End If

                arrLabelValue(5).Visible = True
                btnSwitch.Text = arrLang("frmObjParam_009")
            Case Else
                'Channel
                arrLabelValue(14).BackColor = clrParametryTlo
                arrLabelValue(15).BackColor = clrParametryTlo
                arrLabelValue(16).BackColor = clrParametryTlo

                controlParameters(7).Visible = True
                controlParameters(7).Text = "*" & arrLang("frmObjParam_010")
                ' The fuel row shows the name held in "FuelName", passed through modMain.FuelName.
                arrLabelValue(7).Text = modMain.FuelName(arrDataObject.Item("FuelName"))
                'Kanal tryb
                If Val(arrDataObject.Item("Form")) > 0 Then
                    'kanał okrągły
                    controlParameters(9).Visible = True
                    ' A positive "Form" selects the round channel: one dimension D in row 9, the
                    ' area in row 14, and only one or two flues in the shape picture.
                    controlParameters(9).Text = "*d"
                    arrLabelValue(9).Text = arrDataObject.Item("D")
                    controlParameters(14).Visible = True
                    controlParameters(14).Text = "S [m²]"
                    If Val(arrDataObject.Item("D")) > 0 Then
                        ' Area in m² from the diameter in mm: π·(D/2)²/1,000,000. D=300 gives
                        ' π·150²≈70,686 mm², shown as "0.07"; D=100 gives 0.0079 and the text "<
                        ' 0.01". An empty or zero D leaves s at 0 and shows "---".
                        s = Math.PI * ((Val(arrDataObject.Item("D")) / 2) ^ 2) / 1000000
                        arrLabelValue(14).Text = IIf(s < 0.01, "< 0.01", Format(s, "#0.00"))
                    Else
                        arrLabelValue(14).Text = "---"
                    End If
                    controlParameters(8).Text = arrLang("frmObjParam_011")
                    controlParameters(8).Visible = True
                    arrLabelValue(8).Visible = True
                    ' Round channels accept N of 1 or 2 only. Any other value, including an empty
                    ' one on a new record, is replaced by 1 in arrDataObject itself, so
                    ' CheckParameterChange counts it as a change when the snapshot held something
                    ' else.
                    Select Case Val(arrDataObject.Item("N"))
                        Case 1
                            arrLabelValue(8).BackgroundImg = clsResources.getBitmap("frm_Komin2_k1")
                        Case 2
                            arrLabelValue(8).BackgroundImg = clsResources.getBitmap("frm_Komin2_k2")
                        Case Else
                            ' A Collection item cannot be overwritten through Item, so every
                            ' update in this form removes the key and adds it again with the new
                            ' value.
                            arrDataObject.Remove("N")
                            arrDataObject.Add(1, "N") 'Num_Liczba Przewodów
                            arrLabelValue(8).BackgroundImg = clsResources.getBitmap("frm_Komin2_k1")
                    End Select
                Else
                    'kanał prostokątny
                    controlParameters(9).Visible = True
                    ' A non-positive "Form" selects the rectangular channel: sides X and Y in rows
                    ' 9 and 10, and the flag R in row 12, shown as "b" when positive and "a"
                    ' otherwise.
                    controlParameters(9).Text = "*a"
                    arrLabelValue(9).Text = arrDataObject.Item("X")
                    controlParameters(10).Visible = True
                    controlParameters(10).Text = "*b"
                    arrLabelValue(10).Text = arrDataObject.Item("Y")
                    'Wysokość/szerokość
                    controlParameters(12).Visible = True
                    controlParameters(12).Text = "R"
                    arrLabelValue(12).Text = IIf(Val(arrDataObject.Item("R")) > 0, "b", "a")

                    controlParameters(14).Visible = True
                    controlParameters(14).Text = "S [m²]"
                    ' Rectangle area in m² from the sides in mm: X=400 and Y=300 give 120,000 mm²
                    ' and the text "0.12". If either side is empty or zero, s stays 0 and "---" is
                    ' shown.
                    If Val(arrDataObject.Item("X")) > 0 And Val(arrDataObject.Item("Y")) > 0 Then
                        s = (Val(arrDataObject.Item("X")) * Val(arrDataObject.Item("Y"))) / 1000000
                        arrLabelValue(14).Text = IIf(s < 0.01, "< 0.01", Format(s, "##0.00"))
                    Else
                        arrLabelValue(14).Text = "---"
                    End If
                    controlParameters(8).Text = arrLang("frmObjParam_011")
                    controlParameters(8).Visible = True
                    arrLabelValue(8).Visible = True
                    ' Rectangles accept 1 to 5 flues; the picture is chosen by N and by R, taking
                    ' the _h variant when R is positive and the _v variant otherwise. Other N
                    ' values are reset to 1 as in the round branch.
                    Select Case Val(arrDataObject.Item("N"))
                        Case 1
                            If Val(arrDataObject.Item("R")) > 0 Then
                                arrLabelValue(8).BackgroundImg = clsResources.getBitmap("frm_Komin1_h1")
                            Else
                                arrLabelValue(8).BackgroundImg = clsResources.getBitmap("frm_Komin1_v1")
                            End If
                        Case 2
                            If Val(arrDataObject.Item("R")) > 0 Then
                                arrLabelValue(8).BackgroundImg = clsResources.getBitmap("frm_Komin1_h2")
                            Else
                                arrLabelValue(8).BackgroundImg = clsResources.getBitmap("frm_Komin1_v2")
                            End If
                        Case 3
                            If Val(arrDataObject.Item("R")) > 0 Then
                                arrLabelValue(8).BackgroundImg = clsResources.getBitmap("frm_Komin1_h3")
                            Else
                                arrLabelValue(8).BackgroundImg = clsResources.getBitmap("frm_Komin1_v3")
                            End If
                        Case 4
                            If Val(arrDataObject.Item("R")) > 0 Then
                                arrLabelValue(8).BackgroundImg = clsResources.getBitmap("frm_Komin1_h4")
                            Else
                                arrLabelValue(8).BackgroundImg = clsResources.getBitmap("frm_Komin1_v4")
                            End If
                        Case 5
                            If Val(arrDataObject.Item("R")) > 0 Then
                                arrLabelValue(8).BackgroundImg = clsResources.getBitmap("frm_Komin1_h5")
                            Else
                                arrLabelValue(8).BackgroundImg = clsResources.getBitmap("frm_Komin1_v5")
                            End If
                        Case Else
                            arrDataObject.Remove("N")
                            arrDataObject.Add(1, "N") 'Num_Liczba Przewodów
                            If Val(arrDataObject.Item("R")) > 0 Then
                                arrLabelValue(8).BackgroundImg = clsResources.getBitmap("frm_Komin1_h1")
                            Else
                                arrLabelValue(8).BackgroundImg = clsResources.getBitmap("frm_Komin1_v1")
                            End If
                    End Select
                End If
                'Kanał Odległości
                controlParameters(11).Visible = True
                ' Rows 11 and 13 show N and the distance O for both shapes.
                controlParameters(11).Text = "N"
                arrLabelValue(11).Text = arrDataObject.Item("N")
                controlParameters(13).Visible = True
                controlParameters(13).Text = "t"
                arrLabelValue(13).Text = arrDataObject.Item("O")

                controlParameters(15).Visible = True
                controlParameters(15).Text = "Lmin [mm]"
                ' Lmin is calculated only when the distance O is positive; otherwise "---" is
                ' shown.
                If Val(arrDataObject.Item("O")) > 0 Then
                    'współczynnik odległości przebicia H
                    Dim i As Integer
                    Dim h As Integer
                    'Minimalna odległość kratki Lmin [mm] w zależności od typu kratki				
                    h = IIf(Val(arrDataObject.Item("R")) > 0, Val(arrDataObject.Item("X")), Val(arrDataObject.Item("Y")))
                    Select Case s
                        Case Is < 0.09
                            i = h + (Val(arrDataObject.Item("X")) * 0.854)
                        Case Is < 0.37
                            i = h + (Val(arrDataObject.Item("X")) * 0.854)
                        Case Is < 0.78
                            i = h + (Val(arrDataObject.Item("X")) * 0.956)
                        Case Is < 3.13
                            i = h + (Val(arrDataObject.Item("X")) * 0.968)
                        Case Is < 9
                            i = h + (Val(arrDataObject.Item("X")) * 0.974)
                        Case Is >= 9
                            i = h + (Val(arrDataObject.Item("X")) * 0.979)
                        Case Else
                            i = 0
                    End Select
                    arrLabelValue(15).Text = i.ToString()
                Else
                    arrLabelValue(15).Text = "---"
                End If
                ' Row 16 carries a fixed text and is shown only when the flue count N is below the
                ' minimum for the area.
                arrLabelValue(16).Text = arrLang("frmObjParam_032")
                Dim bolZminaLiczbyKratek As Boolean = False
                ' For round channels the minimum is 1 below 0.09 m² and 2 from 0.09 m². D=400
                ' gives s≈0.126, so N=1 shows the warning and N=2 hides it.
                If Val(arrDataObject.Item("Form")) > 0 Then
                    Select Case s
                        Case Is < 0.09
                            If Val(arrDataObject.Item("N")) < 1 Then
                                bolZminaLiczbyKratek = True
                            End If
                        Case Is >= 0.09
                            If Val(arrDataObject.Item("N")) < 2 Then
                                bolZminaLiczbyKratek = True
                            End If
                    End Select
                    controlParameters(16).Visible = bolZminaLiczbyKratek
                End If
                If Val(arrDataObject.Item("Form")) < 1 Then
                    ' Rectangular channel minimums by area: below 0.09 m² 1, below 0.37 m² 2,
                    ' below 1.49 m² 4, from 1.49 m² 5. Example: s=0.06 with N=1 keeps the warning
                    ' hidden; s=0.5 with N=3 shows it.
                    Select Case s
                        Case Is < 0.09
                            If Val(arrDataObject.Item("N")) < 1 Then
                                bolZminaLiczbyKratek = True
                            End If
                        Case Is < 0.37
                            If Val(arrDataObject.Item("N")) < 2 Then
                                bolZminaLiczbyKratek = True
                            End If
                        Case Is < 1.49
                            If Val(arrDataObject.Item("N")) < 4 Then
                                bolZminaLiczbyKratek = True
                            End If
                        Case Else
                            If Val(arrDataObject.Item("N")) < 5 Then
                                bolZminaLiczbyKratek = True
                            End If
                    End Select
                    controlParameters(16).Visible = bolZminaLiczbyKratek
                End If
                btnSwitch.Text = arrLang("frmObjParam_012")
        End Select

        ' Change detection runs last, after any reset of N above, so a reset value is already
        ' counted as a change.
        Call CheckParameterChange()
        ' For a new record the info bar shows a fixed hint, replacing any message set earlier
        ' during loading.
        If LoadObjectID = 0 Then
            lblInfo.Text = textPart(arrLang("frmObjParam_015"), lblInfo.Font, 322)
        End If

        ' Save is enabled only when something differs from the snapshot, and is placed at x=390
        ' next to the help button at 440.
        btnSave.Enabled = bolChange
        btnSave.Left = 390
        btnSave.Visible = True

        If GlobalVariables.StatusBar.Text <> strFormTitle Then
            GlobalVariables.StatusBar.Text = strFormTitle
        End If
        Me.TopMost = True
        Me.BringToFront()

        Me.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Compares the string form of each listed key in arrDataObject with arrDataObjectStart; on any
    ''' difference it paints the matching value label red and sets bolChange. All labels start
    ''' black, so a value edited back to its starting value loses its mark. Because strings are
    ''' compared, 1 and "1" count as equal while "" and 1 differ.
    ''' </summary>
    Private Sub CheckParameterChange()
        bolChange = False
        For i As Integer = 0 To 16 Step 1
            arrLabelValue(i).ForeColor = Color.Black
        Next i

        If arrDataObject.Item("Name").ToString() <> arrDataObjectStart.Item("Name").ToString() Then
            arrLabelValue(0).ForeColor = Color.Red
            bolChange = True
        End If
        If arrDataObject.Item("FirmName").ToString() <> arrDataObjectStart.Item("FirmName").ToString() Then
            arrLabelValue(1).ForeColor = Color.Red
            bolChange = True
        End If
        ' X and D share label 9, because row 9 shows X for rectangles and D for round channels.
        If arrDataObject.Item("X").ToString() <> arrDataObjectStart.Item("X").ToString() Then
            arrLabelValue(9).ForeColor = Color.Red
            bolChange = True
        End If
        If arrDataObject.Item("Y").ToString() <> arrDataObjectStart.Item("Y").ToString() Then
            arrLabelValue(10).ForeColor = Color.Red
            bolChange = True
        End If
        If arrDataObject.Item("D").ToString() <> arrDataObjectStart.Item("D").ToString() Then
            arrLabelValue(9).ForeColor = Color.Red
            bolChange = True
        End If
        If arrDataObject.Item("N").ToString() <> arrDataObjectStart.Item("N").ToString() Then
            arrLabelValue(11).ForeColor = Color.Red
            bolChange = True
        End If
        If arrDataObject.Item("R").ToString() <> arrDataObjectStart.Item("R").ToString() Then
            arrLabelValue(12).ForeColor = Color.Red
            bolChange = True
        End If
        If arrDataObject.Item("O").ToString() <> arrDataObjectStart.Item("O").ToString() Then
            arrLabelValue(13).ForeColor = Color.Red
            bolChange = True
        End If
        ' Form and ImagePath have no value label of their own, so they only set the flag.
        If arrDataObject.Item("Form").ToString() <> arrDataObjectStart.Item("Form").ToString() Then
            bolChange = True
        End If
        If arrDataObject.Item("Info").ToString() <> arrDataObjectStart.Item("Info").ToString() Then
            arrLabelValue(6).ForeColor = Color.Red
            bolChange = True
        End If
        If arrDataObject.Item("FuelID").ToString() <> arrDataObjectStart.Item("FuelID").ToString() Then
            arrLabelValue(7).ForeColor = Color.Red
            bolChange = True
        End If
        If arrDataObject.Item("PersonID").ToString() <> arrDataObjectStart.Item("PersonID").ToString() Then
            arrLabelValue(2).ForeColor = Color.Red
            bolChange = True
        End If
        If arrDataObject.Item("FirmID").ToString() <> arrDataObjectStart.Item("FirmID").ToString() Then
            ' Company ID and company name both map to label 1.
            arrLabelValue(1).ForeColor = Color.Red
            bolChange = True
        End If

        ' All address, contact and coordinate keys colour the single address label 3, including
        ' ones that label does not display.
        If arrDataObject.Item("Country").ToString() <> arrDataObjectStart.Item("Country").ToString() Then
            arrLabelValue(3).ForeColor = Color.Red
            bolChange = True
        End If
        If arrDataObject.Item("Region").ToString() <> arrDataObjectStart.Item("Region").ToString() Then
            arrLabelValue(3).ForeColor = Color.Red
            bolChange = True
        End If
        If arrDataObject.Item("City").ToString() <> arrDataObjectStart.Item("City").ToString() Then
            arrLabelValue(3).ForeColor = Color.Red
            bolChange = True
        End If
        If arrDataObject.Item("Postcode").ToString() <> arrDataObjectStart.Item("Postcode").ToString() Then
            arrLabelValue(3).ForeColor = Color.Red
            bolChange = True
        End If
        If arrDataObject.Item("Street").ToString() <> arrDataObjectStart.Item("Street").ToString() Then
            arrLabelValue(3).ForeColor = Color.Red
            bolChange = True
        End If
        If arrDataObject.Item("Mail").ToString() <> arrDataObjectStart.Item("Mail").ToString() Then
            arrLabelValue(3).ForeColor = Color.Red
            bolChange = True
        End If
        If arrDataObject.Item("Phone").ToString() <> arrDataObjectStart.Item("Phone").ToString() Then
            arrLabelValue(3).ForeColor = Color.Red
            bolChange = True
        End If
        If arrDataObject.Item("Fax").ToString() <> arrDataObjectStart.Item("Fax").ToString() Then
            arrLabelValue(3).ForeColor = Color.Red
            bolChange = True
        End If
        If arrDataObject.Item("GPS_N").ToString() <> arrDataObjectStart.Item("GPS_N").ToString() Then
            arrLabelValue(3).ForeColor = Color.Red
            bolChange = True
        End If
        If arrDataObject.Item("GPS_E").ToString() <> arrDataObjectStart.Item("GPS_E").ToString() Then
            arrLabelValue(3).ForeColor = Color.Red
            bolChange = True
        End If
        If arrDataObject.Item("ImagePath").ToString() <> arrDataObjectStart.Item("ImagePath").ToString() Then
            bolChange = True
        End If
    End Sub

    ''' <summary>
    ''' Handler of the switch button: toggles between the object page and the channel page, choosing
    ''' circle or rectangle from "Form", then redraws. No data is changed here.
    ''' </summary>
    Private Sub ScreenSwitch(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.SuspendLayout()
        If strScreenType = "Object" Then
            'Channel
            If Val(arrDataObject.Item("Form")) > 0 Then
                'circle
                strScreenType = "ChannelCircle"
            Else
                strScreenType = "ChannelRectangle"
            End If
        Else
            'Object
            strScreenType = "Object"
        End If
        FormReload()
    End Sub

    ''' <summary>
    ''' Validates first; RevisionData and SaveDataObject write their own reason to the info bar, and
    ''' only a failed save adds a modal error box.
    ''' </summary>
    Private Sub SaveData(sender As Object, e As EventArgs)

        If RevisionData() Then
            If SaveDataObject() Then
                'ok
            Else
                'error
                Dim message As New mDecisionWindow(cDecisionWindow.MESSAGE_BOX, cDecisionIco.EXCLAMATION, arrLang("frmObjParam_012"), arrLang("txtSave_err"), False, clsLabel2.TextAlignType.MiddleCenter, Nothing, Nothing)
                message.ShowDialog()
                message.Dispose()
            End If
        End If

        Exit Sub
    End Sub

    ''' <summary>
    ''' Checks required fields in a fixed order and stops at the first failure, writing its message
    ''' plus a common suffix to the info bar and returning False. The order is name, company ID,
    ''' person ID, city/street/phone, fuel ID, then the dimensions of the current shape. With a
    ''' name, FirmID 3 and PersonID 0, only the person message appears.
    ''' </summary>
    Private Function RevisionData() As Boolean
        RevisionData = False

        If Len(arrDataObject.Item("Name")) < 1 Then
            lblInfo.Text = textPart(arrLang("frmObjParam_016") & vbCrLf & arrLang("frmUserPar_013"), lblInfo.Font, 322)

        ElseIf arrDataObject.Item("FirmID") < 1 Then
            lblInfo.Text = textPart(arrLang("frmObjParam_019") & vbCrLf & arrLang("frmUserPar_013"), lblInfo.Font, 322)

        ElseIf arrDataObject.Item("PersonID") < 1 Then
            lblInfo.Text = textPart(arrLang("frmObjParam_018") & vbCrLf & arrLang("frmUserPar_013"), lblInfo.Font, 322)

        ElseIf Len(Trim(arrDataObject.Item("City"))) < 1 Or
               Len(Trim(arrDataObject.Item("Street"))) < 1 Or
               Len(Trim(arrDataObject.Item("Phone"))) < 1 Then
            lblInfo.Text = textPart(arrLang("frmObjParam_020") & vbCrLf & arrLang("frmUserPar_013"), lblInfo.Font, 322)

        ElseIf arrDataObject.Item("FuelID") < 1 Then
            lblInfo.Text = textPart(arrLang("frmObjParam_017") & vbCrLf & arrLang("frmUserPar_013"), lblInfo.Font, 322)

        ElseIf Val(arrDataObject.Item("Form")) > 0 Then
            ' Round channels need D and the branch below needs both X and Y; only presence is
            ' checked, so "0" passes.
            If Len(arrDataObject.Item("D")) < 1 Then
                lblInfo.Text = textPart(arrLang("frmObjParam_034") & vbCrLf & arrLang("frmUserPar_013"), lblInfo.Font, 322)
            Else
                RevisionData = True
            End If
        ElseIf Len(arrDataObject.Item("X")) < 1 Or
               Len(arrDataObject.Item("Y")) < 1 Then
            lblInfo.Text = textPart(arrLang("frmObjParam_035") & vbCrLf & arrLang("frmUserPar_013"), lblInfo.Font, 322)
        Else
            RevisionData = True

        End If
    End Function
    ''' <summary>
    ''' Writes in two steps, address row first and object row second, because the object row stores
    ''' the address ID. New records are inserted, existing ones updated by A_ID and O_ID. On success
    ''' it reloads from the database and redraws, which resets the snapshot and clears the change
    ''' marks. It returns True only when the object row was written; an address failure leaves the
    ''' default False.
    ''' </summary>
    Private Function SaveDataObject() As Boolean

        Dim bolExistAddress As Boolean
        Dim ID As Integer
        Dim newObjectID As Integer
        Dim ID_Ok As Boolean
        ID = 0
        newObjectID = 0
        bolExistAddress = False
        ID_Ok = False
        Dim Values As String

        ' The nine values must stay in the same order as the column list passed with them; SqlText
        ' trims each one and doubles its single quotes.
        Values = "'" & SqlText(arrDataObject.Item("Region")) & "', '" &
                SqlText(arrDataObject.Item("City")) & "', '" &
                SqlText(arrDataObject.Item("Postcode")) & "', '" &
                SqlText(arrDataObject.Item("Street")) & "', '" &
                SqlText(arrDataObject.Item("GPS_N")) & "', '" &
                SqlText(arrDataObject.Item("GPS_E")) & "', '" &
                SqlText(arrDataObject.Item("Mail")) & "', '" &
                SqlText(arrDataObject.Item("Fax")) & "', '" &
                SqlText(arrDataObject.Item("Phone")) & "'"


        If LoadObjectID = 0 Then
            'nowy obiekt
            ID = clsDataBase.mAddRecord(clsDataBase.TableName.Address, "A_REGION, A_CITY, A_POSTCODE, A_STREET, A_COORDINATES_N, A_COORDINATES_E, A_EMAIL, A_FAX, A_PHONE", Values)

            ' The insert returns the new row ID, and a value below 1 is treated as failure.
            If ID < 1 Then
                lblInfo.Text = textPart(arrLang("frmObjParam_021"), lblInfo.Font, 322)
                Exit Function
            Else
                bolExistAddress = True
                ' The new address ID is stored at once so the object row written next refers to
                ' it.
                arrDataObject.Remove("AddressID")
                arrDataObject.Add(ID, "AddressID")
            End If
        Else
            'update kontaktu
            bolExistAddress = clsDataBase.mSaveRecord(clsDataBase.TableName.Address, "A_REGION, A_CITY, A_POSTCODE, A_STREET, A_COORDINATES_N, A_COORDINATES_E, A_EMAIL, A_FAX, A_PHONE", Values, "A_ID=" & arrDataObject("AddressID").ToString)
            If bolExistAddress = False Then
                lblInfo.Text = textPart(arrLang("frmObjParam_021"), lblInfo.Font, 322)
                Exit Function
            End If
        End If

        ' Sixteen values that match the sixteen O_ columns in order. The owner is always the
        ' active user, on updates as well, and the last column is the constant 1.
        Values = "'" & GlobalVariables.ActiveUserID & "', '" &
                 SqlText(arrDataObject.Item("Name")) & "', '" &
                 SqlText(arrDataObject.Item("X")) & "', '" &
                 SqlText(arrDataObject.Item("Y")) & "', '" &
                 SqlText(arrDataObject.Item("D")) & "', '" &
                 SqlText(arrDataObject.Item("N")) & "', '" &
                 SqlText(arrDataObject.Item("R")) & "', '" &
                 SqlText(arrDataObject.Item("O")) & "', '" &
                 SqlText(arrDataObject.Item("Form")) & "', '" &
                 SqlText(arrDataObject.Item("Info")) & "', '" &
                 arrDataObject.Item("FuelID") & "', '" &
                 arrDataObject.Item("PersonID") & "', '" &
                 arrDataObject.Item("FirmID") & "', '" &
                 arrDataObject.Item("AddressID") & "', '" &
                 arrDataObject.Item("ImageID") & "', '1'"

        If LoadObjectID = 0 Then
            'nowy obiekt
            newObjectID = clsDataBase.mAddRecord(clsDataBase.TableName.Object_tab, "O_OWNER_ID, O_NAME, O_X, O_Y, O_D, O_N, O_R, O_O, O_FORM, O_INFO, O_FUEL_NAME, O_PERSON, O_FIRM, O_ADDRESS, O_IMAGE, O_MODE", Values)

            If newObjectID < 1 Then
                lblInfo.Text = textPart(arrLang("frmObjParam_022"), lblInfo.Font, 322)
            Else
                ID_Ok = True

            End If
        Else
            'update obiektu
            ID_Ok = clsDataBase.mSaveRecord(clsDataBase.TableName.Object_tab, "O_OWNER_ID, O_NAME, O_X, O_Y, O_D, O_N, O_R, O_O, O_FORM, O_INFO, O_FUEL_NAME, O_PERSON, O_FIRM, O_ADDRESS, O_IMAGE, O_MODE", Values, "O_ID=" & LoadObjectID.ToString)

        End If

        If ID_Ok Then
            If LoadObjectID = 0 Then
                ' Storing the new ID turns later saves from this form into updates.
                LoadObjectID = newObjectID
            End If

            lblInfo.Text = textPart(arrLang("frmObjParam_023") & vbCrLf & arrLang("frmObjParam_024"), lblInfo.Font, 322)
            ' wczytaj dane
            LoadDataObject()
            FormReload()
        Else
            lblInfo.Text = textPart(arrLang("frmObjParam_025"), lblInfo.Font, 322)
        End If

        SaveDataObject = ID_Ok
        Exit Function

    End Function

    ''' <summary>
    ''' Prepares a value for a single-quoted SQL literal: convert to string, trim, then turn each '
    ''' into ''. For example "Bar's " becomes "Bar''s".
    ''' </summary>
    Private Function SqlText(ByVal value As Object) As String
        Return Replace(Trim(CStr(value)), "'", "''")
    End Function

    ''' <summary>
    ''' The labels beep through BeepON; the picture box uses this handler to beep, for the left
    ''' button only.
    ''' </summary>
    Private Sub ClickBeep(sender As Object, ByVal e As MouseEventArgs)
        If e.Button = System.Windows.Forms.MouseButtons.Left Then
            modMain.BeepShort()
        End If
    End Sub

    ''' <summary>
    ''' Shows the info text for a clicked row in the info bar. The language key ends with the last
    ''' two characters of the control's Name, trimmed: "controlParameters 7" gives
    ''' "frmObjParam_Info_7" and "controlParameters 12" gives "frmObjParam_Info_12". ClickValue also
    ''' calls it in view mode.
    ''' </summary>
    Private Sub ClickLabel(sender As Object, ByVal e As MouseEventArgs)
        Dim ctlName As String = CType(sender, Control).Name
        Dim ind As String = "frmObjParam_Info_" & Trim(Strings.Right(ctlName, 2))
        lblInfo.Text = textPart(arrLang(ind), lblInfo.Font, 322)
        If ctlName = "frmObjParam_Info_9_R" Then
            lblInfo.Text = textPart(arrLang(ind), lblInfo.Font, 322)
        End If
    End Sub

    ''' <summary>
    ''' Handles clicks on a value label or the picture. The row index is Val of the last two
    ''' characters of the Name: "arrLabelValue 9" gives 9, and the picture box, named "arrLabelValue
    ''' 5", gives 5. In view mode, and for rows without an editor, it only shows info text. Every
    ''' handled case changes arrDataObject and ends in FormReload, which redraws and updates the
    ''' change marks.
    ''' </summary>
    Private Sub ClickValue(sender As Object, ByVal e As MouseEventArgs)
        Dim ctlName As String = CType(sender, Control).Name
        Dim ind As Integer = Val(Strings.Right(ctlName, 2))

        If bolEdit = False Then
            ClickLabel(sender, e)
            Exit Sub
        End If

        Select Case ind
            Case 0 ' name object*
                GlobalVariables.StatusBar.Text = controlParameters(0).Text
                Dim txt As String = frmKeybord.editString(arrLabelValue(0).Text, False, True, "").ToString()
                arrDataObject.Remove("Name")
                arrDataObject.Add(txt, "Name")

            Case 1 ' firm name* - choose available company 
                Dim WinFirmSelect As New frmFirmSelect
                WinFirmSelect.Owner = Me
                WinFirmSelect.TopMost = True
                WinFirmSelect.BringToFront()
                ' The company dialog is modal; its choice arrives in DataCollection, and only C_ID
                ' and C_NAME are taken from it.
                WinFirmSelect.ShowDialog(Me.Name, arrDataObject.Item("FirmID"), True)
                WinFirmSelect.Dispose()
                If DataCollection IsNot Nothing Then
                    arrDataObject.Remove("FirmID")
                    arrDataObject.Add(DataCollection("C_ID"), "FirmID")
                    arrDataObject.Remove("FirmName")
                    arrDataObject.Add(DataCollection("C_NAME"), "FirmName")
                End If ' if collection
            Case 2 ' person name* - choose available user 
                Dim WinUserSelect As New frmUserSelect
                WinUserSelect.Owner = Me
                WinUserSelect.TopMost = True
                WinUserSelect.BringToFront()

                WinUserSelect.ShowDialog(arrDataObject.Item("PersonID"), Me.Name, True)
                WinUserSelect.Dispose()

                If DataCollection IsNot Nothing Then
                    arrDataObject.Remove("PersonID")
                    arrDataObject.Add(DataCollection("P_ID"), "PersonID")
                    arrDataObject.Remove("PersonName")
                    ' The person name is built as first name, a space, then last name, the same
                    ' way LoadDataObject builds it.
                    arrDataObject.Add(DataCollection("P_FIRST_NAME") & " " & DataCollection("P_LAST_NAME"), "PersonName")
                End If ' if collection
            Case 3 ' address

                Dim WinAddres As New frmAddress
                WinAddres.colDataAddress.Clear()
                'Kolekcja do pracy i kolekcja do tego aby sprawdzic co sie zmienilo
                WinAddres.colDataAddress.Add(arrDataObject.Item("Region"), "A_REGION")
                WinAddres.colDataAddress.Add(arrDataObject.Item("City"), "A_CITY")
                WinAddres.colDataAddress.Add(arrDataObject.Item("Postcode"), "A_POSTCODE")
                WinAddres.colDataAddress.Add(arrDataObject.Item("Street"), "A_STREET")
                WinAddres.colDataAddress.Add(arrDataObject.Item("Mail"), "A_EMAIL")
                WinAddres.colDataAddress.Add(arrDataObject.Item("Phone"), "A_PHONE")
                WinAddres.colDataAddress.Add(arrDataObject.Item("Fax"), "A_FAX")
                WinAddres.colDataAddress.Add(arrDataObject.Item("GPS_N"), "A_COORDINATES_N")
                WinAddres.colDataAddress.Add(arrDataObject.Item("GPS_E"), "A_COORDINATES_E")

                WinAddres.colDataAddressStart.Clear()
                WinAddres.colDataAddressStart.Add(arrDataObjectStart.Item("Region"), "A_REGION")
                WinAddres.colDataAddressStart.Add(arrDataObjectStart.Item("City"), "A_CITY")
                WinAddres.colDataAddressStart.Add(arrDataObjectStart.Item("Postcode"), "A_POSTCODE")
                WinAddres.colDataAddressStart.Add(arrDataObjectStart.Item("Street"), "A_STREET")
                WinAddres.colDataAddressStart.Add(arrDataObjectStart.Item("Mail"), "A_EMAIL")
                WinAddres.colDataAddressStart.Add(arrDataObjectStart.Item("Phone"), "A_PHONE")
                WinAddres.colDataAddressStart.Add(arrDataObjectStart.Item("Fax"), "A_FAX")
                WinAddres.colDataAddressStart.Add(arrDataObjectStart.Item("GPS_N"), "A_COORDINATES_N")
                WinAddres.colDataAddressStart.Add(arrDataObjectStart.Item("GPS_E"), "A_COORDINATES_E")


                WinAddres.Owner = Me
                WinAddres.TopMost = True
                WinAddres.BringToFront()
                ' The dialog gets the object name and the edit flag; its result maps the A_ column
                ' keys back to this form's own key names, and Country is not passed either way.
                WinAddres.ShowDialog(Me.Name, arrDataObject.Item("Name"), bolEdit)
                WinAddres.Dispose()
                If DataCollection IsNot Nothing Then
                    arrDataObject.Remove("Region")
                    arrDataObject.Add(DataCollection("A_REGION"), "Region")
                    arrDataObject.Remove("City")
                    arrDataObject.Add(DataCollection("A_CITY"), "City")
                    arrDataObject.Remove("Postcode")
                    arrDataObject.Add(DataCollection("A_POSTCODE"), "Postcode")
                    arrDataObject.Remove("Street")
                    arrDataObject.Add(DataCollection("A_STREET"), "Street")
                    arrDataObject.Remove("Mail")
                    arrDataObject.Add(DataCollection("A_EMAIL"), "Mail")
                    arrDataObject.Remove("Phone")
                    arrDataObject.Add(DataCollection("A_PHONE"), "Phone")
                    arrDataObject.Remove("Fax")
                    arrDataObject.Add(DataCollection("A_FAX"), "Fax")
                    arrDataObject.Remove("GPS_N")
                    arrDataObject.Add(DataCollection("A_COORDINATES_N"), "GPS_N")
                    arrDataObject.Remove("GPS_E")
                    arrDataObject.Add(DataCollection("A_COORDINATES_E"), "GPS_E")
                End If ' if collection

            ' Row 4 is hidden and has no action; row 5 is the picture box.
            Case 4 'Image/-zm przeniesione
            Case 5 ' image

                ImageLoad()
            Case 6 ' info
                GlobalVariables.StatusBar.Text = controlParameters(6).Text
                Dim txt As String = frmKeybord.editString(arrLabelValue(6).Text, False, False, "").ToString()
                arrDataObject.Remove("Info")
                arrDataObject.Add(txt, "Info")

            Case 7 ' fuel name
                Dim WinFuelSelect As New frmFuelSelect
                WinFuelSelect.Owner = Me
                WinFuelSelect.TopMost = True
                WinFuelSelect.BringToFront()

                WinFuelSelect.ShowDialog(arrDataObject.Item("FuelID"), True, "frmObjectParameters")
                WinFuelSelect.Dispose()
                If DataCollection IsNot Nothing Then
                    arrDataObject.Remove("FuelID")
                    arrDataObject.Add(DataCollection("F_ID"), "FuelID")
                    arrDataObject.Remove("FuelName")
                    arrDataObject.Add(DataCollection("F_NAME"), "FuelName")
                End If ' if collection
            Case 8 ' shape
                ' Toggles the shape between 0 and 1 and keeps strScreenType in step, so row 9
                ' edits D on the round page and X on the rectangle page.
                If arrDataObject.Item("Form") > 0 Then
                    'Zmiana na kanal prostokatny
                    arrDataObject.Remove("Form")
                    arrDataObject.Add(0, "Form")
                    strScreenType = "ChannelRectangle"
                Else
                    'Zmiana na kanal okrągly
                    arrDataObject.Remove("Form")
                    arrDataObject.Add(1, "Form")
                    strScreenType = "ChannelCircle"
                End If

            Case 9 ' x or d
                Dim txt As NumKbdResult
                If strScreenType = "ChannelCircle" Then
                    ' Numeric keypad limited to 0–5000 mm with format "####"; only the number of
                    ' the result is stored, into D for round channels and X for rectangles.
                    txt = frmKeybordNum.EditNumber(arrLabelValue(9).Text, 0, 5000, controlParameters(9).Text, "mm", "####", True, False, arrLang("frmObjParam_Info_9_R"))
                    arrDataObject.Remove("D")
                    arrDataObject.Add(txt.number, "D")
                Else
                    txt = frmKeybordNum.EditNumber(arrLabelValue(9).Text, 0, 5000, controlParameters(9).Text, "mm", "####", True, False, arrLang("frmObjParam_Info_9"))
                    arrDataObject.Remove("X")
                    arrDataObject.Add(txt.number, "X")
                End If
            Case 10 ' y
                Dim txt As NumKbdResult
                txt = frmKeybordNum.EditNumber(arrLabelValue(10).Text, 0, 5000, controlParameters(10).Text, "mm", "####", True, False, arrLang("frmObjParam_Info_10"))
                arrDataObject.Remove("Y")
                arrDataObject.Add(txt.number, "Y")
            Case 11 ' N Liczba Kratek
                ' Cycles the flue count 1→2→3→4→5→1, and any other value starts at 1. On a round
                ' channel FormReload turns 3 back into 1, so clicks there alternate between 1 and
                ' 2.
                Dim i As Integer = arrDataObject.Item("N")
                Select Case i
                    Case 1
                        i = 2
                    Case 2
                        i = 3
                    Case 3
                        i = 4
                    Case 4
                        i = 5
                    Case 5
                        i = 1
                    Case Else
                        i = 1
                End Select
                arrDataObject.Remove("N")
                arrDataObject.Add(i, "N")

            Case 12 ' R czy wysokość czy szerokość
                ' Toggles R between 0 and 1, which swaps the "a"/"b" display, the _h/_v pictures
                ' and which side is used as h in Lmin.
                If Val(arrDataObject.Item("R")) > 0 Then
                    arrDataObject.Remove("R")
                    arrDataObject.Add(0, "R")
                Else
                    arrDataObject.Remove("R")
                    arrDataObject.Add(1, "R")
                End If

            Case 13 ' O ODLEGŁOŚĆ KRATEK
                Dim txt As NumKbdResult
                ' The distance O is limited to 0–1000 mm; a positive value enables the Lmin
                ' calculation.
                txt = frmKeybordNum.EditNumber(arrLabelValue(13).Text, 0, 1000, controlParameters(13).Text, "mm", "####", True, False, arrLang("frmObjParam_033"))
                arrDataObject.Remove("O")
                arrDataObject.Add(txt.number, "O")


            ' Rows 14–16 and any other index have no editor; they show info text and skip the
            ' redraw.
            Case Else

                ClickLabel(sender, e)
                Exit Sub

        End Select

        FormReload()
    End Sub
    ''' <summary>
    ''' Opens the image picker and copies I_ID, I_NAME, I_PATCH and I_TYPE into the image keys.
    ''' DataCollection is cleared beforehand so only a result set during this dialog is applied, and
    ''' the name label is disabled while the dialog is open. The new file is loaded by the
    ''' FormReload that ClickValue runs afterwards.
    ''' </summary>
    Private Sub ImageLoad()
        Me.SuspendLayout()

        arrLabelValue(0).Enabled = False
        Dim WinImageSelect As New frmImageSelect()
        DataCollection = Nothing

        WinImageSelect.Owner = Me
        WinImageSelect.TopMost = True
        WinImageSelect.BringToFront()
        WinImageSelect.ShowDialog(Me.Name)
        WinImageSelect.Dispose()
        Me.Focus()

        If DataCollection IsNot Nothing Then
            arrDataObject.Remove("ImageID")
            arrDataObject.Add(DataCollection("I_ID"), "ImageID")
            arrDataObject.Remove("ImageName")
            arrDataObject.Add(DataCollection("I_NAME"), "ImageName")
            arrDataObject.Remove("ImagePath")
            arrDataObject.Add(DataCollection("I_PATCH"), "ImagePath")
            arrDataObject.Remove("ImageType")
            arrDataObject.Add(DataCollection("I_TYPE"), "ImageType")
        End If ' if collection
        arrLabelValue(0).Enabled = True
        Me.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Rebuilds both collections. It first adds every key with a default (empty text, 0, or 255 for
    ''' ImageType) so later Item and Remove calls find their key, then for an existing record
    ''' overwrites them from the object row and the linked address, image, fuel, person and company
    ''' rows. A missing row only writes a message to the info bar, which the next message replaces;
    ''' lookups then go on with the IDs present, 0 by default.
    ''' </summary>
    Private Sub LoadDataObject()
        arrDataObject.Clear()
        arrDataObjectStart.Clear()

        arrDataObject.Add("0", "Owner_ID")
        arrDataObject.Add("", "Name")
        arrDataObject.Add("", "X")
        arrDataObject.Add("", "Y")
        arrDataObject.Add("", "D")
        arrDataObject.Add("", "N")
        arrDataObject.Add("", "R")
        arrDataObject.Add("", "O")
        arrDataObject.Add(0, "Form")
        arrDataObject.Add("", "Info")
        arrDataObject.Add(0, "FuelID")
        arrDataObject.Add("", "FuelName")
        arrDataObject.Add(0, "PersonID")
        arrDataObject.Add("", "PersonName")
        arrDataObject.Add(0, "FirmID")
        arrDataObject.Add("", "FirmName")
        arrDataObject.Add(0, "AddressID")
        arrDataObject.Add("", "Country")
        arrDataObject.Add("", "Region")
        arrDataObject.Add("", "City")
        arrDataObject.Add("", "Postcode")
        arrDataObject.Add("", "Street")
        arrDataObject.Add("", "Mail")
        arrDataObject.Add("", "Phone")
        arrDataObject.Add("", "Fax")
        arrDataObject.Add("", "GPS_N")
        arrDataObject.Add("", "GPS_E")
        arrDataObject.Add(0, "ImageID")
        arrDataObject.Add("", "ImageName")
        arrDataObject.Add("", "ImagePath")
        arrDataObject.Add(255, "ImageType")

        'inicjacja zmiennych
        If LoadObjectID = 0 Then
            ' A new record always opens in edit mode, whatever ShowDialog was given.
            bolEdit = True
        End If

        If LoadObjectID > 0 Then
            Dim tmp As Collection
            ' The object row is found by O_ID; O_FUEL_NAME is stored under "FuelID", and the
            ' readable fuel name comes from the fuel table further down.
            tmp = clsDataBase.mGetRecord(clsDataBase.TableName.Object_tab, "*", "O_ID=" & LoadObjectID, "")

            If tmp IsNot Nothing Then
                arrDataObject.Remove("Owner_ID")
                arrDataObject.Add(tmp.Item("O_OWNER_ID"), "Owner_ID")
                arrDataObject.Remove("Name")
                arrDataObject.Add(tmp.Item("O_NAME"), "Name")
                arrDataObject.Remove("X")
                arrDataObject.Add(tmp.Item("O_X"), "X")
                arrDataObject.Remove("Y")
                arrDataObject.Add(tmp.Item("O_Y"), "Y")
                arrDataObject.Remove("D")
                arrDataObject.Add(tmp.Item("O_D"), "D")
                arrDataObject.Remove("N")
                arrDataObject.Add(tmp.Item("O_N"), "N")
                arrDataObject.Remove("R")
                arrDataObject.Add(tmp.Item("O_R"), "R")
                arrDataObject.Remove("O")
                arrDataObject.Add(tmp.Item("O_O"), "O")
                arrDataObject.Remove("Form")
                arrDataObject.Add(tmp.Item("O_FORM"), "Form")
                arrDataObject.Remove("Info")
                arrDataObject.Add(tmp.Item("O_INFO"), "Info")
                arrDataObject.Remove("FuelID")
                arrDataObject.Add(tmp.Item("O_FUEL_NAME"), "FuelID")
                arrDataObject.Remove("PersonID")
                arrDataObject.Add(tmp.Item("O_PERSON"), "PersonID")
                arrDataObject.Remove("FirmID")
                arrDataObject.Add(tmp.Item("O_FIRM"), "FirmID")
                arrDataObject.Remove("AddressID")
                arrDataObject.Add(tmp.Item("O_ADDRESS"), "AddressID")
                arrDataObject.Remove("ImageID")
                arrDataObject.Add(tmp.Item("O_IMAGE"), "ImageID")
            Else
                'error nie ma rekordu z listy
                lblInfo.Text = textPart(arrLang("frmObjParam_026"), lblInfo.Font, 322)
            End If

            'szukanie danych adresu
            tmp = clsDataBase.mGetRecord(clsDataBase.TableName.Address, "*", "A_ID=" & arrDataObject.Item("AddressID"), "")

            If tmp IsNot Nothing Then
                arrDataObject.Remove("Country")
                arrDataObject.Add(tmp.Item("A_COUNTRY"), "Country")
                arrDataObject.Remove("Region")
                arrDataObject.Add(tmp.Item("A_REGION"), "Region")
                arrDataObject.Remove("City")
                arrDataObject.Add(tmp.Item("A_CITY"), "City")
                arrDataObject.Remove("Postcode")
                arrDataObject.Add(tmp.Item("A_POSTCODE"), "Postcode")
                arrDataObject.Remove("Street")
                arrDataObject.Add(tmp.Item("A_STREET"), "Street")
                arrDataObject.Remove("GPS_N")
                arrDataObject.Add(tmp.Item("A_COORDINATES_N"), "GPS_N")
                arrDataObject.Remove("GPS_E")
                arrDataObject.Add(tmp.Item("A_COORDINATES_E"), "GPS_E")
                arrDataObject.Remove("Mail")
                arrDataObject.Add(tmp.Item("A_EMAIL"), "Mail")
                arrDataObject.Remove("Phone")
                arrDataObject.Add(tmp.Item("A_PHONE"), "Phone")
                arrDataObject.Remove("Fax")
                arrDataObject.Add(tmp.Item("A_FAX"), "Fax")
            Else
                'error nie ma rekordu z listy
                lblInfo.Text = textPart(arrLang("frmObjParam_027"), lblInfo.Font, 322)
            End If


            'pobieranie plików
            tmp = clsDataBase.mGetRecord(clsDataBase.TableName.IndexFile, "*", "I_ID=" & arrDataObject.Item("ImageID"), "")
            If tmp IsNot Nothing Then
                ' rekord pobrany
                arrDataObject.Remove("ImageName")
                arrDataObject.Add(tmp.Item("I_NAME"), "ImageName")
                arrDataObject.Remove("ImagePath")
                arrDataObject.Add(tmp.Item("I_PATCH"), "ImagePath")
                arrDataObject.Remove("ImageType")
                arrDataObject.Add(tmp.Item("I_TYPE"), "ImageType")

                ' If the image file is no longer on disk, all four image keys go back to their
                ' defaults, so FormReload shows the placeholder and a later save writes ImageID 0.
                If (System.IO.File.Exists(arrDataObject.Item("ImagePath").ToString) = False) Then
                    'wyszukany plik nie istnieje
                    lblInfo.Text = textPart(arrLang("frmObjParam_036"), lblInfo.Font, 322)
                    arrDataObject.Remove("ImageID")
                    arrDataObject.Add(0, "ImageID")
                    arrDataObject.Remove("ImageName")
                    arrDataObject.Add("", "ImageName")
                    arrDataObject.Remove("ImagePath")
                    arrDataObject.Add("", "ImagePath")
                    arrDataObject.Remove("ImageType")
                    arrDataObject.Add(255, "ImageType")
                End If

            End If

            'szukanie danych Paliwa
            tmp = clsDataBase.mGetRecord(clsDataBase.TableName.Fuel, "*", "F_ID=" & arrDataObject.Item("FuelID"), "")
            If tmp IsNot Nothing Then
                'rekord istnieje ustawiamy nazwę paliwa
                arrDataObject.Remove("FuelName")
                arrDataObject.Add(tmp.Item("F_NAME"), "FuelName")
            Else
                'error nie ma rekordu z listy
                lblInfo.Text = textPart(arrLang("frmObjParam_028"), lblInfo.Font, 322)
            End If

            'szukanie danych użytkownika
            tmp = clsDataBase.mGetRecord(clsDataBase.TableName.Person, "*", "P_ID=" & arrDataObject.Item("PersonID"), "")
            If tmp IsNot Nothing Then
                'rekord istnieje ustawiamy nazwę osoby
                arrDataObject.Remove("PersonName")
                arrDataObject.Add(tmp.Item("P_FIRST_NAME") & " " & tmp.Item("P_LAST_NAME"), "PersonName")
            Else
                'error nie ma rekordu z listy
                lblInfo.Text = textPart(arrLang("frmObjParam_029"), lblInfo.Font, 322)
            End If

            'szukanie danych firmy
            tmp = clsDataBase.mGetRecord(clsDataBase.TableName.Company, "*", "C_ID=" & arrDataObject.Item("FirmID"), "")
            If tmp IsNot Nothing Then
                'rekord istnieje ustawiamy nazwę firmy
                arrDataObject.Remove("FirmName")
                arrDataObject.Add(tmp.Item("C_NAME"), "FirmName")
            Else
                'error nie ma rekordu z listy
                lblInfo.Text = textPart(arrLang("frmObjParam_030"), lblInfo.Font, 322)
            End If
        End If

        'Zapis danych początkowych do kolekcji 
        arrDataObjectStart.Add(arrDataObject.Item("Owner_ID"), "Owner_ID")
        ' The snapshot is taken after all lookups and resets, so the loaded state, not the
        ' defaults, is the baseline for change marking.
        arrDataObjectStart.Add(arrDataObject.Item("Name"), "Name")
        arrDataObjectStart.Add(arrDataObject.Item("X"), "X")
        arrDataObjectStart.Add(arrDataObject.Item("Y"), "Y")
        arrDataObjectStart.Add(arrDataObject.Item("D"), "D")
        arrDataObjectStart.Add(arrDataObject.Item("N"), "N")
        arrDataObjectStart.Add(arrDataObject.Item("R"), "R")
        arrDataObjectStart.Add(arrDataObject.Item("O"), "O")
        arrDataObjectStart.Add(arrDataObject.Item("Form"), "Form")
        arrDataObjectStart.Add(arrDataObject.Item("Info"), "Info")
        arrDataObjectStart.Add(arrDataObject.Item("FuelID"), "FuelID")
        arrDataObjectStart.Add(arrDataObject.Item("FuelName"), "FuelName")
        arrDataObjectStart.Add(arrDataObject.Item("PersonID"), "PersonID")
        arrDataObjectStart.Add(arrDataObject.Item("PersonName"), "PersonName")
        arrDataObjectStart.Add(arrDataObject.Item("FirmID"), "FirmID")
        arrDataObjectStart.Add(arrDataObject.Item("FirmName"), "FirmName")
        arrDataObjectStart.Add(arrDataObject.Item("AddressID"), "AddressID")
        arrDataObjectStart.Add(arrDataObject.Item("Country"), "Country")
        arrDataObjectStart.Add(arrDataObject.Item("Region"), "Region")
        arrDataObjectStart.Add(arrDataObject.Item("City"), "City")
        arrDataObjectStart.Add(arrDataObject.Item("Postcode"), "Postcode")
        arrDataObjectStart.Add(arrDataObject.Item("Street"), "Street")
        arrDataObjectStart.Add(arrDataObject.Item("Mail"), "Mail")
        arrDataObjectStart.Add(arrDataObject.Item("Phone"), "Phone")
        arrDataObjectStart.Add(arrDataObject.Item("Fax"), "Fax")
        arrDataObjectStart.Add(arrDataObject.Item("GPS_N"), "GPS_N")
        arrDataObjectStart.Add(arrDataObject.Item("GPS_E"), "GPS_E")
        arrDataObjectStart.Add(arrDataObject.Item("ImageID"), "ImageID")
        arrDataObjectStart.Add(arrDataObject.Item("ImageName"), "ImageName")
        arrDataObjectStart.Add(arrDataObject.Item("ImagePath"), "ImagePath")
        arrDataObjectStart.Add(arrDataObject.Item("ImageType"), "ImageType")

        Me.ResumeLayout(False)
    End Sub

    ''' <summary>
    ''' Close button handler. With unsaved changes it asks yes/no/cancel: Yes validates and saves
    ''' and closes only if both succeed, No closes without saving, Cancel keeps the form open.
    ''' Validation or save failures also leave it open by jumping to a label that only exits.
    ''' </summary>
    Public Sub FormClose(sender As Object, e As EventArgs)

        'sprawdzenie czy wprowadzono zmiany w parametrach
        If bolChange Then
            'pokaz zapytanie
            Dim decision As New mDecisionWindow(cDecisionWindow.YES_NO_CANCEL, cDecisionIco.EXCLAMATION, arrLang("frmObjParam_012"), arrLang("frmUserPar_025"), False, clsLabel2.TextAlignType.MiddleCenter, Nothing, Nothing)
            decision.ShowDialog()
            decision.Dispose()

            ' The answer of the decision window is read from GlobalVariables.YesNoCancel after the
            ' window has closed.
            Select Case GlobalVariables.YesNoCancel
                Case Constans.Answer.YES
                    ' zapisanie zmian
                    If RevisionData() Then
                        If SaveDataObject() Then
                        Else
                            decision = New mDecisionWindow(cDecisionWindow.MESSAGE_BOX, cDecisionIco.EXCLAMATION, arrLang("frmObjParam_012"), arrLang("txtSave_err"), False, clsLabel2.TextAlignType.MiddleCenter, Nothing, Nothing)
                            decision.ShowDialog()
                            decision.Dispose()
                            GoTo ERREOR_EXIT
                        End If
                    Else
                        GoTo ERREOR_EXIT_FORMCLOSING
                    End If
                Case Constans.Answer.NO
                Case Constans.Answer.CANCEL
                    Exit Sub
            End Select
        End If

        ' The shared status bar is cleared before closing so this form's title does not stay on
        ' it.
        GlobalVariables.StatusBar.Text = ""
        Me.Close()

ERREOR_EXIT_FORMCLOSING:
        Exit Sub

ERREOR_EXIT:
        Exit Sub
    End Sub

    ''' <summary>
    ''' Loading must come before drawing, since FormReload reads keys that LoadDataObject creates.
    ''' </summary>
    Public Sub FormShow()
        LoadDataObject()
        FormReload()
    End Sub

    ''' <summary>
    ''' Entry point for callers: set LoadObjectID first, then call this with the wanted edit mode.
    ''' It sets the title, loads and draws the data, hides the quick-menu icon and shows the form
    ''' modally; for a new record LoadDataObject turns edit mode on regardless of bolEditUser.
    ''' </summary>
    Overloads Sub ShowDialog(Optional ByVal bolEditUser As Boolean = False)
        ' Settings form varaibles
        bolEdit = bolEditUser
        strFormTitle = arrLang("frmObjParam_012")

        GlobalVariables.StatusBar.Text = strFormTitle

        FormShow()

        GlobalVariables.StatusBar.HideQuickMenuIco()
        Me.TopMost = True

        ' Show form
        MyBase.ShowDialog()
    End Sub

    ''' <summary>
    ''' Snapshot button handler; frmMain_KeyDown calls the same helper with "pendrive" for the Print
    ''' Screen key.
    ''' </summary>
    Private Sub SnapShotMe(ByVal sender As System.Object, ByVal e As System.EventArgs)
        modMain.SnapShot("device", Nothing)
    End Sub

    ''' <summary>
    ''' Creates all controls in code: the bottom bar of 50×50 buttons at y=380 with the info label,
    ''' the 17 row/value label pairs, the picture box inside row 5 and the switch button. Rows are
    ''' created hidden and stacked 43 px apart, then rows 3 and 5–16 get their own place and size;
    ''' object and channel rows overlap on screen and are told apart only by visibility.
    ''' </summary>
    Private Sub CreateForm()
        Me.SuspendLayout()

        ' Replaces the Arial font set in the field declaration before any label uses it.
        Font1 = FontFromLogFont(GlobalVariables.Font_24px_normal)

        Dim btnClosed As New mGraphicButton
        btnClosed.Name = "btnClose"
        btnClosed.Text = ""
        btnClosed.Location = New Point(0, 380)
        btnClosed.Size = New System.Drawing.Size(50, 50)
        btnClosed.PlacementType = PlacementType.ONLY_ICO
        btnClosed.IcoFilePath = "btn_46x46_cancel"
        Me.Controls.Add(btnClosed)
        AddHandler btnClosed.Click, AddressOf FormClose

        btnSave = New mGraphicButton
        btnSave.Name = "btnSave"
        btnSave.Text = ""
        btnSave.Location = New Point(50, 380)
        btnSave.Size = New System.Drawing.Size(50, 50)
        btnSave.PlacementType = PlacementType.ONLY_ICO
        btnSave.IcoFilePath = "btn_Save"
        btnSave.GreyedIcoFilePath = "ico_46x46_save_OFF"
        btnSave.Enabled = False
        Me.Controls.Add(btnSave)
        AddHandler btnSave.Click, AddressOf SaveData

        ' The two scroll buttons are created disabled and get no click handler.
        Dim btnDown As New mGraphicButton
        btnDown.Name = "btnScrollUp"
        btnDown.Text = ""
        btnDown.Location = New Point(590, 380)
        btnDown.Size = New System.Drawing.Size(50, 50)
        btnDown.PlacementType = PlacementType.ONLY_ICO
        btnDown.IcoFilePath = "ico_46x46_up"
        btnDown.GreyedIcoFilePath = "ico_46x46_up_OFF"
        btnDown.Enabled = False
        Me.Controls.Add(btnDown)

        Dim btnUp As New mGraphicButton
        btnUp.Name = "btnScrollDown"
        btnUp.Text = ""
        btnUp.Location = New Point(540, 380)
        btnUp.Size = New System.Drawing.Size(50, 50)
        btnUp.PlacementType = PlacementType.ONLY_ICO
        btnUp.IcoFilePath = "ico_46x46_down"
        btnUp.GreyedIcoFilePath = "ico_46x46_down_OFF"
        btnUp.Enabled = False
        Me.Controls.Add(btnUp)

        'Snap SHot button
        Dim btnSHot As New mGraphicButton
        btnSHot.Name = "btnSnapShot"
        btnSHot.Text = ""
        btnSHot.Location = New Point(490, 380)
        btnSHot.Size = New System.Drawing.Size(50, 50)
        btnSHot.PlacementType = PlacementType.ONLY_ICO
        btnSHot.IcoFilePath = "ico_46x46_snapshot"
        Me.Controls.Add(btnSHot)
        AddHandler btnSHot.Click, AddressOf SnapShotMe

        Dim btnHelp As New mGraphicButton
        btnHelp.Name = "btnHelpShow"
        btnHelp.Text = ""
        btnHelp.Location = New Point(440, 380)
        btnHelp.Size = New System.Drawing.Size(50, 50)
        btnHelp.PlacementType = PlacementType.ONLY_ICO
        btnHelp.IcoFilePath = "ico_46x46_help"
        AddHandler btnHelp.Click, AddressOf ShowScreenHelp
        Me.Controls.Add(btnHelp)

        ' lblInfo spans the whole bottom bar; TextMarginLeft 55 keeps its text clear of the close
        ' button at the left edge.
        lblInfo = New clsLabel2
        lblInfo.Name = "lblInfo"
        lblInfo.Text = ""
        lblInfo.Font = FontFromLogFont(GlobalVariables.Font_12px_bold)
        lblInfo.TextAlign = clsLabel2.TextAlignType.TopLeft
        lblInfo.TextMarginLeft = 55
        lblInfo.TextMarginTop = 3
        lblInfo.Size = New System.Drawing.Size(640, 50)
        lblInfo.Location = New Point(0, 380)
        lblInfo.BackgroundImg = clsResources.getBitmap("bg_naviBar_1_5")
        lblInfo.BringToFront()
        Me.Controls.Add(lblInfo)

        For i As Integer = 0 To 16 Step 1
            controlParameters(i) = New clsLabel2()
            ' The number after the space in each Name is what ClickLabel and ClickValue parse, so
            ' that format must be kept.
            controlParameters(i).Name = "controlParameters " & i
            controlParameters(i).Text = "parametr " & i
            controlParameters(i).TextMarginLeft = 3
            controlParameters(i).TextAlign = clsLabel2.TextAlignType.MiddleLeft
            controlParameters(i).BackColor = clrParametryTlo
            controlParameters(i).Font = Font1
            controlParameters(i).Size = New System.Drawing.Size(457, 38)
            ' Default stacking puts row i at y=5+43·i, so rows 0–3 sit at 5, 48, 91 and 134 at
            ' x=178.
            controlParameters(i).Location = New System.Drawing.Point(178, 5 + (43 * i))
            controlParameters(i).BackgroundImg = clsResources.getBitmap("field_457x38")
            controlParameters(i).BeepON = True

            'wartość parametru 
            arrLabelValue(i) = New clsLabel2()
            arrLabelValue(i).Name = "arrLabelValue " & i
            arrLabelValue(i).Text = "wartosc " & i
            arrLabelValue(i).TextMarginLeft = 3
            arrLabelValue(i).Size = New System.Drawing.Size(303, 27)
            arrLabelValue(i).Location = New System.Drawing.Point(148, 5)
            arrLabelValue(i).BackColor = Color.Yellow
            arrLabelValue(i).Font = Font1
            arrLabelValue(i).BeepON = True


            controlParameters(i).Controls.Add(arrLabelValue(i))
            Me.Controls.Add(controlParameters(i))

            AddHandler controlParameters(i).MouseUp, AddressOf ClickLabel
            AddHandler arrLabelValue(i).MouseUp, AddressOf ClickValue
            controlParameters(i).Visible = False

        Next i
        'skorygowanie parametrów
        controlParameters(3).Size = New System.Drawing.Size(457, 68)
        ' Row 3 is 68 px tall so the two-line address fits; the hidden row 4 lies underneath it.
        controlParameters(3).TextAlign = clsLabel2.TextAlignType.TopLeft
        controlParameters(3).BackgroundImg = clsResources.getBitmap("field_457x68")
        arrLabelValue(3).Size = New System.Drawing.Size(302, 56)
        arrLabelValue(3).Location = New System.Drawing.Point(148, 6)
        arrLabelValue(3).TextAlign = clsLabel2.TextAlignType.TopLeft


        'ObrazOb
        controlParameters(5).Size = New System.Drawing.Size(167, 185)
        controlParameters(5).Location = New System.Drawing.Point(5, 5)
        controlParameters(5).BackgroundImg = clsResources.getBitmap("field_167x185_image")

        ' The value label of row 5 is shrunk to nothing and renamed to index 55, so ClickValue
        ' treats it as a row without an editor; the picture box below takes the name with index 5
        ' and receives the image clicks instead.
        arrLabelValue(5).Size = New System.Drawing.Size(0, 0)
        arrLabelValue(5).Location = New System.Drawing.Point(0, 0)
        arrLabelValue(5).Name = "arrLabelValue " & 5 * 11
        arrLabelValue(5).Visible = False


        scrPicture = New PictureBox
        scrPicture.Name = "arrLabelValue " & 5
        scrPicture.Size = New Size(157, 180)
        scrPicture.Location = New Point(5, 2)
        scrPicture.Image = clsResources.getBitmap("no_image")

        ' StretchImage fills the box, and FormReload resizes and centres the box itself for each
        ' image.
        scrPicture.SizeMode = PictureBoxSizeMode.StretchImage
        controlParameters(5).Controls.Add(scrPicture)
        AddHandler scrPicture.MouseDown, AddressOf ClickBeep
        AddHandler scrPicture.MouseUp, AddressOf ClickValue


        controlParameters(6).Size = New System.Drawing.Size(167, 164)
        controlParameters(6).Location = New System.Drawing.Point(5, 200)
        controlParameters(6).BackgroundImg = clsResources.getBitmap("field_167x164_comment")
        controlParameters(6).TextAlign = clsLabel2.TextAlignType.TopCenter
        arrLabelValue(6).Size = New System.Drawing.Size(155, 126)
        arrLabelValue(6).Location = New System.Drawing.Point(5, 33)
        arrLabelValue(6).TextAlign = clsLabel2.TextAlignType.TopLeft


        ' Channel rows reuse the screen area of the object rows; only one set is visible at a
        ' time.
        controlParameters(7).Location = New Point(5, 5)
        controlParameters(7).Size = New System.Drawing.Size(630, 38)
        controlParameters(7).BackgroundImg = clsResources.getBitmap("field_630x38")
        controlParameters(7).TextAlign = clsLabel2.TextAlignType.MiddleLeft
        arrLabelValue(7).Size = New System.Drawing.Size(417, 28)
        arrLabelValue(7).Location = New System.Drawing.Point(206, 5)
        arrLabelValue(7).TextAlign = clsLabel2.TextAlignType.MiddleCenter


        controlParameters(8).Location = New Point(5, 48)
        controlParameters(8).Size = New System.Drawing.Size(346, 327)
        controlParameters(8).TextAlign = clsLabel2.TextAlignType.TopCenter
        controlParameters(8).BackgroundImg = clsResources.getBitmap("field_346x327_shape")
        arrLabelValue(8).Location = New Point(10, 69)
        arrLabelValue(8).Size = New System.Drawing.Size(325, 234)
        arrLabelValue(8).BackgroundImg = clsResources.getBitmap("frm_Komin1_h1")


        controlParameters(9).Location = New Point(354, 48)
        controlParameters(9).Size = New System.Drawing.Size(140, 38)
        controlParameters(9).BackgroundImg = clsResources.getBitmap("field_140x38")
        arrLabelValue(9).Location = New Point(38, 6)
        arrLabelValue(9).Size = New System.Drawing.Size(96, 27)

        controlParameters(10).Location = New Point(495, 48)
        controlParameters(10).Size = New System.Drawing.Size(140, 38)
        controlParameters(10).BackgroundImg = clsResources.getBitmap("field_140x38")
        arrLabelValue(10).Location = New Point(38, 6)
        arrLabelValue(10).Size = New System.Drawing.Size(96, 27)

        controlParameters(11).Location = New Point(354, 90)
        controlParameters(11).Size = New System.Drawing.Size(140, 38)
        controlParameters(11).BackgroundImg = clsResources.getBitmap("field_140x38")
        arrLabelValue(11).Location = New Point(38, 6)
        arrLabelValue(11).Size = New System.Drawing.Size(96, 27)

        controlParameters(12).Location = New Point(495, 90)
        controlParameters(12).Size = New System.Drawing.Size(140, 38)
        controlParameters(12).BackgroundImg = clsResources.getBitmap("field_140x38")
        arrLabelValue(12).Location = New Point(38, 6)
        arrLabelValue(12).Size = New System.Drawing.Size(96, 27)

        controlParameters(13).Location = New Point(354, 132)
        controlParameters(13).Size = New System.Drawing.Size(140, 38)
        controlParameters(13).BackgroundImg = clsResources.getBitmap("field_140x38")
        arrLabelValue(13).Location = New Point(38, 6)
        arrLabelValue(13).Size = New System.Drawing.Size(96, 27)

        controlParameters(14).Location = New Point(354, 176)
        controlParameters(14).Size = New System.Drawing.Size(279, 38)
        controlParameters(14).BackgroundImg = clsResources.getBitmap("field_279x38")
        arrLabelValue(14).Location = New Point(140, 6)
        arrLabelValue(14).Size = New System.Drawing.Size(132, 27)

        controlParameters(15).Location = New Point(354, 219)
        controlParameters(15).Size = New System.Drawing.Size(279, 38)
        controlParameters(15).BackgroundImg = clsResources.getBitmap("field_279x38")
        arrLabelValue(15).Location = New Point(140, 6)
        arrLabelValue(15).Size = New System.Drawing.Size(132, 27)

        controlParameters(16).Location = New Point(354, 262)
        controlParameters(16).Size = New System.Drawing.Size(279, 38)
        controlParameters(16).BackgroundImg = clsResources.getBitmap("field_279x38_2")
        arrLabelValue(16).Location = New Point(6, 6)
        arrLabelValue(16).Size = New System.Drawing.Size(266, 27)

        ' Numeric and computed values in rows 9–15 are right-aligned.
        For i As Integer = 9 To 15
            arrLabelValue(i).TextAlign = clsLabel2.TextAlignType.MiddleRight
        Next i

        'switch screen
        btnSwitch = New clsButton
        btnSwitch.Location = New Point(354, 335)
        btnSwitch.Size = New Drawing.Size(279, 38)
        btnSwitch.Text = "Parameters"
        btnSwitch.Font = FontFromLogFont(GlobalVariables.Font_28px_normal)
        btnSwitch.IMG_Normal = clsResources.getBitmap("field_311x38_switch_Down")
        btnSwitch.IMG_Normal_over = clsResources.getBitmap("field_311x38_switch_press")
        AddHandler btnSwitch.Click, AddressOf ScreenSwitch
        Me.Controls.Add(btnSwitch)

    End Sub


    ''' <summary>
    ''' KeyPreview, set in the constructor, routes the Print Screen key here before any child
    ''' control sees it.
    ''' </summary>
    Private Sub frmMain_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        Select Case e.KeyCode
            Case Keys.Snapshot
                modMain.SnapShot("pendrive", Nothing)
        End Select

    End Sub


End Class
