' Edits the settings of one analog output block on a dialog: its source measurement, its scaled
' min/max range, its signal range type, and its behaviour on error and on ventilation. The shared
' ShowForm checks the request and opens the dialog. Setting BlockNo loads the output block and its
' source block from GlobalVariables.pMeasureBlocks, and reloadForm copies the stored settings into
' the new* working fields and the buttons. Each edit handler updates one working field and one bit
' of the changed mask, and Save stays enabled while any bit is set. SaveData writes the working
' values back to the block, pCom and the AnaOutSettings table, then reloads the form.
Imports System.Data.SqlServerCe
Imports System.Threading

Public Class frmTMP
    ''' <summary>
    ''' Chooses which bank of blocks the clicks in changeOut switch between: Current uses blocks 40
    ''' to 47 and Voltage uses blocks 48 to 55.
    ''' </summary>
    Public Enum ANAOUT_TYPE As Byte
        Current = 0
        Voltage = 1
    End Enum

    Private Font24 As Font = FontFromLogFont(GlobalVariables.Font_24px_normal)
    Private Font14 As Font = FontFromLogFont(GlobalVariables.Font_14px_normal)
    Private Font14B As Font = FontFromLogFont(GlobalVariables.Font_14px_bold)
    Private Font18 As Font = FontFromLogFont(GlobalVariables.Font_18px_normal)
    Private Font18B As Font = FontFromLogFont(GlobalVariables.Font_18px_bold)

    ''' <summary>
    ''' Output block number, 40 (&amp;H28) to 55 (&amp;H37), as accepted by ShowForm.
    ''' </summary>
    Private blockNo_ As Integer
    ''' <summary>
    ''' The setter loads all state that depends on the block, so reloadForm must run after it before
    ''' the form shows values for the new block.
    ''' </summary>
    Public Property BlockNo() As Integer
        Set(ByVal value As Integer)
            blockNo_ = value
            ' Zero-based output position, used for the LED bit and for AnaOuts_SetAnaout; block 40
            ' gives 0 and block 55 gives 15.
            UIIndex = value - &H28
            strGasName = getBlockName(blockNo_)
            anaOutBlock = GlobalVariables.pMeasureBlocks(value)
            ' The source block is looked up through the output block's SourceIndex, so anaOutBlock
            ' must be assigned first.
            sourceBlock = GlobalVariables.pMeasureBlocks(anaOutBlock.SourceIndex)
            If sourceBlock Is Nothing Then
                ' A placeholder is used when no measurement block exists at that index, so later
                ' reads of baseUnit and name have an object to work on.
                sourceBlock = New measurementBlock()
            End If
            sourceBlock.name = getBlockName(anaOutBlock.SourceIndex)
        End Set
        Get
            Return blockNo_
        End Get
    End Property

    ''' <summary>
    ''' groupNo is the row of arrSourcesInd shown in the source buttons; lastClicked, lastErrBtn and
    ''' lastVentBtn are the array positions of the currently highlighted button in each button set.
    ''' </summary>
    Private groupNo, lastClicked, lastErrBtn, lastVentBtn As Integer
    ''' <summary>
    ''' Bit mask of unsaved edits: bit 0 source, bit 1 min, bit 2 max, bit 3 range type, bit 4 when
    ''' error, bit 5 when ventilation. Any nonzero value counts as True in the If tests that enable
    ''' Save and prompt on close.
    ''' </summary>
    Private changed As Byte
    Private strGasName As String
    Private strHint As String = ""
    ''' <summary>
    ''' Fore colour that marks a value edited but not yet saved; OnPaint also draws the output frame
    ''' in it.
    ''' </summary>
    Private activeColor As Drawing.Color = Drawing.Color.FromArgb(&H800000)

    ''' <summary>
    ''' Thread that shows the current hint and clears it after a delay; showHint aborts it before
    ''' starting a new one.
    ''' </summary>
    Private hintTh As Thread
    Private UIIndex As Integer

    ''' <summary>
    ''' Working copies of the block's settings, filled by reloadForm and written back only by
    ''' SaveData.
    ''' </summary>
    Private newSource, newRangeType As Integer
    Private newMinValue As Integer
    Private newMaxValue As Integer
    Private newWhenError As Constans.ANAOUTS_BEHAVIOUR
    Private newWhenVentilation As Constans.ANAOUTS_BEHAVIOUR
    Private anaOutBlock As AnaOutsBlock
    Private sourceBlock As measurementBlock

    Private arrSourceBtns(15) As clsButton
    Private arrErrorBtns(1) As clsButton
    Private arrVentilationBtns(3) As clsButton
    ''' <summary>
    ''' One row per source group, holding {first block index, number of blocks}: group 0 is blocks 0
    ''' to 4, group 1 is 5 to 13, group 2 is 14 to 23. Slot substitutions are applied in
    ''' refreshSources.
    ''' </summary>
    Private arrSourcesInd(,) As Integer = New Integer(,) {{0, 5}, {5, 9}, {14, 10}}

    Public AnaOutType As ANAOUT_TYPE

    ''' <summary>
    ''' Shows a message and returns without opening the dialog when the outputs are not connected,
    ''' or when blockNo is outside 40..55 or has no entry in pMeasureBlocks_tmp.
    ''' </summary>
    Public Shared Sub ShowForm(Optional ByVal blockNo As Integer = 40, Optional ByVal type As ANAOUT_TYPE = ANAOUT_TYPE.Current)
        If Not IsAnaOutsConnected Then
            Dim msgBox As mDecisionWindow
            msgBox = New mDecisionWindow(cDecisionWindow.MESSAGE_BOX, _
                cDecisionIco.EXCLAMATION, _
                arrLang.Item("mDecision_016"), _
                arrLang.Item("mDecision_099"), _
                False, , Nothing, Nothing)
            msgBox.ShowDialog()
            msgBox.Dispose()
            Return
        End If

        ' Or evaluates both range tests, and OrElse then skips the array lookup once either range
        ' test is true, so an out-of-range index never reaches pMeasureBlocks_tmp.
        If blockNo < &H28 Or blockNo > &H37 OrElse pMeasureBlocks_tmp(blockNo) Is Nothing Then
            Dim msgBox As mDecisionWindow
            msgBox = New mDecisionWindow(cDecisionWindow.MESSAGE_BOX, _
                cDecisionIco.EXCLAMATION, _
                arrLang.Item("mDecision_016"), _
                arrLang.Item("mDecision_097"), _
                False, , Nothing, Nothing)
            msgBox.ShowDialog()
            msgBox.Dispose()
            Return
        End If

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        ' Voltage outputs start at block 48, so a lower number is raised to it; for example
        ' ShowForm(42, Voltage) opens block 48.
        If type = ANAOUT_TYPE.Voltage And blockNo < &H30 Then
            blockNo = &H30
        End If

        Dim frmAO As New frmAnaOuts
        frmAO.BlockNo = blockNo
        frmAO.AnaOutType = type
        frmAO.ShowDialog()
        frmAO.Dispose()
        frmAO = Nothing
    End Sub

    ''' <summary>
    ''' Hides the base ShowDialog so the controls are filled and the wait cursor is reset before the
    ''' modal loop starts.
    ''' </summary>
    Public Overloads Sub ShowDialog()
        FormShow()
        Me.TopMost = True
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        MyBase.ShowDialog()
    End Sub

    ''' <summary>
    ''' With unsaved edits, asks Yes/No/Cancel through the shared YesNoCancel answer: Yes saves and
    ''' closes, No closes and discards the edits, Cancel keeps the form open.
    ''' </summary>
    Public Sub FormClose(ByVal sender As Object, ByVal e As System.EventArgs)
        If changed Then
            Dim msgBox As mDecisionWindow
            msgBox = New mDecisionWindow(cDecisionWindow.YES_NO_CANCEL, cDecisionIco.EXCLAMATION, _
            Me.Text, arrLang.Item("frmUserPar_025"), False, _
            , Nothing, Nothing)
            msgBox.ShowDialog()
            msgBox.Dispose()

            Select Case YesNoCancel
                Case Constans.Answer.YES
                    SaveData()
                Case Constans.Answer.NO
                Case Constans.Answer.CANCEL
                    Return
            End Select
        End If

        StatusBar.Text = ""
        Me.Close()
    End Sub

#Region "Form prepare"
    Private Sub FormShow()
        Me.reloadForm()        
    End Sub

    ''' <summary>
    ''' Resets every working field and control to the values stored in anaOutBlock and clears
    ''' changed. It is used on show, after a save and after switching blocks.
    ''' </summary>
    Private Sub reloadForm()
        ' Picks the source group that contains the current source. Any other SourceIndex leaves
        ' groupNo at its previous value.
        Select Case anaOutBlock.SourceIndex
            Case 0 To 4 : groupNo = 0
            Case 5 To 13 : groupNo = 1
            Case 14 To 23 : groupNo = 2
        End Select

        newSource = anaOutBlock.SourceIndex
        newRangeType = anaOutBlock.RangeType
        newMinValue = anaOutBlock.RangeMin
        newMaxValue = anaOutBlock.RangeMax
        newWhenError = anaOutBlock.WhenError
        newWhenVentilation = anaOutBlock.WhenVentilation

        changed = 0

        ' refreshSources reads newSource and changed, so it must run after both are set above.
        refreshSources()
        setLabels()

        StatusBar.Text = arrLang.Item("frmAnaOuts_001") & " " & strGasName
        labSource.Text = arrLang.Item("frmAnaOuts_002") & anaOutBlock.Source

        ''''''''''''''''''''''
        '' RANGE
        ''''''''''''''''''''''
        If newRangeType = 0 Then
            ' Range type 0 is the first button (0÷20 mA or 0÷10 V) and any other value is the
            ' second button.
            btnRange1.Active = True
            btnRange1.Font = Font14B
            btnRange2.Active = False
        Else
            btnRange1.Active = False
            btnRange2.Active = True
            btnRange2.Font = Font14B
        End If
        btnRange1.ForeColor = Drawing.Color.Black
        btnRange2.ForeColor = Drawing.Color.Black

        '''''''''''''''''''''
        '' WHEN GAS TOO...
        '''''''''''''''''''''
        For i As Integer = 0 To 3
            ' Only two error buttons exist, so error positions stop at 1 while ventilation
            ' positions run 0 to 3. A button is active when its array position equals the byte
            ' value of the stored setting.
            If i < 2 Then
                If CByte(newWhenError) = i Then
                    Me.arrErrorBtns(i).Active = True
                    Me.arrErrorBtns(i).Font = Me.Font14B
                    lastErrBtn = i
                Else
                    Me.arrErrorBtns(i).Active = False
                    Me.arrErrorBtns(i).Font = Me.Font14
                End If
                Me.arrErrorBtns(i).ForeColor = Drawing.Color.Black
            End If

            If CByte(newWhenVentilation) = i Then
                Me.arrVentilationBtns(i).Active = True
                Me.arrVentilationBtns(i).Font = Me.Font14B
                lastVentBtn = i
            Else
                Me.arrVentilationBtns(i).Active = False
                Me.arrVentilationBtns(i).Font = Me.Font14
            End If
            Me.arrVentilationBtns(i).ForeColor = Drawing.Color.Black
        Next

        '''''''''''''''''''''
        '' PDIF MIN & MAX
        '''''''''''''''''''''        
        Me.labMaxValue.ForeColor = System.Drawing.Color.Black
        ' Min and max are stored as integers scaled by 10^DP of the source unit; for example
        ' RangeMin 125 with DP 1 is shown as 12.5 in the unit's format.
        Me.labMinValue.ForeColor = System.Drawing.Color.Black
        Me.labMinValue.Text = (anaOutBlock.RangeMin / 10 ^ sourceBlock.baseUnit.DP).ToString(sourceBlock.baseUnit.Format)
        Me.labMaxValue.Text = (anaOutBlock.RangeMax / 10 ^ sourceBlock.baseUnit.DP).ToString(sourceBlock.baseUnit.Format)

        '''''''''''''''''''
        '' SAVE BUTTON
        '''''''''''''''''''
        btnSave.Enabled = False

        ' Save stays disabled until an edit handler sets a bit in changed.
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Unit labels follow sourceBlock, so the handlers call this again whenever the source changes.
    ''' Blocks below 48 get mA range captions and the rest get V captions.
    ''' </summary>
    Private Sub setLabels()
        labMin.Text = arrLang.Item("frmAnaOuts_005") & "[" & sourceBlock.baseUnit.Name & "]"
        labMax.Text = arrLang.Item("frmAnaOuts_006") & "[" & sourceBlock.baseUnit.Name & "]"

        If blockNo_ < &H30 Then
            btnRange1.Text = "0÷20" & ChrW(13) & ChrW(10) & "[mA]"
            btnRange2.Text = "4÷20" & ChrW(13) & ChrW(10) & "[mA]"
        Else
            btnRange1.Text = "0÷10" & ChrW(13) & ChrW(10) & "[V]"
            btnRange2.Text = "0÷5" & ChrW(13) & ChrW(10) & "[V]"
        End If
    End Sub

    ''' <summary>
    ''' Fills the 16 source slots from the current group. Slots beyond the group's count are blanked
    ''' and hidden, and a slot whose measurement block is missing is disabled.
    ''' </summary>
    Private Sub refreshSources()
        Dim tmpBlockNo As Integer

        For i As Integer = 0 To arrSourceBtns.Length - 1
            If i < arrSourcesInd(groupNo, 1) Then
                ' Block index of this slot is the group start plus the slot; for example group 1,
                ' slot 3 gives block 8.
                tmpBlockNo = arrSourcesInd(groupNo, 0) + i
                ' Blocks 1 and 23 are shown and selected as 98 and 119 instead.
                If tmpBlockNo = 1 Then tmpBlockNo = 98
                If tmpBlockNo = 23 Then tmpBlockNo = 119

                arrSourceBtns(i).Text = getBlockName(tmpBlockNo)

                If pMeasureBlocks(tmpBlockNo) Is Nothing Then
                    arrSourceBtns(i).Disabled = True
                Else
                    arrSourceBtns(i).Disabled = False
                End If

                If tmpBlockNo = newSource Then
                    arrSourceBtns(i).Active = True
                    arrSourceBtns(i).Font = Font18B
                    lastClicked = i
                    ' While edits are pending, the selected button keeps its current colour, so an
                    ' unsaved source choice stays marked after scrolling groups.
                    If changed = 0 Then
                        arrSourceBtns(i).ForeColor = Drawing.Color.Black
                    End If
                Else
                    arrSourceBtns(i).Active = False
                    arrSourceBtns(i).Font = Font18
                    arrSourceBtns(i).ForeColor = Drawing.Color.Black
                End If
                ' Packs the slot in the top byte and the block index in the low bits; slot 3 with
                ' block 17 gives 50331665, which sourceSelect splits back into 3 and 17.
                arrSourceBtns(i).Index = (i << 24) Or tmpBlockNo
                arrSourceBtns(i).Visible = True
            Else
                arrSourceBtns(i).Text = ""
                arrSourceBtns(i).Visible = False
            End If
        Next
    End Sub

    ''' <summary>
    ''' Steps to the previous source group and wraps from the first to the last.
    ''' </summary>
    Private Sub scrollGroupLeft(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSourceLeft.Click
        If groupNo = 0 Then
            groupNo = arrSourcesInd.GetLength(0) - 1
        Else
            groupNo -= 1
        End If
        ' & binds looser than +, so group 1 reads key "frmDispConfig_002".
        labSourceType.Text = arrLang.Item("frmDispConfig_00" & groupNo + 1)

        refreshSources()
    End Sub

    ''' <summary>
    ''' Steps to the next source group and wraps from the last to the first.
    ''' </summary>
    Private Sub scrollGroupRight(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSourceRight.Click
        If groupNo = arrSourcesInd.GetLength(0) - 1 Then
            groupNo = 0
        Else
            groupNo += 1
        End If
        labSourceType.Text = arrLang.Item("frmDispConfig_00" & groupNo + 1)

        refreshSources()
    End Sub

    ''' <summary>
    ''' Makes the pressed slot the new source. Bit 0 of changed is set only when that source differs
    ''' from the saved SourceIndex.
    ''' </summary>
    Private Sub sourceSelect(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim pressedBtn As clsButton = CType(sender, clsButton)
        Dim oldInd As Integer = pressedBtn.Index >> 24
        Dim newInd As Integer = pressedBtn.Index And 65535

        ' Pressing the already selected source just keeps it active.
        If newInd = newSource Then
            pressedBtn.Active = True
            Return
        End If

        ' The previous slot is deactivated only when it is a different slot from the pressed one.
        If oldInd <> lastClicked Then
            arrSourceBtns(lastClicked).Active = False
        End If
        arrSourceBtns(lastClicked).ForeColor = Drawing.Color.Black
        arrSourceBtns(lastClicked).Font = Font18

        If anaOutBlock.SourceIndex <> newInd Then
            pressedBtn.ForeColor = activeColor
            changed = changed Or &B1
        Else
            changed = changed And &B11111110
        End If
        pressedBtn.Font = Font18B

        newSource = newInd
        lastClicked = oldInd

        ' Switching sourceBlock changes the unit name, DP and format used by the min/max labels,
        ' their editors and SaveData.
        sourceBlock = GlobalVariables.pMeasureBlocks(newSource)
        setLabels()
        showHint(getBlockInfo(newSource))

        If changed Then
            btnSave.Enabled = True
        Else
            btnSave.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Edits the range minimum through the numeric keyboard and sets bit 1 of changed when the
    ''' scaled value differs from the stored RangeMin.
    ''' </summary>
    Private Sub minEdit(ByVal sender As Object, ByVal e As System.EventArgs) Handles labMinValue.Click
        Dim newValue As NumKbdResult
        Dim minValue As Single = 0

        ' Base units with PhotonCode 2 or 7 allow a minimum down to -1000; all others start at 0.
        If sourceBlock.baseUnit.PhotonCode = 2 Or sourceBlock.baseUnit.PhotonCode = 7 Then
            minValue = -1000
        End If

        newValue = frmKeybordNum.EditNumber(Me.labMinValue.Text, _
                        minValue, 20000, sourceBlock.name & " - min", sourceBlock.baseUnit.Name, sourceBlock.baseUnit.Format, True, False, arrLang.Item("frmAnaOuts_022"))

        ' A cancelled edit leaves the label, the working value and changed untouched.
        If newValue.canceled Then Return

        labMinValue.Text = newValue.number

        ' Scales the typed value to the stored integer form; "12.5" with DP 1 gives 125.
        newMinValue = Val(newValue.number) * (10 ^ sourceBlock.baseUnit.DP)
        If anaOutBlock.RangeMin <> newMinValue Then
            labMinValue.ForeColor = activeColor
            labMinValue.Font = Font18B
            changed = changed Or &B10
        Else
            changed = changed And &B11111101
            labMinValue.ForeColor = Drawing.Color.Black
            labMinValue.Font = Font18B
        End If

        If changed Then
            btnSave.Enabled = True
        Else
            btnSave.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Same as minEdit for the maximum, with a fixed lower bound of 0 and bit 2 of changed.
    ''' </summary>
    Private Sub maxEdit(ByVal sender As Object, ByVal e As System.EventArgs) Handles labMaxValue.Click
        Dim newValue As NumKbdResult

        newValue = frmKeybordNum.EditNumber(Me.labMaxValue.Text, _
                        0, 20000, sourceBlock.name & " - max", sourceBlock.baseUnit.Name, sourceBlock.baseUnit.Format, True, False, arrLang.Item("frmAnaOuts_023"))

        If newValue.canceled Then Return

        labMaxValue.Text = newValue.number

        newMaxValue = Val(newValue.number) * (10 ^ sourceBlock.baseUnit.DP)
        If anaOutBlock.RangeMax <> newMaxValue Then
            labMaxValue.ForeColor = activeColor
            labMaxValue.Font = Font18B
            changed = changed Or &B100
        Else
            changed = changed And &B11111011
            labMaxValue.ForeColor = Drawing.Color.Black
            labMaxValue.Font = Font18B
        End If

        If changed Then
            btnSave.Enabled = True
        Else
            btnSave.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Selects range type 0 or 1 from the pressed range button and builds a hint by filling
    ''' {$MIN_VALUE} and {$MAX_VALUE} with the current labels and unit. The template key depends on
    ''' the pressed button and on whether the output is a current output.
    ''' </summary>
    Private Sub setRangeType(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim tmpBtn As clsButton = CType(sender, clsButton)
        Dim msg As String

        If tmpBtn.Name.Equals("btnRange1") Then

            If anaOutBlock.IsCurrentOutput Then
                msg = arrLang.Item("frmAnaOuts_018").ToString().Replace("{$MIN_VALUE}", labMinValue.Text & sourceBlock.baseUnit.Name)
                msg = msg.Replace("{$MAX_VALUE}", labMaxValue.Text & sourceBlock.baseUnit.Name)
            Else
                msg = arrLang.Item("frmAnaOuts_020").ToString().Replace("{$MIN_VALUE}", labMinValue.Text & sourceBlock.baseUnit.Name)
                msg = msg.Replace("{$MAX_VALUE}", labMaxValue.Text & sourceBlock.baseUnit.Name)
            End If

            ' When the button is not active on entry, it is only activated and the hint shown.
            ' newRangeType and changed are left as they were.
            If Not tmpBtn.Active Then
                tmpBtn.Active = True
                showHint(msg)
                Return
            Else
                Me.btnRange2.ForeColor = Drawing.Color.Black
                Me.btnRange2.Active = False
                Me.btnRange2.Font = Font14
                newRangeType = 0
            End If
        Else '==> btnRange2
            If anaOutBlock.IsCurrentOutput Then
                msg = arrLang.Item("frmAnaOuts_019").ToString().Replace("{$MIN_VALUE}", labMinValue.Text & sourceBlock.baseUnit.Name)
                msg = msg.Replace("{$MAX_VALUE}", labMaxValue.Text & sourceBlock.baseUnit.Name)
            Else
                msg = arrLang.Item("frmAnaOuts_021").ToString().Replace("{$MIN_VALUE}", labMinValue.Text & sourceBlock.baseUnit.Name)
                msg = msg.Replace("{$MAX_VALUE}", labMaxValue.Text & sourceBlock.baseUnit.Name)
            End If

            If Not tmpBtn.Active Then
                tmpBtn.Active = True
                showHint(msg)
                Return
            Else
                btnRange1.Active = False
                btnRange1.ForeColor = Drawing.Color.Black
                btnRange1.Font = Font14
                newRangeType = 1
            End If
        End If

        ' Bit 3 of changed tracks whether the chosen range type differs from the stored one.
        If anaOutBlock.RangeType <> newRangeType Then
            changed = changed Or &B1000
            tmpBtn.Font = Font14B
            tmpBtn.ForeColor = activeColor
        Else
            changed = changed And &B11110111
            tmpBtn.ForeColor = Drawing.Color.Black
            tmpBtn.Font = Font14B
        End If

        showHint(msg)

        If changed Then
            btnSave.Enabled = True
        Else
            btnSave.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' The button's Index must equal its array position, because it is compared with lastErrBtn,
    ''' with the stored WhenError and written as the new value.
    ''' </summary>
    Private Sub setWhenError(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim tmpBtn As clsButton = CType(sender, clsButton)

        ' Re-pressing the current choice only shows its hint again; keys run "frmAnaOuts_016" for
        ' position 0 and "frmAnaOuts_017" for position 1.
        If tmpBtn.Index = lastErrBtn Then
            tmpBtn.Active = True

            '''''''''
            '' Hint
            Me.showHint(arrLang.Item("frmAnaOuts_0" & (16 + lastErrBtn).ToString))
            Return
        End If

        arrErrorBtns(lastErrBtn).Active = False
        arrErrorBtns(lastErrBtn).ForeColor = Drawing.Color.Black
        arrErrorBtns(lastErrBtn).Font = Font14

        ' Bit 4 of changed tracks whether the choice differs from the stored WhenError.
        If anaOutBlock.WhenError <> tmpBtn.Index Then
            tmpBtn.ForeColor = activeColor
            changed = changed Or &B10000
        Else
            changed = changed And &B11101111
        End If

        tmpBtn.Font = Font14B
        lastErrBtn = tmpBtn.Index

        newWhenError = tmpBtn.Index

        '''''''''
        '' Hint
        Me.showHint(arrLang.Item("frmAnaOuts_0" & (16 + lastErrBtn).ToString))

        If changed Then
            btnSave.Enabled = True
        Else
            btnSave.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Works like setWhenError over four buttons, with bit 5 of changed and hint keys
    ''' "frmAnaOuts_012" to "frmAnaOuts_015".
    ''' </summary>
    Private Sub setWhenVentilation(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim tmpBtn As clsButton = CType(sender, clsButton)

        If tmpBtn.Index = lastVentBtn Then
            tmpBtn.Active = True

            '''''''''
            '' Hint
            Me.showHint(arrLang.Item("frmAnaOuts_0" & (12 + lastVentBtn).ToString))
            Return
        End If

        arrVentilationBtns(lastVentBtn).Active = False
        arrVentilationBtns(lastVentBtn).ForeColor = Drawing.Color.Black
        arrVentilationBtns(lastVentBtn).Font = Font14

        ' Bit 5 of changed tracks whether the choice differs from the stored WhenVentilation.
        If anaOutBlock.WhenVentilation <> tmpBtn.Index Then
            tmpBtn.ForeColor = activeColor
            changed = changed Or &B100000
        Else
            changed = changed And &B11011111
        End If

        tmpBtn.Font = Font14B
        lastVentBtn = tmpBtn.Index

        newWhenVentilation = tmpBtn.Index

        '''''''''
        '' Hint
        Me.showHint(arrLang.Item("frmAnaOuts_0" & (12 + lastVentBtn).ToString))

        If changed Then
            btnSave.Enabled = True
        Else
            btnSave.Enabled = False
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Save button handler: when the outputs are disconnected, it reports this and closes without
    ''' saving.
    ''' </summary>
    Private Sub SaveData(ByVal sender As Object, ByVal e As EventArgs)
        If Not IsAnaOutsConnected Then
            Dim msgBox As mDecisionWindow
            msgBox = New mDecisionWindow(cDecisionWindow.MESSAGE_BOX, _
                cDecisionIco.EXCLAMATION, _
                Me.Text, _
                arrLang.Item("frmAnaOuts_024"), False, , Nothing, Nothing)
            msgBox.ShowDialog()
            msgBox.Dispose()
            ' Clearing changed first stops FormClose from asking to save.
            changed = 0
            FormClose(sender, e)

            Return
        End If

        Me.SaveData()
    End Sub

    ''' <summary>
    ''' Copies the working values into anaOutBlock, passes them to pCom, stores them for the active
    ''' user, then reloads the form. The reload clears changed and disables Save.
    ''' </summary>
    Private Sub SaveData()
        Dim anaOutNo As Integer
        Dim tmpValue As Single

        anaOutBlock.SourceIndex = newSource
        anaOutBlock.Source = getBlockName(newSource)

        ''''''''''''''
        '' RANGE
        ''''''''''''''
        tmpValue = Val(labMaxValue.Text.Replace(",", "."))
        ' Val reads only '.' as the decimal separator, hence the comma replacement. Values are
        ' rescaled by 10^DP of the currently selected source.
        anaOutBlock.RangeMax = tmpValue * (10 ^ sourceBlock.baseUnit.DP)

        tmpValue = Val(labMinValue.Text.Replace(",", "."))
        anaOutBlock.RangeMin = tmpValue * (10 ^ sourceBlock.baseUnit.DP)

        ' Range is derived from the scaled values; for example max 500 and min 100 give 400.
        anaOutBlock.Range = anaOutBlock.RangeMax - anaOutBlock.RangeMin

        anaOutBlock.RangeType = newRangeType

        ''''''''''''''''
        '' ON FAILURE
        ''''''''''''''''
        anaOutBlock.WhenError = newWhenError
        ' Signal limits are stored multiplied by 1000: current type 0 is 0 and 20000, type 1 is
        ' 4000 and 16000; voltage starts at 0 with range 10000 for type 0 and 5000 for type 1.
        anaOutBlock.WhenVentilation = newWhenVentilation

        '''''''''''''''''''''''''''
        '' Min & max signal value
        '''''''''''''''''''''''''''
        If anaOutBlock.IsCurrentOutput Then
            If newRangeType = 0 Then
                anaOutBlock.OutputMinSignal = 0
                anaOutBlock.OutputSignalRange = 20 * (10 ^ 3)
            Else
                anaOutBlock.OutputMinSignal = 4 * (10 ^ 3)
                anaOutBlock.OutputSignalRange = 16 * (10 ^ 3)
            End If
        Else
            anaOutBlock.OutputMinSignal = 0
            If newRangeType = 0 Then
                anaOutBlock.OutputSignalRange = 10 * (10 ^ 3)
            Else
                anaOutBlock.OutputSignalRange = 5 * (10 ^ 3)
            End If
        End If

        ''''''''''''''
        '' SEND DATA
        ''''''''''''''
        If GlobalVariables.pMeasureBlocks(newSource) IsNot Nothing Then
            ' The LED mask has one bit per output position; UIIndex 9 sets bit value 512. When the
            ' source block is missing, the output value is zeroed and its bit cleared.
            GlobalVariables.AnaOut_LedsOn = GlobalVariables.AnaOut_LedsOn Or CUInt(2 ^ (UIIndex Mod 16))
        Else
            GlobalVariables.pCom.AnaOuts_SetAnaout(UIIndex, 0, Constans.ANAOUTS_VALUE_UNIT.digs, False, Nothing)
            GlobalVariables.AnaOut_LedsOn = GlobalVariables.AnaOut_LedsOn And (Not CUInt(2 ^ (UIIndex Mod 16)))
        End If

        ' Stores the edited block back in the shared table so other readers see the new settings.
        GlobalVariables.pMeasureBlocks(blockNo_) = anaOutBlock

        ''save data to mph_database.sdf
        Dim tmpId As Integer = CInt(clsDataBase.mGetField(clsDataBase.TableName.AnaOutSettings, "AO_ID", "AO_UID=" & ActiveUserID & " AND AO_SID=0", ""))
        ' Updates the user's existing AnaOutSettings row (AO_SID=0) when one is found, otherwise
        ' inserts one. Column names carry the block number, for example AO_40_SOURCE for block 40.
        If tmpId > 0 Then
            clsDataBase.mSaveRecord(clsDataBase.TableName.AnaOutSettings, _
                "AO_" & blockNo_ & "_SOURCE, AO_" & blockNo_ & "_MINRANGE, AO_" & blockNo_ & "_MAXRANGE, " & _
                "AO_" & blockNo_ & "_RANGE_TYPE, AO_" & blockNo_ & "_WHEN_ERROR, AO_" & blockNo_ & "_WHEN_VENTILATION", _
                newSource.ToString & "," & anaOutBlock.RangeMin.ToString & "," & anaOutBlock.RangeMax.ToString & "," & newRangeType.ToString & "," & CByte(newWhenError) & "," & CByte(newWhenVentilation), "AO_ID=" & tmpId)
        Else
            clsDataBase.mAddRecord(clsDataBase.TableName.AnaOutSettings, _
                "AO_UID,AO_" & blockNo_ & "_SOURCE, AO_" & blockNo_ & "_MINRANGE, AO_" & blockNo_ & "_MAXRANGE, " & _
                "AO_" & blockNo_ & "_RANGE_TYPE, AO_" & blockNo_ & "_WHEN_ERROR, AO_" & blockNo_ & "_WHEN_VENTILATION", _
                ActiveUserID & "," & newSource.ToString & "," & anaOutBlock.RangeMin.ToString & "," & anaOutBlock.RangeMax.ToString & "," & newRangeType.ToString & "," & CByte(newWhenError) & "," & CByte(newWhenVentilation))
        End If

        anaOutNo = 22

        ' Addresses 0 to 3 map to 22, 4 to 7 to 23, 8 to 11 to 24 and 12 to 15 to 25; address Mod
        ' 4 gives the position within that group.
        If anaOutBlock.address < 4 Then
            anaOutNo = 22
        ElseIf anaOutBlock.address < 8 Then
            anaOutNo = 23
        ElseIf anaOutBlock.address < 12 Then
            anaOutNo = 24
        ElseIf anaOutBlock.address < 16 Then
            anaOutNo = 25
        End If
        pCom.Save1BToEE(0, anaOutNo, anaOutBlock.address Mod 4, newRangeType, clsCom.TRANSMISSION_ROUTE.CS2_CT_ANO, True, Nothing)

        ''''''''''''''''
        '' RELOAD
        ''''''''''''''''
        reloadForm()

        ' The buffers are locked on pBuffers while they are rebuilt from the new settings.
        Monitor.Enter(pBuffers)
        pBuffers.refreshAnaOutsBuffers()        
        Monitor.Exit(pBuffers)
    End Sub

#Region "SNAPSHot"
    ''' <summary>
    ''' Takes a snapshot of the form with the "device" target.
    ''' </summary>
    Private Sub SnapShotMe(ByVal sender As Object, ByVal e As EventArgs)
        SnapShot("device", Nothing)
    End Sub

    ''' <summary>
    ''' The PrintScreen key takes a snapshot with the "pendrive" target.
    ''' </summary>
    Private Sub frmMain_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case System.Windows.Forms.Keys.Snapshot
                SnapShot("pendrive", Nothing)
        End Select
    End Sub
#End Region

#Region "Current/voltage show"
    ''' <summary>
    ''' A click inside the strip X 394..624, Y 67..100 switches to another output of the same type,
    ''' after the same save prompt as FormClose; Cancel keeps the current block.
    ''' </summary>
    Private Sub changeOut(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Click
        If MousePosition.Y >= 67 And MousePosition.Y <= 100 And MousePosition.X >= 394 And MousePosition.X <= 624 Then
            Dim currentX As Integer = MousePosition.X

            If changed Then
                Dim msgBox As mDecisionWindow
                msgBox = New mDecisionWindow(cDecisionWindow.YES_NO_CANCEL, cDecisionIco.EXCLAMATION, _
                Me.Text, arrLang.Item("frmUserPar_025"), False, , Nothing, Nothing)
                msgBox.ShowDialog()
                msgBox.Dispose()

                Select Case YesNoCancel
                    Case Constans.Answer.YES
                        SaveData()
                    Case Constans.Answer.NO
                    Case Constans.Answer.CANCEL
                        Return
                End Select
            End If

            For i As Integer = 0 To 7
                ' The first i whose boundary 423 + 29*i exceeds X wins; X 460 fails 423 and 452
                ' and stops at 481, giving i 2. The last boundary, 626, covers the rest of the
                ' strip.
                If currentX < (423 + 29 * i) Then
                    BeepShort()

                    ' The BlockNo setter recomputes UIIndex as BlockNo - 40, matching the value
                    ' set just before it.
                    Select Case AnaOutType
                        Case ANAOUT_TYPE.Current
                            UIIndex = i
                            BlockNo = &H28 + i
                            reloadForm()
                        Case ANAOUT_TYPE.Voltage
                            UIIndex = i + &H8
                            BlockNo = &H30 + i
                            reloadForm()
                    End Select

                    Exit Sub
                End If
            Next
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Only the newest hint may run: the previous thread is aborted so its delayed clear cannot
    ''' wipe this text.
    ''' </summary>
    Private Sub showHint(ByVal hint As String)
        strHint = hint

        If hintTh IsNot Nothing Then
            hintTh.Abort()
        End If

        hintTh = New Thread(New ThreadStart(AddressOf Me.hintTick))
        hintTh.Start()
    End Sub

    Private Sub setHint(ByVal hint As String)
        ' Trims the text to fit 322 pixels in the label's font.
        Me.lblInfo.Text = textPart(hint, Me.lblInfo.Font, 322)
    End Sub

    ''' <summary>
    ''' Runs off the UI thread, so label updates go through Invoke.
    ''' </summary>
    Private Sub hintTick()
        Dim tmp As Integer = 1
        Dim hintDlg As New GlobalVariables.Dlg_StrArg(AddressOf Me.setHint)
        Try
            Me.Invoke(hintDlg, New Object() {strHint})

            ' tmp runs 2 to 16, giving 15 sleeps of 250 ms, so a hint stays about 3.75 s.
            Do
                tmp += 1
                Thread.Sleep(250)
            Loop While tmp < 16

            Me.Invoke(hintDlg, New Object() {""})
            ' Clears hintTh only when it still refers to this thread, so the reference of a newer
            ' hint thread is kept.
            Interlocked.CompareExchange(hintTh, Nothing, Thread.CurrentThread)
        Catch err As Exception
            ' Helps to avoid some strange exceptions which appear weekly. 
            ' The exceptions will be catch if Me.Invoke is called when the
            ' form is already destroyed.
        End Try
    End Sub

    ''' <summary>
    ''' Frames the output's position in the background strip, picked by address Mod 8; for example
    ''' address 10 gives 2 and x 453.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)

        Dim tmpX As Integer
        Select Case (anaOutBlock.address Mod 8)
            Case 0 : tmpX = 395
            Case 1 : tmpX = 424
            Case 2 : tmpX = 453
            Case 3 : tmpX = 483
            Case 4 : tmpX = 512
            Case 5 : tmpX = 541
            Case 6 : tmpX = 570
            Case 7 : tmpX = 600
        End Select

        Using framePen As New Pen(activeColor, 2)
            e.Graphics.DrawRectangle(framePen, tmpX, 17, 23, 33)
        End Using
    End Sub

    ''' <summary>
    ''' The background bitmap is drawn at the origin over the default background.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaintBackground(e)
        e.Graphics.DrawImage(clsResources.getBitmap("frm_AnaOuts_bg"), 0, 0)
    End Sub
End Class
