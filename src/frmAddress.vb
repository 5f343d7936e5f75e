''' <summary>
''' Shows one address record as caption strips with value labels, and lets the user edit the values
''' when the form is opened in edit mode. The caller fills colDataAddress and colDataAddressStart,
''' then calls ShowDialog. ShowDialog stores the calling form's name and the edit flag, maps label
''' indexes to field keys in FormShow and draws the values in FormReload. Clicking a value label
''' opens the text or numeric keyboard and writes the result back under the same key. It then calls
''' FormReload again, where CheckParameterChange paints every field that differs from its starting
''' value red. Closing hands colDataAddress to the owner form chosen by the stored caller name.
''' </summary>
Public Class frmAddress
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Working copy of the address, keyed by the database field names in arrDataName. Every edit is
    ''' written here, and FormClose passes this collection to the owner.
    ''' </summary>
    Public colDataAddress As New Collection
    ''' <summary>
    ''' Values at opening, read only by CheckParameterChange. It must hold the same nine keys as
    ''' colDataAddress, or the Item lookups there throw.
    ''' </summary>
    Public colDataAddressStart As New Collection

    ''' <summary>
    ''' Name of the calling form, set in ShowDialog and matched in FormClose to pick which owner
    ''' type receives the data.
    ''' </summary>
    Dim strFormLoad As String

    ''' <summary>
    ''' When False, clicking a value only shows help text. When True, the click opens a keyboard and
    ''' the value labels get the lighter edit background.
    ''' </summary>
    Dim bolEdit As Boolean = False
    Dim strFormTitle As String

    'zmienne do pola zmian
    Dim bolChange As Boolean
    ''' <summary>
    ''' Maps each arrLabelParameters index to its collection key. Indexes 7 and 8 hold placeholder
    ''' keys because those labels are the fixed N and E tags, not data.
    ''' </summary>
    Dim arrDataName(10) As String 'nazwy pól w bazie
    'End zmienne do pola zmian

    Private lblInfo As clsLabel2

    ''' <summary>
    ''' Caption strips: rows 0 to 6 for the text fields, and row 7 behind the GPS row.
    ''' </summary>
    Dim arrLabelCaption(7) As mStretchPictbox
    ''' <summary>
    ''' Value labels 0 to 6 hold the text fields, 7 and 8 the N and E tags, and 9 and 10 the two
    ''' coordinates. The click handlers recover the index from the control name.
    ''' </summary>
    Dim arrLabelParameters(10) As clsLabel2

    Private Font1 As System.Drawing.Font
    Private Font4 As System.Drawing.Font
    ''' <summary>
    ''' Backgrounds: dark grey for the N/E tags, plain grey for values in view mode, and lighter
    ''' grey in edit mode (chosen in FormReload).
    ''' </summary>
    Private clrGpsTlo As Color = Color.FromArgb(116, 116, 116)
    Private clrParametryTlo As Color = Color.FromArgb(176, 181, 181)
    Private clrParametryTloEdit As Color = Color.FromArgb(214, 220, 221)

    Public frmAddress_belka1 As String = "frmAddress_1"
    Public frmAddress_belka2 As String = "frmAddress_2"

    Public Sub New()
        InitializeComponent()

        Me.SuspendLayout()
        Me.Size = New Size(640, 430)
        Me.Location = New Point(0, 50)
        Me.BackColor = Color.FromArgb(113, 147, 174)
        ' KeyPreview lets frmMain_KeyDown receive the Snapshot key before child controls do.
        Me.KeyPreview = True

        CreateForm()
    End Sub

    ''' <summary>
    ''' Redraws captions and values from the language table and colDataAddress, then recolours
    ''' changed fields. It runs at open and after every edit, so it may only be called after
    ''' FormShow has filled arrDataName.
    ''' </summary>
    Public Sub FormReload()
        Me.SuspendLayout()

        arrLabelCaption(0).MainText = arrLang.Item("frmAddress_001")
        ' Captions 1, 3 and 5 get a leading asterisk.
        arrLabelCaption(1).MainText = "*" & arrLang.Item("frmAddress_002")
        arrLabelCaption(2).MainText = arrLang.Item("frmAddress_003")
        arrLabelCaption(3).MainText = "*" & arrLang.Item("frmAddress_004")
        arrLabelCaption(4).MainText = arrLang.Item("frmAddress_005")
        arrLabelCaption(5).MainText = "*" & arrLang.Item("frmAddress_006")
        arrLabelCaption(6).MainText = arrLang.Item("frmAddress_007")
        arrLabelCaption(7).MainText = arrLang.Item("frmAddress_008")

        'dla gps w pionie
        arrLabelParameters(7).Text = "N"
        arrLabelParameters(8).Text = "E"
        'End dla gps w pionie

        Dim i As Integer
        For i = 0 To 10
            ' Skips the N and E tags so their fixed text is kept. For other indexes, a missing key
            ' or a DBNull value leaves the label empty. The background and black text are applied
            ' only when the key exists, and CheckParameterChange may then turn the text red.
            If i = 7 Or i = 8 Then
            Else
                arrLabelParameters(i).Text = ""
                If (colDataAddress.Contains(arrDataName(i))) Then
                    If Not (colDataAddress.Item(arrDataName(i)) Is System.DBNull.Value) Then
                        arrLabelParameters(i).Text = colDataAddress.Item(arrDataName(i))
                    End If
                    arrLabelParameters(i).BackColor = CType(IIf(bolEdit, clrParametryTloEdit, clrParametryTlo), Color)
                    arrLabelParameters(i).ForeColor = Color.Black
                End If
            End If
        Next

        ' Resets the bottom bar to the general hint, replacing any field help shown by an earlier
        ' click.
        lblInfo.Text = modMain.textPart(arrLang.Item("frmUserPar_013"), lblInfo.Font, 382)

        'sprawdzenie zmian w polach
        CheckParameterChange()
        'End sprawdzenie zmian w polach

        If StatusBar.Text <> strFormTitle Then
            ' ClickValue puts the edited field's caption in the status bar; this restores the form
            ' title afterwards.
            StatusBar.Text = strFormTitle
        End If

        ' Brings the form back to the front after the keyboard dialogs opened from ClickValue.
        Me.TopMost = True
        Me.BringToFront()

        Me.ResumeLayout()
    End Sub

    Private Sub ClickBeep(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        BeepShort()
    End Sub

    ''' <summary>
    ''' Picks the help text from the last two characters of the sender's name. "arrLabelCaption 3"
    ''' gives " 3", Val turns it into 3, and the key becomes "frmAddress_Info_3";
    ''' "arrLabelParameters 10" gives 10. The N and E tags therefore show frmAddress_Info_7 and
    ''' frmAddress_Info_8.
    ''' </summary>
    Private Sub ClickLabel(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim ctrlName As String = CType(sender, Control).Name
        Dim strInfoLang As String = "frmAddress_Info_" & Val(Microsoft.VisualBasic.Right(ctrlName, 2)).ToString

        lblInfo.Text = modMain.textPart(arrLang.Item(strInfoLang), lblInfo.Font, 382)
    End Sub

    Private Sub ClickValue(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim ctrlName As String = CType(sender, Control).Name

        ' Outside edit mode a value click behaves like a caption click and only shows help.
        If Not bolEdit Then
            ClickLabel(sender, e)
            Exit Sub
        End If

        ' Uses the same name parsing as ClickLabel: 0 to 6 are text fields, and 9 and 10 are the
        ' coordinates. Indexes 7 and 8 never arrive here because those tags are wired to
        ' ClickLabel.
        Dim strDataBaseKey As Integer = Val(Microsoft.VisualBasic.Right(ctrlName, 2))
        Dim retEN As NumKbdResult

        ' For a coordinate, the status bar shows the GPS caption plus its tag. Index 9 reads label
        ' 7 ("N"), and index 10 reads label 8 ("E").
        If strDataBaseKey > 8 Then
            ' edit numeric keyboard
            StatusBar.Text = arrLabelCaption(7).MainText & ": " & arrLabelParameters(strDataBaseKey - 2).Text
            Dim strNowaWartosc As String
            ' The keyboard gets the current text as it is. Empty text is passed as empty.
            If arrLabelParameters(strDataBaseKey).Text.Length > 0 Then
                strNowaWartosc = arrLabelParameters(strDataBaseKey).Text
            Else
                strNowaWartosc = ""
            End If
            ' The allowed range is 0 to 90 for N (index 9) and 0 to 180 for E (index 10). IIf
            ' returns Object, which is passed as the maximum.
            retEN = frmKeybordNum.EditNumber(strNowaWartosc, 0, (IIf(strDataBaseKey = 9, 90, 180)), arrLabelCaption(7).MainText, "", "", True, False, arrLang.Item("frmAddress_Info_7"))

            ' Collection items cannot be replaced in place, so the key is removed and added again
            ' with the number as a string. Remove needs the key to exist already. A cancelled
            ' keyboard leaves the stored value untouched.
            If Not retEN.canceled Then
                colDataAddress.Remove(arrDataName(strDataBaseKey))
                colDataAddress.Add(retEN.number & "", arrDataName(strDataBaseKey))
            End If
            ' edit numeric keyboard
        Else
            StatusBar.Text = arrLabelCaption(strDataBaseKey).MainText
            Dim ret As String
            ' There is no cancel check for the text keyboard: whatever it returns replaces the
            ' stored value.
            ret = frmKeybord.editString(arrLabelParameters(strDataBaseKey).Text, False, True, "").ToString
            colDataAddress.Remove(arrDataName(strDataBaseKey))
            colDataAddress.Add(ret, arrDataName(strDataBaseKey))
        End If
        ' Redraws so the new text shows and CheckParameterChange marks the field red if it now
        ' differs from its start value.
        FormReload()
    End Sub

    ''' <summary>
    ''' Compares each of the nine data fields as strings against colDataAddressStart, paints
    ''' differing labels red and sets bolChange if any differ. DBNull.Value.ToString is an empty
    ''' string, so a field that starts as DBNull and is edited to "" counts as unchanged. Both
    ''' collections must hold every key, or Item throws.
    ''' </summary>
    Private Sub CheckParameterChange()
        bolChange = False
        If colDataAddressStart.Item("A_REGION").ToString <> colDataAddress.Item("A_REGION").ToString Then
            arrLabelParameters(0).ForeColor = Color.Red
            bolChange = True
        Else
            arrLabelParameters(0).ForeColor = Color.Black
        End If
        If colDataAddressStart.Item("A_CITY").ToString <> colDataAddress.Item("A_CITY").ToString Then
            arrLabelParameters(1).ForeColor = Color.Red
            bolChange = True
        Else
            arrLabelParameters(1).ForeColor = Color.Black
        End If
        If colDataAddressStart.Item("A_POSTCODE").ToString <> colDataAddress.Item("A_POSTCODE").ToString Then
            arrLabelParameters(2).ForeColor = Color.Red
            bolChange = True
        Else
            arrLabelParameters(2).ForeColor = Color.Black
        End If
        If colDataAddressStart.Item("A_STREET").ToString <> colDataAddress.Item("A_STREET").ToString Then
            arrLabelParameters(3).ForeColor = Color.Red
            bolChange = True
        Else
            arrLabelParameters(3).ForeColor = Color.Black
        End If
        If colDataAddressStart.Item("A_EMAIL").ToString <> colDataAddress.Item("A_EMAIL").ToString Then
            arrLabelParameters(4).ForeColor = Color.Red
            bolChange = True
        Else
            arrLabelParameters(4).ForeColor = Color.Black
        End If
        If colDataAddressStart.Item("A_PHONE").ToString <> colDataAddress.Item("A_PHONE").ToString Then
            arrLabelParameters(5).ForeColor = Color.Red
            bolChange = True
        Else
            arrLabelParameters(5).ForeColor = Color.Black
        End If
        If colDataAddressStart.Item("A_FAX").ToString <> colDataAddress.Item("A_FAX").ToString Then
            arrLabelParameters(6).ForeColor = Color.Red
            bolChange = True
        Else
            arrLabelParameters(6).ForeColor = Color.Black
        End If
        If colDataAddressStart.Item("A_COORDINATES_N").ToString <> colDataAddress.Item("A_COORDINATES_N").ToString Then
            arrLabelParameters(9).ForeColor = Color.Red
            bolChange = True
        Else
            arrLabelParameters(9).ForeColor = Color.Black
        End If
        If colDataAddressStart.Item("A_COORDINATES_E").ToString <> colDataAddress.Item("A_COORDINATES_E").ToString Then
            arrLabelParameters(10).ForeColor = Color.Red
            bolChange = True
        Else
            arrLabelParameters(10).ForeColor = Color.Black
        End If
    End Sub

    ''' <summary>
    ''' Fills arrDataName before the first FormReload, which reads it. The nine real keys must match
    ''' those used in CheckParameterChange.
    ''' </summary>
    Private Sub FormShow()
        arrDataName(0) = "A_REGION"
        arrDataName(1) = "A_CITY"
        arrDataName(2) = "A_POSTCODE"

        arrDataName(3) = "A_STREET"
        arrDataName(4) = "A_EMAIL"
        arrDataName(5) = "A_PHONE"
        arrDataName(6) = "A_FAX"
        arrDataName(7) = "temp_1"
        arrDataName(8) = "temp_2"
        arrDataName(9) = "A_COORDINATES_N"
        arrDataName(10) = "A_COORDINATES_E"
        FormReload()
    End Sub

    ''' <summary>
    ''' The caller must fill both collections before calling this. It sets the caller name and edit
    ''' mode and builds the title: the language text plus ": " and the name, or the bare text when
    ''' the name is empty. It then draws the form and shows it modally, and the call blocks until
    ''' the form closes.
    ''' </summary>
    Public Overloads Sub ShowDialog(ByVal FormaWolajaca As String _
                                    , ByVal strAddressNameEdit As String _
                                    , Optional ByVal bolEditUser As Boolean = False)
        strFormLoad = FormaWolajaca
        bolEdit = bolEditUser

        strFormTitle = arrLang.Item("frmAddress_000") & IIf(Len(strAddressNameEdit) > 0, ": " & strAddressNameEdit, "")

        StatusBar.Text = strFormTitle

        FormShow()

        Me.TopMost = True
        MyBase.ShowDialog()
    End Sub

    ''' <summary>
    ''' Clears the owner's DataCollection, then gives it the working collection when colDataAddress
    ''' still exists. The owner is cast by the caller name from ShowDialog, and an unknown name
    ''' leaves the owner untouched. The collection is passed as is, whether or not any field
    ''' changed.
    ''' </summary>
    Public Sub FormClose(ByVal sender As Object, ByVal e As System.EventArgs)
        If strFormLoad = "frmObjectParameters" Then
            CType(Me.Owner, frmObjectParameters).DataCollection = Nothing
        ElseIf strFormLoad = "frmFirmParameters" Then
            CType(Me.Owner, frmFirmParameters).DataCollection = Nothing
        ElseIf strFormLoad = "frmUserParameters" Then
            CType(Me.Owner, frmUserParameters).DataCollection = Nothing
        End If

        If colDataAddress Is Nothing Then Exit Sub

        If strFormLoad = "frmObjectParameters" Then
            CType(Me.Owner, frmObjectParameters).DataCollection = colDataAddress
        ElseIf strFormLoad = "frmFirmParameters" Then
            CType(Me.Owner, frmFirmParameters).DataCollection = colDataAddress
        ElseIf strFormLoad = "frmUserParameters" Then
            CType(Me.Owner, frmUserParameters).DataCollection = colDataAddress
        End If

        StatusBar.Text = ""

        Me.Close()
    End Sub

    ''' <summary>
    ''' Bound to the snapshot button, which saves to "device"; the Snapshot key in frmMain_KeyDown
    ''' uses "pendrive" instead.
    ''' </summary>
    Private Sub SnapShotMe(ByVal sender As System.Object, ByVal e As System.EventArgs)
        SnapShot("device", Nothing)
    End Sub

    ''' <summary>
    ''' Builds every control once, from the constructor. The fonts are created first because the
    ''' labels below use them.
    ''' </summary>
    Private Sub CreateForm()

        Me.SuspendLayout()

        Font1 = FontFromLogFont(Font_24px_normal)

        Font4 = FontFromLogFont(Font_12px_bold)

        Dim btnClose As New mGraphicButton
        btnClose.Name = "btnClose"
        btnClose.Text = ""
        btnClose.Location = New Point(0, 380)
        btnClose.Size = New Size(50, 50)
        btnClose.PlacementType = PlacementType.ONLY_ICO
        btnClose.IcoFilePath = "btn_46x46_cancel"
        Me.Controls.Add(btnClose)
        AddHandler btnClose.Click, AddressOf FormClose

        ' The scroll buttons are shown disabled and get no click handler.
        Dim btnScrollUp As New mGraphicButton
        btnScrollUp.Name = "btnScrollUp"
        btnScrollUp.Text = ""
        btnScrollUp.Location = New Point(590, 380)
        btnScrollUp.Size = New Size(50, 50)
        btnScrollUp.PlacementType = PlacementType.ONLY_ICO
        btnScrollUp.IcoFilePath = "ico_46x46_up"
        btnScrollUp.GreyedIcoFilePath = "ico_46x46_up_OFF"
        btnScrollUp.Enabled = False

        Me.Controls.Add(btnScrollUp)

        Dim btnScrollDown As New mGraphicButton
        btnScrollDown.Name = "btnScrollDown"
        btnScrollDown.Text = ""
        btnScrollDown.Location = New Point(540, 380)
        btnScrollDown.Size = New Size(50, 50)
        btnScrollDown.PlacementType = PlacementType.ONLY_ICO
        btnScrollDown.IcoFilePath = "ico_46x46_down"
        btnScrollDown.GreyedIcoFilePath = "ico_46x46_down_OFF"
        btnScrollDown.Enabled = False

        Me.Controls.Add(btnScrollDown)

        Dim btnSnapShot As New mGraphicButton
        btnSnapShot.Name = "btnSnapShot"
        btnSnapShot.Text = ""
        btnSnapShot.Location = New Point(490, 380)
        btnSnapShot.Size = New Size(50, 50)
        btnSnapShot.PlacementType = PlacementType.ONLY_ICO
        btnSnapShot.IcoFilePath = "ico_46x46_snapshot"

        Me.Controls.Add(btnSnapShot)
        AddHandler btnSnapShot.Click, AddressOf SnapShotMe

        Dim btnHelpShow As New mGraphicButton
        btnHelpShow.Name = "btnHelpShow"
        btnHelpShow.Text = ""
        btnHelpShow.Location = New Point(440, 380)
        btnHelpShow.Size = New Size(50, 50)
        btnHelpShow.PlacementType = PlacementType.ONLY_ICO
        btnHelpShow.IcoFilePath = "ico_46x46_help"
        AddHandler btnHelpShow.Click, AddressOf ShowScreenHelp
        Me.Controls.Add(btnHelpShow)

        ' caption
        lblInfo = New clsLabel2
        lblInfo.Name = "lblInfo"
        lblInfo.Text = ""
        lblInfo.Font = FontFromLogFont(Font_12px_bold)
        lblInfo.TextAlign = clsLabel2.TextAlignType.TopLeft
        ' A left margin of 53 keeps the text clear of the 50-pixel close button at the same
        ' location.
        lblInfo.TextMarginLeft = 53
        lblInfo.Size = New System.Drawing.Size(640, 50)
        lblInfo.Location = New Point(0, 380)
        lblInfo.BackgroundImg = clsResources.getBitmap("bg_naviBar_1_4")
        Me.Controls.Add(lblInfo)

        Dim bmpFieldBg As Bitmap = clsResources.getBitmap("field_630x38")

        Dim i As Integer
        ' Rows are 43 pixels apart. Caption strip i sits at y 5+43i and is 38 high; its value
        ' label sits at y 10+43i and is 28 high. For i = 2 the strip spans 91 to 129 and the value
        ' 96 to 124. Each value label is added before its caption, which puts it in front in the
        ' Controls z-order.
        For i = 0 To 6
            arrLabelParameters(i) = New clsLabel2
            arrLabelParameters(i).Name = "arrLabelParameters " & i
            arrLabelParameters(i).Text = "p " & i
            arrLabelParameters(i).TextMarginLeft = 3
            arrLabelParameters(i).BackColor = clrParametryTlo
            arrLabelParameters(i).Font = Font1
            arrLabelParameters(i).Size = New System.Drawing.Size(418, 28)
            arrLabelParameters(i).Location = New Point(211, 10 + i * 43)
            Me.Controls.Add(arrLabelParameters(i))

            ' MouseDown only beeps; the action runs on MouseUp.
            AddHandler arrLabelParameters(i).MouseDown, AddressOf ClickBeep
            AddHandler arrLabelParameters(i).MouseUp, AddressOf ClickValue

            arrLabelCaption(i) = New mStretchPictbox
            arrLabelCaption(i).Name = "arrLabelCaption " & i
            arrLabelCaption(i).MainText = "c " & i
            arrLabelCaption(i).MainFont = Font1
            arrLabelCaption(i).MarginLeft = 5

            arrLabelCaption(i).Size = New System.Drawing.Size(630, 38)
            arrLabelCaption(i).Location = New Point(5, 5 + i * 43)
            arrLabelCaption(i).Image = bmpFieldBg
            Me.Controls.Add(arrLabelCaption(i))

            AddHandler arrLabelCaption(i).MouseDown, AddressOf ClickBeep
            AddHandler arrLabelCaption(i).MouseUp, AddressOf ClickLabel
        Next

        ' The GPS row sits at y 311 inside caption 7 (y 306). The N tag is at x 211, the N value
        ' spans 241 to 415, the E tag is at 423 and the E value spans 453 to 627.
        arrLabelParameters(7) = New clsLabel2
        arrLabelParameters(7).Name = "arrLabelParameters " & 7
        arrLabelParameters(7).Text = "p " & 7
        arrLabelParameters(7).TextAlign = clsLabel2.TextAlignType.MiddleCenter
        arrLabelParameters(7).BackColor = clrGpsTlo
        arrLabelParameters(7).Font = Font1
        arrLabelParameters(7).Size = New System.Drawing.Size(30, 29)
        arrLabelParameters(7).Location = New Point(211, 311)
        Me.Controls.Add(arrLabelParameters(7))

        AddHandler arrLabelParameters(7).MouseDown, AddressOf ClickBeep
        ' The tags open help, not an editor.
        AddHandler arrLabelParameters(7).MouseUp, AddressOf ClickLabel

        arrLabelParameters(9) = New clsLabel2
        arrLabelParameters(9).Name = "arrLabelParameters " & 9
        arrLabelParameters(9).Text = "p " & 9
        arrLabelParameters(9).TextMarginLeft = 3
        arrLabelParameters(9).BackColor = clrParametryTlo
        arrLabelParameters(9).Font = Font1
        arrLabelParameters(9).Size = New System.Drawing.Size(174, 28)
        arrLabelParameters(9).Location = New Point(211 + 30, 311)
        Me.Controls.Add(arrLabelParameters(9))

        AddHandler arrLabelParameters(9).MouseDown, AddressOf ClickBeep
        AddHandler arrLabelParameters(9).MouseUp, AddressOf ClickValue

        arrLabelParameters(8) = New clsLabel2
        arrLabelParameters(8).Name = "arrLabelParameters " & 8
        arrLabelParameters(8).Text = "p " & 8
        arrLabelParameters(8).TextAlign = clsLabel2.TextAlignType.MiddleCenter
        arrLabelParameters(8).BackColor = clrGpsTlo
        arrLabelParameters(8).Font = Font1
        arrLabelParameters(8).Size = New System.Drawing.Size(30, 29)
        arrLabelParameters(8).Location = New Point(423, 311)
        Me.Controls.Add(arrLabelParameters(8))

        AddHandler arrLabelParameters(8).MouseDown, AddressOf ClickBeep
        AddHandler arrLabelParameters(8).MouseUp, AddressOf ClickLabel

        arrLabelParameters(10) = New clsLabel2
        arrLabelParameters(10).Name = "arrLabelParameters " & 10
        arrLabelParameters(10).Text = "p " & 10
        arrLabelParameters(10).TextMarginLeft = 3
        arrLabelParameters(10).BackColor = clrParametryTlo
        arrLabelParameters(10).Font = Font1
        arrLabelParameters(10).Size = New System.Drawing.Size(174, 28)
        arrLabelParameters(10).Location = New Point(453, 311)
        Me.Controls.Add(arrLabelParameters(10))

        AddHandler arrLabelParameters(10).MouseDown, AddressOf ClickBeep
        AddHandler arrLabelParameters(10).MouseUp, AddressOf ClickValue

        ' Added after the GPS labels so they stay in front of it; it uses its own background
        ' bitmap.
        arrLabelCaption(7) = New mStretchPictbox
        arrLabelCaption(7).Name = "arrLabelCaption " & 7
        arrLabelCaption(7).MainText = "c " & 7
        arrLabelCaption(7).MainFont = Font1
        arrLabelCaption(7).MarginLeft = 5

        arrLabelCaption(7).Size = New System.Drawing.Size(630, 38)
        arrLabelCaption(7).Location = New Point(5, 306)
        arrLabelCaption(7).Image = clsResources.getBitmap("field_630x38_2")
        Me.Controls.Add(arrLabelCaption(7))

        AddHandler arrLabelCaption(7).MouseDown, AddressOf ClickBeep
        AddHandler arrLabelCaption(7).MouseUp, AddressOf ClickLabel
    End Sub

    ''' <summary>
    ''' The Snapshot key saves to "pendrive"; the KeyPreview set in New routes the key here.
    ''' </summary>
    Private Sub frmMain_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyCode
            Case Keys.Snapshot
                SnapShot("pendrive", Nothing)
        End Select
    End Sub
End Class
