' Edits one analog output block (block numbers 40–55; the voltage bank starts at 48): its source
' measurement block, min/max scale, signal range type, and behaviour on error and on ventilation.
' Setting BlockNo loads the output and its source from GlobalVariables.pMeasureBlocks. reloadForm
' copies the stored values into the new* fields and redraws the buttons. Each click handler
' changes one new* field and sets or clears a bit in changed, which enables Save while any bit is
' set. SaveData writes the values to the block, the global table, the database and one device
' EEPROM byte, then reloads. Hints run on a short-lived background thread.
Partial Public Class frmAnaOuts

    ''' <summary>
    ''' Chooses the bank of eight blocks that changeOut switches between: Current uses blocks 40–47
    ''' and Voltage uses 48–55.
    ''' </summary>
    Public Enum ANAOUT_TYPE As Byte
        Current = 0
        Voltage = 1
    End Enum


    ''' <summary>
    ''' Assigned by ShowForm after BlockNo; it is read only by changeOut to pick the bank.
    ''' </summary>
    Public AnaOutType As ANAOUT_TYPE

    Private blockNo_ As Integer
    ''' <summary>
    ''' The setter must run before the form is shown, because reloadForm, setLabels and the edit
    ''' handlers read anaOutBlock and sourceBlock, which only this setter assigns.
    ''' </summary>
    Public Property BlockNo() As Integer
        Get
            Return blockNo_
        End Get
        Set(ByVal value As Integer)
            blockNo_ = value
            ' Zero-based output number across both banks: 40 gives 0 and 55 gives 15. It is used
            ' as the channel number and as the LED bit in SaveData.
            UIIndex = value - 40
            strGasName = getBlockName(blockNo_)

            anaOutBlock = GlobalVariables.pMeasureBlocks(value)
            sourceBlock = GlobalVariables.pMeasureBlocks(anaOutBlock.SourceIndex)
            ' A missing source block is replaced by an empty measurementBlock so that the name
            ' assignment below has an object to write to.
            If sourceBlock Is Nothing Then
                sourceBlock = New measurementBlock
            End If
            sourceBlock.name = getBlockName(anaOutBlock.SourceIndex)
        End Set
    End Property

    ''' <summary>
    ''' Row of arrSourcesInd (0–2) whose source buttons are currently laid out.
    ''' </summary>
    Private groupNo As Integer
    ''' <summary>
    ''' Slot in arrSourceBtns of the highlighted source button. refreshSources or sourceSelect
    ''' updates it.
    ''' </summary>
    Private lastClicked As Integer
    ''' <summary>
    ''' Index of the active error button. setWhenError also uses it to build the hint key.
    ''' </summary>
    Private lastErrBtn As Integer
    ''' <summary>
    ''' Index of the active ventilation button. setWhenVentilation also uses it to build the hint
    ''' key.
    ''' </summary>
    Private lastVentBtn As Integer

    ''' <summary>
    ''' Bit flags of pending edits: 1 source, 2 min, 4 max, 8 range type, 16 when-error, 32
    ''' when-ventilation. Any nonzero value counts as True in the If tests that enable Save or
    ''' trigger the save prompt.
    ''' </summary>
    Private changed As Byte
    Private strGasName As String
    Private strHint As String = ""

    ''' <summary>
    ''' Marks values that differ from the stored settings and draws the selected-output outline in
    ''' OnPaint.
    ''' </summary>
    Private activeColor As Color = ColorFromRgb(&H800000)

    ''' <summary>
    ''' Holds the one hint thread that may be running. showHint aborts it before starting a new one.
    ''' </summary>
    Private hintTh As Threading.Thread

    Private UIIndex As Integer

    ''' <summary>
    ''' The new* fields hold pending values. reloadForm copies them from anaOutBlock, and SaveData
    ''' writes them back.
    ''' </summary>
    Private newSource As Integer
    Private newRangeType As Integer
    Private newMinValue As Integer
    Private newMaxValue As Integer
    Private newWhenError As Constans.ANAOUTS_BEHAVIOUR
    Private newWhenVentilation As Constans.ANAOUTS_BEHAVIOUR

    Private anaOutBlock As AnaOutsBlock
    Private sourceBlock As measurementBlock

    'arrays with shared - static interface (no need to overriding theirs appearance with adding new index for overlaps')
    Private arrSourceBtns(15) As clsButton
    ''' <summary>
    ''' Two buttons; each button's Index is compared with, and stored as, an ANAOUTS_BEHAVIOUR
    ''' value.
    ''' </summary>
    Private arrErrorBtns(1) As clsButton
    ''' <summary>
    ''' Four buttons, indexed the same way as the error buttons but for WhenVentilation.
    ''' </summary>
    Private arrVentilationBtns(3) As clsButton
    ''' <summary>
    ''' Each row is {first source index, button count}: group 0 covers 0–4, group 1 covers 5–13 and
    ''' group 2 covers 14–23, matching the ranges in reloadForm. The largest count (10) fits in the
    ''' 16 source buttons; refreshSources hides the unused ones.
    ''' </summary>
    Private arrSourcesInd(,) As Integer = _
                                        {{0, 5}, _
                                         {5, 9}, _
                                         {14, 10}}

    Public Sub New()
        MyBase.New()

        'Init Fonts
        Font24 = FontFromLogFont(GlobalVariables.Font_24px_normal)
        ' The fonts are built from the global logical-font definitions before InitializeComponent
        ' runs.
        Font14 = FontFromLogFont(GlobalVariables.Font_14px_normal)
        Font14B = FontFromLogFont(GlobalVariables.Font_14px_bold)
        Font18 = FontFromLogFont(GlobalVariables.Font_18px_normal)
        Font18B = FontFromLogFont(GlobalVariables.Font_18px_bold)

        'wywołanie wymagane przez Projektanta formularzy systemu Windows (Windows Form Designer).
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Entry point. It opens nothing when the analog output module is not connected and shows a
    ''' warning for a block outside 40–55 or missing from pMeasureBlocks_tmp.
    ''' </summary>
    Public Shared Sub ShowForm(Optional ByVal blockNo As Integer = 40, Optional ByVal type As ANAOUT_TYPE = ANAOUT_TYPE.Current)
        Dim warnning As mDecisionWindow
        If Not GlobalVariables.IsAnaOutsConnected Then
            warnning = New mDecisionWindow(cDecisionWindow.MESSAGE_BOX, cDecisionIco.EXCLAMATION, _
                                    GlobalVariables.arrLang("mDecision_016"), GlobalVariables.arrLang("mDecision_099"), False, _
                                    clsLabel2.TextAlignType.MiddleCenter, Nothing, Nothing)
            warnning.ShowDialog()
            warnning.Dispose()
            Return
        End If
        ' A voltage request is raised into the voltage bank: ShowForm(42, Voltage) opens block 48.
        ' A current request is never lowered, so (50, Current) opens 50.
        If type = ANAOUT_TYPE.Voltage And blockNo < 48 Then blockNo = 48
        ' OrElse makes sure pMeasureBlocks_tmp is indexed only when blockNo is within 40–55.
        If (blockNo < 40 Or blockNo > 55) OrElse GlobalVariables.pMeasureBlocks_tmp(blockNo) Is Nothing Then
            warnning = New mDecisionWindow(cDecisionWindow.MESSAGE_BOX, cDecisionIco.EXCLAMATION, _
                                    GlobalVariables.arrLang("mDecision_016"), GlobalVariables.arrLang("mDecision_097"), False, _
                                    clsLabel2.TextAlignType.MiddleCenter, Nothing, Nothing)
            warnning.ShowDialog()
            warnning.Dispose()
        Else
            ' The wait cursor stays on while the form fills its controls; the ShowDialog overload
            ' restores it.
            Cursor.Current = Cursors.WaitCursor
            Dim frmAnaOuts_ = New frmAnaOuts
            frmAnaOuts_.BlockNo = blockNo
            frmAnaOuts_.AnaOutType = type
            frmAnaOuts_.ShowDialog()
            frmAnaOuts_.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Fills the controls through FormShow before entering the base modal loop, so the dialog opens
    ''' with the stored settings already shown.
    ''' </summary>
    Public Overloads Sub ShowDialog()
        Me.FormShow()
        Me.TopMost = True
        Cursor.Current = Cursors.Default
        MyBase.ShowDialog()
    End Sub

    ''' <summary>
    ''' With pending edits, the user is asked yes/no/cancel, and the answer is read from
    ''' GlobalVariables.YesNoCancel after the dialog closes. Yes saves first, No discards, and
    ''' Cancel leaves the form open. SaveData(sender, e) clears changed before calling this, so it
    ''' closes without asking.
    ''' </summary>
    Public Sub FormClose(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If changed Then
            Dim message As New mDecisionWindow(cDecisionWindow.YES_NO_CANCEL, cDecisionIco.EXCLAMATION, _
                                               Me.Text, GlobalVariables.arrLang("frmUserPar_025"), False, _
                                               clsLabel2.TextAlignType.MiddleCenter, Nothing, Nothing)
            message.ShowDialog()
            message.Dispose()
            Select Case GlobalVariables.YesNoCancel
                Case Constans.Answer.YES
                    Me.SaveData()
                Case Constans.Answer.NO
                    'no need to save anything
                Case Constans.Answer.CANCEL
                    Exit Sub
            End Select
        End If
        ' Clears the status text that reloadForm set.
        GlobalVariables.StatusBar.Text = ""
        Me.Close()
    End Sub

    Private Sub FormShow()
        Me.reloadForm()
    End Sub

    ''' <summary>
    ''' Chooses the source page that contains the stored source, e.g. SourceIndex 7 selects group 1.
    ''' A SourceIndex outside 0–23 leaves groupNo unchanged.
    ''' </summary>
    Private Sub reloadForm()
        Select Case anaOutBlock.SourceIndex
            Case 0 To 4
                groupNo = 0
            Case 5 To 13
                groupNo = 1
            Case 14 To 23
                groupNo = 2
        End Select


        newSource = anaOutBlock.SourceIndex
        newRangeType = anaOutBlock.RangeType
        newMinValue = anaOutBlock.RangeMin
        newMaxValue = anaOutBlock.RangeMax
        newWhenError = anaOutBlock.WhenError
        newWhenVentilation = anaOutBlock.WhenVentilation

        ' changed is reset before refreshSources, which checks it when colouring the selected
        ' source button.
        changed = 0
        refreshSources()
        setLabels()

        GlobalVariables.StatusBar.Text = GlobalVariables.arrLang("frmAnaOuts_001") & " " & strGasName
        labSource.Text = GlobalVariables.arrLang("frmAnaOuts_002") & anaOutBlock.Source

        ' Range type 0 selects btnRange1; any other value selects btnRange2.
        If newRangeType = 0 Then
            btnRange1.Active = True
            btnRange1.Font = Font14B
            btnRange2.Active = False
        Else
            btnRange1.Active = False
            btnRange2.Active = True
            btnRange2.Font = Font14B
        End If
        btnRange1.ForeColor = Color.Black
        btnRange2.ForeColor = Color.Black

        ' One loop of 0–3 serves both arrays. The error array has only two buttons, hence the i <
        ' 2 guard. In each array, the button whose index equals the stored behaviour becomes
        ' active and is recorded in lastErrBtn or lastVentBtn.
        For i As Integer = 0 To 3
            If i < 2 Then
                If i = newWhenError Then
                    arrErrorBtns(i).Active = True
                    arrErrorBtns(i).Font = Font14B
                    lastErrBtn = i
                Else
                    arrErrorBtns(i).Active = False
                    arrErrorBtns(i).Font = Font14
                End If
                arrErrorBtns(i).ForeColor = Color.Black
            End If

            If i = newWhenVentilation Then
                arrVentilationBtns(i).Active = True
                arrVentilationBtns(i).Font = Font14B
                lastVentBtn = i
            Else
                arrVentilationBtns(i).Active = False
                arrVentilationBtns(i).Font = Font14
            End If
            arrVentilationBtns(i).ForeColor = Color.Black
        Next
        labMaxValue.ForeColor = Color.Black
        labMinValue.ForeColor = Color.Black

        ' RangeMin and RangeMax are stored as integers scaled by 10^DP of the source unit:
        ' RangeMin 125 with DP 1 is shown as 12.5 in the unit's Format.
        labMinValue.Text = (anaOutBlock.RangeMin / (10 ^ sourceBlock.baseUnit.DP)).ToString(sourceBlock.baseUnit.Format)
        labMaxValue.Text = (anaOutBlock.RangeMax / (10 ^ sourceBlock.baseUnit.DP)).ToString(sourceBlock.baseUnit.Format)

        ' Nothing is pending right after a reload, so Save starts disabled.
        btnSave.Enabled = False
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Captions depend on the current sourceBlock, so sourceSelect calls this again after the
    ''' source changes.
    ''' </summary>
    Private Sub setLabels()
        labMin.Text = GlobalVariables.arrLang("frmAnaOuts_005") & "[" & sourceBlock.baseUnit.Name & "]"
        labMax.Text = GlobalVariables.arrLang("frmAnaOuts_006") & "[" & sourceBlock.baseUnit.Name & "]"

        ' Blocks below 48 are current outputs labelled 0÷20 mA and 4÷20 mA; the others are voltage
        ' outputs labelled 0÷10 V and 0÷5 V.
        If Me.blockNo_ < 48 Then
            btnRange1.Text = "0" & ChrW(247) & "20" & Chr(13) & Chr(10) & "[mA]"
            btnRange2.Text = "4" & ChrW(247) & "20" & Chr(13) & Chr(10) & "[mA]"
        Else
            btnRange1.Text = "0" & ChrW(247) & "10" & Chr(13) & Chr(10) & "[V]"
            btnRange2.Text = "0" & ChrW(247) & "5" & Chr(13) & Chr(10) & "[V]"
        End If
    End Sub

    Private Sub refreshSources()
        ' The caption key is frmDispConfig_001 to _003, chosen by groupNo + 1.
        Me.labSourceType.Text = GlobalVariables.arrLang("frmDispConfig_00" & (groupNo + 1))

        Dim ind As Integer
        ' Slot i of group g gets source index first + i. Indices 1, 22 and 23 are replaced by 98,
        ' 88 and 119. Example: group 0, slot 1 gives 1, shown as block 98.
        For i As Integer = 0 To arrSourceBtns.Length - 1
            If i < arrSourcesInd(groupNo, 1) Then
                ind = arrSourcesInd(groupNo, 0) + i
                If ind = 1 Then ind = 98
                If ind = 22 Then ind = 88
                If ind = 23 Then ind = 119
                arrSourceBtns(i).Text = getBlockName(ind)
                ' A source with no block in pMeasureBlocks is disabled and cannot be picked.
                If GlobalVariables.pMeasureBlocks(ind) Is Nothing Then
                    arrSourceBtns(i).Disabled = True
                Else
                    arrSourceBtns(i).Disabled = False
                End If
                If ind = newSource Then
                    arrSourceBtns(i).Active = True
                    arrSourceBtns(i).Font = Font18B
                    lastClicked = i
                    ' While any edit is pending, the selected button keeps the colour sourceSelect
                    ' gave it, so paging away and back does not hide a changed source.
                    If Not changed Then arrSourceBtns(i).ForeColor = Color.Black
                Else
                    arrSourceBtns(i).Active = False
                    arrSourceBtns(i).Font = Font18
                    arrSourceBtns(i).ForeColor = Color.Black
                End If
                ' Packs the slot into bits 24 and up and the source index into the low bits: slot
                ' 2 with source 7 gives (2 << 24) Or 7 = 33554439. sourceSelect unpacks it.
                arrSourceBtns(i).Index = (i << 24) Or ind
                arrSourceBtns(i).Visible = True
            Else
                arrSourceBtns(i).Text = ""
                arrSourceBtns(i).Visible = False
            End If
        Next
    End Sub

    ''' <summary>
    ''' Wraps from the first group to the last. Only the layout changes; the pending source stays
    ''' selected.
    ''' </summary>
    Private Sub scrollGroupLeft(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSourceLeft.Click
        If groupNo = 0 Then
            groupNo = arrSourcesInd.GetLength(0) - 1
        Else
            groupNo = groupNo - 1
        End If
        refreshSources()
    End Sub

    ''' <summary>
    ''' Wraps from the last group back to group 0.
    ''' </summary>
    Private Sub scrollGroupRight(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSourceRight.Click
        If groupNo = arrSourcesInd.GetLength(0) - 1 Then
            groupNo = 0
        Else
            groupNo = groupNo + 1
        End If
        refreshSources()
    End Sub


    ''' <summary>
    ''' Source picks are compared with the stored SourceIndex, so choosing the original source again
    ''' clears bit 1 instead of leaving a stale change.
    ''' </summary>
    Private Sub sourceSelect(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim sourceBtn As clsButton = CType(sender, clsButton)
        Dim groupBtn As Integer = sourceBtn.Index >> 24
        ' The mask keeps the low 16 bits, which hold the source index, including replaced values
        ' such as 119.
        Dim source As Integer = sourceBtn.Index And &HFFFF
        ' Clicking the already selected source only keeps its button active.
        If source = newSource Then
            sourceBtn.Active = True
            Exit Sub
        End If
        ' After paging, the new choice can occupy the same slot as the previous one; that slot is
        ' the clicked button itself, so it is not deactivated.
        If Not groupBtn = lastClicked Then
            arrSourceBtns(lastClicked).Active = False
        End If
        arrSourceBtns(lastClicked).ForeColor = Color.Black
        arrSourceBtns(lastClicked).Font = Font18
        If Not anaOutBlock.SourceIndex = source Then
            sourceBtn.ForeColor = activeColor
            changed = changed Or 1
        Else
            changed = changed And (Not 1)
        End If
        sourceBtn.Font = Font18B
        newSource = source
        lastClicked = groupBtn


        ' sourceBlock follows the pending source so unit captions, edit limits and SaveData's
        ' 10^DP scaling use the new source's unit.
        sourceBlock = GlobalVariables.pMeasureBlocks(newSource)
        Me.setLabels()

        showHint(getBlockInfo(newSource))

        If changed Then
            Me.btnSave.Enabled = True
        Else
            Me.btnSave.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' The lower limit is 0, or -1000 when the unit's PhotonCode is 2 or 7; the upper limit is
    ''' 20000. Cancelling leaves everything unchanged.
    ''' </summary>
    Private Sub minEdit(ByVal sender As Object, ByVal e As System.EventArgs) Handles labMinValue.Click
        Dim results As NumKbdResult

        Dim minVal As Single
        minVal = 0
        If sourceBlock.baseUnit.PhotonCode = 2 Or sourceBlock.baseUnit.PhotonCode = 7 Then minVal = -1000

        results = frmKeybordNum.EditNumber(Me.labMinValue.Text, minVal, 20000, _
                                           sourceBlock.name & " - min", sourceBlock.baseUnit.Name, _
                                           sourceBlock.baseUnit.Format, True, False, GlobalVariables.arrLang("frmAnaOuts_022"))
        If results.canceled Then Exit Sub

        Me.labMinValue.Text = results.number
        ' Val reads the text with '.' as the decimal point, and the result is scaled to the stored
        ' integer form: "2.5" with DP 2 gives 250.
        newMinValue = (Val(results.number) * (10 ^ sourceBlock.baseUnit.DP))

        ' Bit 2 is set only when the scaled value differs from the stored RangeMin.
        If Not anaOutBlock.RangeMin = newMinValue Then
            Me.labMinValue.ForeColor = activeColor
            Me.labMinValue.Font = Me.Font18B
            changed = changed Or 2
        Else
            changed = changed And (Not 2)
            Me.labMinValue.ForeColor = Color.Black
            Me.labMinValue.Font = Me.Font18B
        End If
        If changed Then
            Me.btnSave.Enabled = True
        Else
            Me.btnSave.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Works like minEdit with a lower limit of 0; it tracks bit 4 against RangeMax.
    ''' </summary>
    Private Sub maxEdit(ByVal sender As Object, ByVal e As System.EventArgs) Handles labMaxValue.Click
        Dim results As NumKbdResult

        results = frmKeybordNum.EditNumber(Me.labMaxValue.Text, 0, 20000, _
                                           sourceBlock.name & " - max", sourceBlock.baseUnit.Name, _
                                           sourceBlock.baseUnit.Format, True, False, GlobalVariables.arrLang("frmAnaOuts_023"))
        If results.canceled Then Exit Sub

        Me.labMaxValue.Text = results.number
        newMaxValue = (Val(results.number) * (10 ^ sourceBlock.baseUnit.DP))

        If Not anaOutBlock.RangeMax = newMaxValue Then
            Me.labMaxValue.ForeColor = activeColor
            Me.labMaxValue.Font = Me.Font18B
            changed = changed Or 4
        Else
            changed = changed And (Not 4)
            Me.labMaxValue.ForeColor = Color.Black
            Me.labMaxValue.Font = Me.Font18B
        End If
        If changed Then
            Me.btnSave.Enabled = True
        Else
            Me.btnSave.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Builds the hint from a language template whose {$MIN_VALUE} and {$MAX_VALUE} placeholders
    ''' get the label texts plus the unit name. Keys 018/019 are used for current outputs and
    ''' 020/021 for voltage outputs.
    ''' </summary>
    Private Sub setRangeType(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim clickedBtn As clsButton = CType(sender, clsButton)
        Dim strHint As String
        If clickedBtn.Name.Equals("btnRange1") Then

            If anaOutBlock.IsCurrentOutput Then
                strHint = GlobalVariables.arrLang("frmAnaOuts_018").ToString.Replace("{$MIN_VALUE}", labMinValue.Text & sourceBlock.baseUnit.Name)
                strHint = strHint.Replace("{$MAX_VALUE}", labMaxValue.Text & sourceBlock.baseUnit.Name)
            Else
                strHint = GlobalVariables.arrLang("frmAnaOuts_020").ToString.Replace("{$MIN_VALUE}", labMinValue.Text & sourceBlock.baseUnit.Name)
                strHint = strHint.Replace("{$MAX_VALUE}", labMaxValue.Text & sourceBlock.baseUnit.Name)
            End If


            ' If the clicked button reports inactive, it is only reactivated and its hint shown;
            ' the range type does not change.
            If Not clickedBtn.Active Then
                clickedBtn.Active = True
                Me.showHint(strHint)
                Exit Sub
            End If
            btnRange2.ForeColor = Color.Black
            btnRange2.Active = False
            btnRange2.Font = Me.Font14
            newRangeType = 0

        Else

            If anaOutBlock.IsCurrentOutput Then
                strHint = GlobalVariables.arrLang("frmAnaOuts_019").ToString.Replace("{$MIN_VALUE}", labMinValue.Text & sourceBlock.baseUnit.Name)
                strHint = strHint.Replace("{$MAX_VALUE}", labMaxValue.Text & sourceBlock.baseUnit.Name)
            Else
                strHint = GlobalVariables.arrLang("frmAnaOuts_021").ToString.Replace("{$MIN_VALUE}", labMinValue.Text & sourceBlock.baseUnit.Name)
                strHint = strHint.Replace("{$MAX_VALUE}", labMaxValue.Text & sourceBlock.baseUnit.Name)
            End If

            If Not clickedBtn.Active Then
                clickedBtn.Active = True
                Me.showHint(strHint)
                Exit Sub
            End If
            btnRange1.Active = False
            btnRange1.ForeColor = Color.Black
            btnRange1.Font = Me.Font14
            newRangeType = 1
        End If

        ' Bit 8 tracks whether the chosen range type differs from the stored one.
        If Not anaOutBlock.RangeType = newRangeType Then
            changed = changed Or 8
            clickedBtn.Font = Me.Font14B
            clickedBtn.ForeColor = activeColor
        Else
            changed = changed And (Not 8)
            clickedBtn.ForeColor = Color.Black
            clickedBtn.Font = Me.Font14B
        End If

        Me.showHint(strHint)
        If changed Then
            Me.btnSave.Enabled = True
        Else
            Me.btnSave.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Clicking the active button only reactivates it and repeats its hint. The hint key is
    ''' frmAnaOuts_016 for index 0 and frmAnaOuts_017 for index 1.
    ''' </summary>
    Private Sub setWhenError(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim clickedBtn As clsButton = CType(sender, clsButton)
        If clickedBtn.Index = lastErrBtn Then
            clickedBtn.Active = True
            showHint(GlobalVariables.arrLang("frmAnaOuts_0" & (16 + lastErrBtn).ToString))
            Exit Sub
        End If

        Me.arrErrorBtns(lastErrBtn).Active = False
        Me.arrErrorBtns(lastErrBtn).ForeColor = Color.Black
        Me.arrErrorBtns(lastErrBtn).Font = Me.Font14

        ' Bit 16 is set only when the choice differs from the stored WhenError.
        If Not anaOutBlock.WhenError = clickedBtn.Index Then
            clickedBtn.ForeColor = activeColor
            changed = changed Or 16
        Else
            changed = changed And (Not 16)
        End If
        clickedBtn.Font = Me.Font14B
        lastErrBtn = clickedBtn.Index
        newWhenError = clickedBtn.Index
        showHint(GlobalVariables.arrLang("frmAnaOuts_0" & (16 + lastErrBtn).ToString))

        If changed Then
            Me.btnSave.Enabled = True
        Else
            Me.btnSave.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as setWhenError with bit 32. Hint keys run from frmAnaOuts_012 to _015 for
    ''' indices 0–3.
    ''' </summary>
    Private Sub setWhenVentilation(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim clickedBtn As clsButton = CType(sender, clsButton)
        If clickedBtn.Index = lastVentBtn Then
            clickedBtn.Active = True
            showHint(GlobalVariables.arrLang("frmAnaOuts_0" & (12 + lastVentBtn).ToString))
            Exit Sub
        End If

        Me.arrVentilationBtns(lastVentBtn).Active = False
        Me.arrVentilationBtns(lastVentBtn).ForeColor = Color.Black
        Me.arrVentilationBtns(lastVentBtn).Font = Me.Font14

        If Not anaOutBlock.WhenVentilation = clickedBtn.Index Then
            clickedBtn.ForeColor = activeColor
            changed = changed Or 32
        Else
            changed = changed And (Not 32)
        End If
        clickedBtn.Font = Me.Font14B
        lastVentBtn = clickedBtn.Index
        newWhenVentilation = clickedBtn.Index
        showHint(GlobalVariables.arrLang("frmAnaOuts_0" & (12 + lastVentBtn).ToString))

        If changed Then
            Me.btnSave.Enabled = True
        Else
            Me.btnSave.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' When the module is disconnected, a warning is shown and changed is cleared so FormClose
    ''' closes without the save prompt.
    ''' </summary>
    Private Sub SaveData(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Not GlobalVariables.IsAnaOutsConnected Then
            Dim warnning = New mDecisionWindow(cDecisionWindow.MESSAGE_BOX, cDecisionIco.EXCLAMATION, _
                        Me.Text, GlobalVariables.arrLang("frmAnaOuts_024"), False, _
                        clsLabel2.TextAlignType.MiddleCenter, Nothing, Nothing)
            warnning.ShowDialog()
            warnning.Dispose()
            changed = 0
            FormClose(sender, e)
            Exit Sub
        End If
        SaveData()
    End Sub

    ''' <summary>
    ''' Min/max are taken from the label texts, not from newMinValue/newMaxValue, and are scaled by
    ''' the DP of the current sourceBlock.
    ''' </summary>
    Private Sub SaveData()
        anaOutBlock.SourceIndex = newSource
        anaOutBlock.Source = getBlockName(newSource)
        Dim tmp As Single

        ' Val recognises only '.', so a label such as "12,5" becomes "12.5" first.
        tmp = CSng(Val(labMaxValue.Text.Replace(",", ".")))
        anaOutBlock.RangeMax = tmp * (10 ^ sourceBlock.baseUnit.DP)

        tmp = CSng(Val(labMinValue.Text.Replace(",", ".")))
        anaOutBlock.RangeMin = tmp * (10 ^ sourceBlock.baseUnit.DP)

        anaOutBlock.Range = anaOutBlock.RangeMax - anaOutBlock.RangeMin
        anaOutBlock.RangeType = newRangeType
        anaOutBlock.WhenError = newWhenError
        anaOutBlock.WhenVentilation = newWhenVentilation

        ' The signal values are the labelled ranges in thousandths: 0÷20 mA gives minimum 0 and
        ' span 20000, 4÷20 mA gives 4000 and 16000, and 0÷10 V and 0÷5 V give spans 10000 and
        ' 5000.
        If anaOutBlock.IsCurrentOutput Then
            If newRangeType = 0 Then
                anaOutBlock.OutputMinSignal = 0
                anaOutBlock.OutputSignalRange = 20000
            Else
                anaOutBlock.OutputMinSignal = 4000
                anaOutBlock.OutputSignalRange = 16000
            End If
        Else
            anaOutBlock.OutputMinSignal = 0
            If newRangeType = 0 Then
                anaOutBlock.OutputSignalRange = 10000
            Else
                anaOutBlock.OutputSignalRange = 5000
            End If
        End If

        ' Bit UIIndex Mod 16 of the LED mask is set when the source exists, e.g. UIIndex 9 gives
        ' 512. Otherwise the output is driven to 0 and the bit is cleared.
        If Not GlobalVariables.pMeasureBlocks(newSource) Is Nothing Then
            GlobalVariables.AnaOut_LedsOn = GlobalVariables.AnaOut_LedsOn Or _
                                            CUInt(2 ^ (UIIndex Mod 16))
        Else
            GlobalVariables.pCom.AnaOuts_SetAnaout(CByte(UIIndex), 0, Constans.ANAOUTS_VALUE_UNIT.digs, False, Nothing)

            GlobalVariables.AnaOut_LedsOn = GlobalVariables.AnaOut_LedsOn And _
                                      (Not CUInt(2 ^ (UIIndex Mod 16)))

        End If

        ' The updated block is written back to the global table so other readers of pMeasureBlocks
        ' see the new settings.
        GlobalVariables.pMeasureBlocks(blockNo_) = anaOutBlock

        'save changes to db
        Dim recordID As Integer = clsDataBase.mGetField(clsDataBase.TableName.AnaOutSettings, "AO_ID", "AO_UID=" & GlobalVariables.ActiveUserID & " AND AO_SID=0", "")
        ' The active user's row with AO_SID=0 is updated if found. Otherwise a new row is added
        ' with AO_UID. The columns are named per block, e.g. AO_42_SOURCE.
        If recordID > 0 Then
            clsDataBase.mSaveRecord(clsDataBase.TableName.AnaOutSettings, _
                                                  "AO_" & blockNo_.ToString & "_SOURCE, AO_" & blockNo_.ToString & "_MINRANGE, AO_" & blockNo_.ToString & "_MAXRANGE, AO_" _
                                                  & blockNo_.ToString & "_RANGE_TYPE, AO_" & blockNo_.ToString & "_WHEN_ERROR, AO_" _
                                                  & blockNo_.ToString & "_WHEN_VENTILATION", _
                                                  newSource.ToString & "," & _
                                                  anaOutBlock.RangeMin.ToString & "," & anaOutBlock.RangeMax.ToString & "," & _
                                                  newRangeType.ToString & "," & _
                                                  CByte(newWhenError) & "," & _
                                                  CByte(newWhenVentilation), _
                                                  "AO_ID=" & recordID)
        Else
            clsDataBase.mAddRecord(clsDataBase.TableName.AnaOutSettings, _
                                                  "AO_UID,AO_" & blockNo_.ToString & "_SOURCE, AO_" & blockNo_.ToString & "_MINRANGE, AO_" & blockNo_.ToString & "_MAXRANGE, AO_" _
                                                  & blockNo_.ToString & "_RANGE_TYPE, AO_" & blockNo_.ToString & "_WHEN_ERROR, AO_" _
                                                  & blockNo_.ToString & "_WHEN_VENTILATION", _
                                                  GlobalVariables.ActiveUserID & "," & newSource.ToString & "," & _
                                                  anaOutBlock.RangeMin.ToString & "," & anaOutBlock.RangeMax.ToString & "," & _
                                                  newRangeType.ToString & "," & _
                                                  CByte(newWhenError) & "," & _
                                                  CByte(newWhenVentilation))
        End If

        ' The EEPROM byte is 22 plus address \ 4, and address Mod 4 is passed as the third
        ' argument: address 9 gives 24 and 1. Addresses of 16 or more keep 22.
        Dim startAddr As Integer = 22
        If anaOutBlock.address < 4 Then
            startAddr = 22
        ElseIf anaOutBlock.address < 8 Then
            startAddr = 23
        ElseIf anaOutBlock.address < 12 Then
            startAddr = 24
        ElseIf anaOutBlock.address < 16 Then
            startAddr = 25
        End If

        GlobalVariables.pCom.Save1BToEE(0, startAddr, CByte(anaOutBlock.address Mod 4), _
                                        CByte(newRangeType), clsCom.TRANSMISSION_ROUTE.CS2_CT_ANO, True, Nothing)

        ' Reloading makes the saved values the new baseline, clears changed and disables Save.
        Me.reloadForm()

        ' The analog output buffers are rebuilt while holding the pBuffers lock.
        SyncLock GlobalVariables.pBuffers
            GlobalVariables.pBuffers.refreshAnaOutsBuffers()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Takes a screenshot with the "device" target.
    ''' </summary>
    Private Sub SnapShotMe(ByVal sender As Object, ByVal e As EventArgs)
        SnapShot("device", Nothing)
    End Sub

    Private Sub frmMain_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyCode
            ' PrintScreen takes a screenshot with the "pendrive" target.
            Case Keys.PrintScreen
                SnapShot("pendrive", Nothing)
        End Select
    End Sub


    Private Sub changeOut(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Click
        ' Control.MousePosition is in screen coordinates. Only clicks inside the strip X 394–624,
        ' Y 67–100 switch outputs.
        If Control.MousePosition.Y >= 67 And Control.MousePosition.Y <= 100 And Control.MousePosition.X >= 394 And Control.MousePosition.X <= 624 Then
            Dim newX = Control.MousePosition.X
            ' Same yes/no/cancel prompt as FormClose. Cancel aborts the switch, and No lets
            ' reloadForm discard the edits.
            If changed Then
                Dim message As New mDecisionWindow(cDecisionWindow.YES_NO_CANCEL, cDecisionIco.EXCLAMATION, _
                                                   Me.Text, GlobalVariables.arrLang("frmUserPar_025"), False, _
                                                   clsLabel2.TextAlignType.MiddleCenter, Nothing, Nothing)
                message.ShowDialog()
                message.Dispose()
                Select Case GlobalVariables.YesNoCancel
                    Case Constans.Answer.YES
                        Me.SaveData()
                    Case Constans.Answer.NO
                        'no need to save anything
                    Case Constans.Answer.CANCEL
                        Exit Sub
                End Select
            End If

            ' The column is the first i with X < 423 + 29·i: X = 460 fails for i = 0 (423) and 1
            ' (452) and stops at i = 2 (481), so block 42 or 50 opens. A missing block leaves the
            ' form on its current output.
            For i As Integer = 0 To 7
                If newX < 423 + 29 * i Then
                    BeepShort()
                    Select Case AnaOutType
                        Case ANAOUT_TYPE.Current
                            If GlobalVariables.pMeasureBlocks(40 + i) Is Nothing Then Exit For
                            UIIndex = i
                            ' The BlockNo setter recomputes UIIndex as BlockNo − 40, which matches
                            ' the value assigned just above.
                            BlockNo = 40 + i
                            reloadForm()
                        Case ANAOUT_TYPE.Voltage
                            If GlobalVariables.pMeasureBlocks(48 + i) Is Nothing Then Exit For
                            UIIndex = i + 8
                            BlockNo = 48 + i
                            reloadForm()
                    End Select
                    Exit For
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' hintTick reads strHint, so the text is stored before the thread starts. Any hint still
    ''' showing is aborted and replaced.
    ''' </summary>
    Private Sub showHint(ByVal hint As String)
        strHint = hint
        If Not hintTh Is Nothing Then hintTh.Abort()
        hintTh = New Threading.Thread(AddressOf hintTick)
        hintTh.Start()
    End Sub

    ''' <summary>
    ''' Runs on the UI thread through Invoke from hintTick.
    ''' </summary>
    Private Sub setHint(ByVal hint As String)
        lblInfo.Text = textPart(hint, lblInfo.Font, 322)
    End Sub

    ''' <summary>
    ''' Shows the hint, waits 15 × 250 ms = 3.75 s and clears the label. hintTh is reset only if it
    ''' still refers to this thread, so a newer hint thread keeps its reference. Exceptions, such as
    ''' those from an abort or an Invoke on a closed form, are swallowed.
    ''' </summary>
    Private Sub hintTick()
        Dim cnt As Integer = 1
        Dim DlgMethod As New GlobalVariables.Dlg_StrArg(AddressOf setHint)
        Try
            Me.Invoke(DlgMethod, New Object() {strHint})
            While cnt < 16
                cnt += 1
                Threading.Thread.Sleep(250)
            End While
            Me.Invoke(DlgMethod, New Object() {""})
            Threading.Interlocked.CompareExchange(hintTh, Nothing, Threading.Thread.CurrentThread)
        Catch ex As Exception
        End Try
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)

        Dim xPos As Integer
        ' The outline marks the output's position among eight columns, e.g. address 10 gives
        ' column 2 at x = 453. Both banks share the same columns.
        Select Case anaOutBlock.address Mod 8
            Case 0 : xPos = 395
            Case 1 : xPos = 424
            Case 2 : xPos = 453
            Case 3 : xPos = 483
            Case 4 : xPos = 512
            Case 5 : xPos = 541
            Case 6 : xPos = 570
            Case 7 : xPos = 600
        End Select

        Using outlinePen As New Pen(activeColor, 2)
            e.Graphics.DrawRectangle(outlinePen, xPos, 17, 23, 33)
        End Using
    End Sub

    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)

        MyBase.OnPaintBackground(e)
        ' The background bitmap is drawn over the base background at the form origin.
        e.Graphics.DrawImage(clsResources.getBitmap("frm_AnaOuts_bg"), 0, 0)
    End Sub
End Class
