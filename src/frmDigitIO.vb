' Lets the operator edit the settings of eight digital inputs and eight digital outputs on local
' copies, and writes them back to the shared global arrays, the device and the database only on
' save. FormShow copies the global settings into the local arrays and records which button matches
' each channel. Each click handler changes only the local copy of the selected channel (ioNumber)
' and then calls LoadData, which redraws the buttons and calls CheckChanges. CheckChanges compares
' the copy with the globals, colours edited values red and keeps a per-channel bitmask of unsaved
' edits. saveData copies everything back under a lock, sends a signal mask to the device and
' stores one database row.
Imports mPhoton_S.clsDigitIO
Imports mPhoton_S.GlobalVariables
Imports mPhoton_S.modMain
Imports mPhoton_S.Constans
Imports mPhoton_S.clsDataBase
Imports mPhoton_S.clsResources

Public Class frmDigitIO
    Private fntHeader, fntContent, fntInfo As Font
    ''' <summary>
    ''' A button's Index is its position in visibleInFunctions or visibleOutSignals, so the click
    ''' handlers turn it straight into an enum value.
    ''' </summary>
    Private functionsBtns(), signalsBtns() As clsButton
    ''' <summary>
    ''' Two buttons whose Index is the input polarity value, 0 or 1.
    ''' </summary>
    Private polarityBtns(1) As clsButton
    ''' <summary>
    ''' Only these functions get buttons. The order defines the mapping from button index to
    ''' function, so reordering this array changes which function each button selects.
    ''' </summary>
    Private visibleInFunctions() As DigIOFunction = {DigIOFunction.Start_signal, DigIOFunction.Stop_signal, DigIOFunction.Tightness_test, DigIOFunction.Stop_pump, DigIOFunction.Zero_sensors}
    Private visibleOutSignals() As DigIOSignals = {DigIOSignals.Photon_ready, DigIOSignals.Ventilation, DigIOSignals.Measurements, DigIOSignals.Leakage_Test_Passed, DigIOSignals.Flow2low, DigIOSignals.Error_, DigIOSignals.TurnOff, DigIOSignals.Trigger}
    ''' <summary>
    ''' Bitmask of channels with unsaved edits. Bits 0 to 7 are inputs 0 to 7 and bits 8 to 15 are
    ''' outputs 0 to 7. For example, edited input 3 and output 3 give 8 + 2048 = 2056.
    ''' </summary>
    Private saveChanges As Integer
    Private clrParametryTlo As Color = Color.FromArgb(&HB0, &HB5, &HB5)
    Private clrParametryTloEdit As Color = Color.FromArgb(&HD6, &HDC, &HDD)
    ''' <summary>
    ''' Working copies of the global settings. All edits land here until saveData copies them back.
    ''' </summary>
    Private arrDigInSettings(7) As clsDigitIO
    Private arrDigOutSettings(7) As clsDigitIO
    ''' <summary>
    ''' Selected button index for each channel, kept separately because a channel's function or
    ''' signal may not appear in the visible list.
    ''' </summary>
    Private arrActiveFuncBtns(7) As Integer
    Private arrActiveSignBtns(7) As Integer

    Public ioNumber As Integer
    Public ioType As DigIO_Type
    Public triggerSrcUnit As Unit

    Public Sub New()
        MyBase.New() 'call form designer
        fntHeader = FontFromLogFont(Font_28px_normal)
        fntContent = FontFromLogFont(Font_20px_normal)
        fntInfo = FontFromLogFont(Font_14px_italic)
        ' The button arrays are sized from the visible lists before InitializeComponent runs.
        ReDim functionsBtns(visibleInFunctions.Length - 1)
        ReDim signalsBtns(visibleOutSignals.Length - 1)
        Me.InitializeComponent()
    End Sub

    Public Overloads Sub ShowDialog()
        Try
            ' FormShow must run before the base ShowDialog so that the local copies exist before
            ' any handler indexes them.
            StatusBar.Text = Me.Text : FormShow() : Me.TopMost = True : MyBase.ShowDialog()
        Catch ex As Exception
        Finally
        End Try
    End Sub

    Public Sub btnFunction_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim id As Integer = CType(sender, clsButton).Index
        ' Stores the button index for highlighting, and stores the mapped enum value as the actual
        ' setting.
        arrActiveFuncBtns(Me.ioNumber) = id
        arrDigInSettings(Me.ioNumber).IOFunction = visibleInFunctions(id)
        LoadData()
    End Sub

    Public Sub btnPolarity_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The button Index (0 or 1) is used directly as the polarity value.
        arrDigInSettings(Me.ioNumber).IOPolarity = CType(sender, clsButton).Index
        LoadData()
    End Sub

    Public Sub btnSignal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim id As Integer = CType(sender, clsButton).Index
        arrActiveSignBtns(Me.ioNumber) = id
        arrDigOutSettings(Me.ioNumber).IOSignal = visibleOutSignals(id)
        LoadData()
    End Sub

    Private Sub cbIOtype_Changed(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Layout is suspended so that switching between the input panels and the output panel
        ' happens in one layout pass.
        Me.SuspendLayout()
        ' Index 0 means the channel is shown as an input and any other index as an output. The
        ' type is written only into the copy that matches the choice.
        If Me.cbIOtype.SelectedIndex = 0 Then
            Me.OutputsPanel.Visible = False
            Me.InputsPanel_1.Visible = True
            Me.InputsPanel_2.Visible = True
            arrDigInSettings(Me.ioNumber).IOType = DigIO_Type.DigInput
        Else
            Me.OutputsPanel.Visible = True
            Me.InputsPanel_1.Visible = False
            Me.InputsPanel_2.Visible = False
            arrDigOutSettings(Me.ioNumber).IOType = DigIO_Type.DigOutput
        End If
        LoadData()
        Me.ResumeLayout(False)
    End Sub

    Private Sub cbIOnumber_Changed(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The combo box index is used directly as the channel number 0 to 7, which all the arrays
        ' are indexed by.
        Me.ioNumber = Me.cbIOnumber.SelectedIndex
        LoadData()
    End Sub

    Public Sub picOutPol_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Xor 1 toggles the polarity between 0 and 1. For example, 1 Xor 1 = 0.
        arrDigOutSettings(Me.ioNumber).IOPolarity = arrDigOutSettings(Me.ioNumber).IOPolarity Xor 1
        LoadData()
    End Sub

    Public Sub txtSrcV1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim measValue As Single, Max, Min As Single
        Dim id As Integer
        Dim kbdResult As NumKbdResult
        ' The dialog opens only when the trigger source has a measure block. triggerSrcUnit was
        ' set from that block by the last LoadData.
        id = arrDigOutSettings(Me.ioNumber).IOTriggerSrc
        If GlobalVariables.pMeasureBlocks(id) Is Nothing Then Exit Sub
        ' Trigger levels are stored as integers scaled by 10^DP. With DP = 1, a stored 235 is
        ' edited as 23.5.
        measValue = arrDigOutSettings(Me.ioNumber).IOTriggerV1 / (10 ^ Me.triggerSrcUnit.DP)
        ' The allowed range depends on the unit's PhotonCode: 0 gives 0 to 20000, 1 gives 0 to
        ' 100, and any other code gives -10000 to 10000.
        If Me.triggerSrcUnit.PhotonCode = 0 Or Me.triggerSrcUnit.PhotonCode = 1 Then Min = 0 Else Min = -10000.0F
        If Me.triggerSrcUnit.PhotonCode = 0 Then Max = 20000.0F Else If Me.triggerSrcUnit.PhotonCode = 1 Then Max = 100.0F Else Max = 10000.0F
        kbdResult = frmKeybordNum.EditNumber(measValue.ToString(), Min, Max, Me.lblSrcV1.Text, Me.triggerSrcUnit.Name, Me.triggerSrcUnit.Format, True, False, "")
        If kbdResult.canceled = True Then Exit Sub
        ' Scales the typed value back to the stored integer. Entering 23.5 with DP = 1 stores 235.
        arrDigOutSettings(Me.ioNumber).IOTriggerV1 = CInt(Val(kbdResult.number) * 10 ^ Me.triggerSrcUnit.DP)
        txtSrcV1.Text = (arrDigOutSettings(Me.ioNumber).IOTriggerV1 / (10 ^ Me.triggerSrcUnit.DP)).ToString() & Me.triggerSrcUnit.Name
        LoadData()
    End Sub

    Public Sub txtSrcV2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim measValue As Single, Max, Min As Single
        Dim id As Integer
        Dim kbdResult As NumKbdResult
        ' Same as txtSrcV1_Click, but for the second trigger level.
        id = arrDigOutSettings(Me.ioNumber).IOTriggerSrc
        If GlobalVariables.pMeasureBlocks(id) Is Nothing Then Exit Sub
        measValue = arrDigOutSettings(Me.ioNumber).IOTriggerV2 / (10 ^ Me.triggerSrcUnit.DP)
        If Me.triggerSrcUnit.PhotonCode = 0 Or Me.triggerSrcUnit.PhotonCode = 1 Then Min = 0 Else Min = -10000.0F
        If Me.triggerSrcUnit.PhotonCode = 0 Then Max = 20000.0F Else If Me.triggerSrcUnit.PhotonCode = 1 Then Max = 100.0F Else Max = 10000.0F
        kbdResult = frmKeybordNum.EditNumber(measValue.ToString(), Min, Max, Me.lblSrcV2.Text, Me.triggerSrcUnit.Name, Me.triggerSrcUnit.Format, True, False, "")
        If kbdResult.canceled = True Then Exit Sub
        ' Scales the entry back to the stored integer, using the same rule as the first level.
        arrDigOutSettings(Me.ioNumber).IOTriggerV2 = CInt(Val(kbdResult.number) * 10 ^ Me.triggerSrcUnit.DP)
        txtSrcV2.Text = (arrDigOutSettings(Me.ioNumber).IOTriggerV2 / (10 ^ Me.triggerSrcUnit.DP)).ToString() & Me.triggerSrcUnit.Name
        LoadData()
    End Sub

    Public Sub txtTriggerSrc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim win As New frmDispConfig

        ' The dialog starts on the current source. Whatever NewVariableID holds after it closes
        ' becomes the new source, and the form is disposed only after that value is read.
        win.VariableID = arrDigOutSettings(Me.ioNumber).IOTriggerSrc
        win.TopMost = True : win.ShowDialog()

        arrDigOutSettings(Me.ioNumber).IOTriggerSrc = win.NewVariableID : win.Dispose()
        LoadData()
    End Sub

    Public Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' saveData resets saveChanges, and the following LoadData then clears the red marks and
        ' disables the save button.
        saveData(True)
        LoadData()
    End Sub

    Private Sub FormClose(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Only asks when some channel bit is set. Saves only on a YES answer, read from
        ' YesNoCancel after the decision window closes.
        If saveChanges > 0 Then
            Dim win As New mDecisionWindow(cDecisionWindow.YES_NO_CANCEL, cDecisionIco.EXCLAMATION, Me.Text, arrLang("frmUserPar_025"), False, clsLabel2.TextAlignType.MiddleCenter, Nothing, Nothing)
            win.ShowDialog() : win.Dispose()
            If YesNoCancel = Answer.YES Then saveData(True)
        End If
        StatusBar.Text = ""
        Me.Close()
    End Sub

    Private Sub SnapShotMe(ByVal sender As Object, ByVal e As System.EventArgs)
        modMain.SnapShot("device", Nothing)
    End Sub

    Private Sub frmMain_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyCode
            Case Keys.Snapshot : modMain.SnapShot("pendrive", Nothing)
        End Select
    End Sub

    Private Sub FormShow()
        For i As Integer = 0 To 7
            ' Copies are made so that edits do not touch the shared settings before saving.
            arrDigInSettings(i) = Copy(GlobalVariables.arrDigitInputs(i))
            arrDigOutSettings(i) = Copy(GlobalVariables.arrDigitOutputs(i))

            ' If a channel's function is not in the visible list, its button index is not
            ' overwritten. On the first show that leaves button 0.
            For j As Integer = 0 To Me.visibleInFunctions.Length - 1
                If arrDigInSettings(i).IOFunction = Me.visibleInFunctions(j) Then arrActiveFuncBtns(i) = j
            Next
            For k As Integer = 0 To Me.visibleOutSignals.Length - 1
                If arrDigOutSettings(i).IOSignal = Me.visibleOutSignals(k) Then arrActiveSignBtns(i) = k
            Next
        Next
        ' The form always opens on the inputs view.
        Me.cbIOtype.SelectedIndex = 0
    End Sub

    Private Sub saveData(Optional ByVal verbose As Boolean = True)
        Dim query As String = ""
        Dim values As String = ""
        ' The global input array is locked while it is cleared and refilled, so code that locks
        ' the same array never sees it half written.
        SyncLock GlobalVariables.arrDigitInputs
            Array.Clear(GlobalVariables.arrDigitInputs, 0, GlobalVariables.arrDigitInputs.Length)
            Dim SignalMask As UInt32
            ' Each channel adds seven columns (input function and polarity; output signal,
            ' polarity, trigger source and two trigger levels), giving 56 column and value pairs
            ' in one update.
            For i As Integer = 0 To 7
                query = query & "DIO_IN" & i.ToString & "_FUNC,"
                values = values & "'" & Me.arrDigInSettings(i).IOFunction & "',"
                query = query & "DIO_IN" & i.ToString & "_POL,"
                values = values & "'" & Me.arrDigInSettings(i).IOPolarity.ToString() & "',"

                query = query & "DIO_OUT" & i.ToString & "_FUNC,"
                values = values & "'" & Me.arrDigOutSettings(i).IOSignal & "',"
                query = query & "DIO_OUT" & i.ToString & "_POL,"
                values = values & "'" & Me.arrDigOutSettings(i).IOPolarity.ToString() & "',"

                query = query & "DIO_OUT" & i.ToString & "_TSRC,"
                values = values & "'" & Me.arrDigOutSettings(i).IOTriggerSrc.ToString() & "',"
                query = query & "DIO_OUT" & i.ToString & "_TV1,"
                values = values & "'" & Me.arrDigOutSettings(i).IOTriggerV1.ToString() & "',"
                query = query & "DIO_OUT" & i.ToString & "_TV2,"
                values = values & "'" & Me.arrDigOutSettings(i).IOTriggerV2.ToString() & "',"
                ' Sets bit i for each output assigned Error_ or Flow2low. For example, output 2
                ' set to Flow2low adds 4 to the mask.
                If Me.arrDigOutSettings(i).IOSignal = DigIOSignals.Error_ Or Me.arrDigOutSettings(i).IOSignal = DigIOSignals.Flow2low Then
                    SignalMask = SignalMask Or 2 ^ (i)
                End If
                ' Copies are stored so that later edits on this form do not change the saved
                ' globals.
                GlobalVariables.arrDigitInputs(i) = Copy(Me.arrDigInSettings(i))
                GlobalVariables.arrDigitOutputs(i) = Copy(Me.arrDigOutSettings(i))
            Next
            ' Sends the mask of Error_ and Flow2low outputs to the device before the database
            ' write.
            GlobalVariables.pCom.GSS_SetMode(clsCom.TRANSMISSION_ROUTE.CS1_CT_DIO, clsCom.DryerMode.PDR_Manual, 3, SignalMask, True, Nothing)
            ' Removes the trailing comma that the loop leaves on both lists.
            query = query.Substring(0, query.Length - 1) : values = values.Substring(0, values.Length - 1)
            ' Everything is written into the single row selected by DIO_ID=1.
            mSaveRecord(TableName.DigitIOs, query, values, "DIO_ID=1")
        End SyncLock
        ' Clearing the mask marks everything as saved, so a later FormClose does not ask again.
        Me.saveChanges = 0
    End Sub

    Private Sub LoadData()
        ' Every button is first reset to inactive and black, then the stored one is activated.
        ' CheckChanges, run last, paints red only the values that differ from the globals.
        If Me.cbIOtype.SelectedIndex = 0 Then
            For j As Integer = 0 To Me.functionsBtns.Length - 1
                Me.functionsBtns(j).Active = False : Me.functionsBtns(j).ForeColor = Color.Black
            Next : Me.functionsBtns(arrActiveFuncBtns(Me.ioNumber)).Active = True
            For k As Integer = 0 To Me.polarityBtns.Length - 1
                Me.polarityBtns(k).Active = False : Me.polarityBtns(k).ForeColor = Color.Black
            Next : Me.polarityBtns(arrDigInSettings(Me.ioNumber).IOPolarity).Active = True

        ElseIf Me.cbIOtype.SelectedIndex = 1 Then
            For n As Integer = 0 To Me.signalsBtns.Length - 1
                Me.signalsBtns(n).Active = False : Me.signalsBtns(n).ForeColor = Color.Black
            Next : Me.signalsBtns(arrActiveSignBtns(Me.ioNumber)).Active = True

            ' The previous bitmap is disposed before it is replaced, so each redraw does not keep
            ' an old image alive.
            If Me.picOutPol.Image IsNot Nothing Then Me.picOutPol.Image.Dispose()
            If arrDigOutSettings(Me.ioNumber).IOPolarity = 0 Then Me.picOutPol.Image = getBitmap("frmDigitIO_OutPol_2") Else Me.picOutPol.Image = getBitmap("frmDigitIO_OutPol_1")

            Dim id As Integer = arrDigOutSettings(Me.ioNumber).IOTriggerSrc
            ' Without a measure block for the source, the trigger fields show "---" and
            ' triggerSrcUnit keeps its previous value.
            If Not (GlobalVariables.pMeasureBlocks(id) Is Nothing) Then
                Me.triggerSrcUnit = GlobalVariables.pMeasureBlocks(id).displayUnit
                Me.txtTriggerSrc.Text = getBlockName(id) & "[" & GlobalVariables.pMeasureBlocks(id).displayUnit.Name & "]"
                ' The same unit is passed as both source and target, so this only formats the
                ' scaled stored value for display.
                Me.txtSrcV1.Text = ChangeUnit(arrDigOutSettings(Me.ioNumber).IOTriggerV1, Me.triggerSrcUnit, Me.triggerSrcUnit)
                Me.txtSrcV2.Text = ChangeUnit(arrDigOutSettings(Me.ioNumber).IOTriggerV2, Me.triggerSrcUnit, Me.triggerSrcUnit)
            Else
                Me.txtTriggerSrc.Text = "---" : Me.txtSrcV1.Text = "---" : Me.txtSrcV2.Text = "---"
            End If

            ' Trigger source, levels and output polarity can be edited only when the output signal
            ' is Trigger.
            If arrDigOutSettings(Me.ioNumber).IOSignal = DigIOSignals.Trigger Then
                Me.txtTriggerSrc.Enabled = True : Me.txtSrcV1.Enabled = True : Me.txtSrcV2.Enabled = True : Me.picOutPol.Enabled = True
            Else
                Me.txtTriggerSrc.Enabled = False : Me.txtSrcV1.Enabled = False : Me.txtSrcV2.Enabled = False : Me.picOutPol.Enabled = False
            End If

        End If
        CheckChanges()
    End Sub

    Private Sub CheckChanges()

        ' isChange covers only the current channel. Bits for other channels keep whatever their
        ' last visit left.
        Dim isChange As Boolean
        If Me.cbIOtype.SelectedIndex = 0 Then

            If Me.arrDigInSettings(Me.ioNumber).IOFunction <> GlobalVariables.arrDigitInputs(Me.ioNumber).IOFunction Then
                isChange = True : Me.functionsBtns(Me.arrActiveFuncBtns(Me.ioNumber)).ForeColor = Color.Red
            Else : Me.functionsBtns(Me.arrActiveFuncBtns(Me.ioNumber)).ForeColor = Color.Black
            End If

            If Me.arrDigInSettings(Me.ioNumber).IOPolarity <> GlobalVariables.arrDigitInputs(Me.ioNumber).IOPolarity Then
                isChange = True
                Me.polarityBtns(arrDigInSettings(Me.ioNumber).IOPolarity).ForeColor = Color.Red
            Else : Me.polarityBtns(Me.arrDigInSettings(Me.ioNumber).IOPolarity).ForeColor = Color.Black
            End If
            ' Sets or clears this input's bit 0 to 7 in saveChanges.
            If isChange Then Me.saveChanges = Me.saveChanges Or 2 ^ (Me.ioNumber) Else Me.saveChanges = Me.saveChanges And (Not (2 ^ (Me.ioNumber)))
        Else
            If Me.arrDigOutSettings(Me.ioNumber).IOSignal <> GlobalVariables.arrDigitOutputs(Me.ioNumber).IOSignal Then
                isChange = True : Me.signalsBtns(Me.arrActiveSignBtns(Me.ioNumber)).ForeColor = Color.Red
            Else : Me.signalsBtns(arrActiveSignBtns(Me.ioNumber)).ForeColor = Color.Black
            End If

            If Me.arrDigOutSettings(Me.ioNumber).IOPolarity <> GlobalVariables.arrDigitOutputs(Me.ioNumber).IOPolarity Then
                isChange = True : Me.lblOutPolarity.ForeColor = Color.Red
            Else : Me.lblOutPolarity.ForeColor = Color.Black
            End If

            If Me.arrDigOutSettings(Me.ioNumber).IOTriggerSrc <> GlobalVariables.arrDigitOutputs(Me.ioNumber).IOTriggerSrc Then
                isChange = True : Me.txtTriggerSrc.ForeColor = Color.Red
            Else : Me.txtTriggerSrc.ForeColor = Color.Black
            End If

            If Me.arrDigOutSettings(Me.ioNumber).IOTriggerV1 <> GlobalVariables.arrDigitOutputs(Me.ioNumber).IOTriggerV1 Then
                isChange = True : Me.txtSrcV1.ForeColor = Color.Red
            Else : Me.txtSrcV1.ForeColor = Color.Black
            End If

            If Me.arrDigOutSettings(Me.ioNumber).IOTriggerV2 <> GlobalVariables.arrDigitOutputs(Me.ioNumber).IOTriggerV2 Then
                isChange = True : Me.txtSrcV2.ForeColor = Color.Red
            Else : Me.txtSrcV2.ForeColor = Color.Black
            End If

            ' Outputs use bits 8 to 15. Output 2 maps to bit 10, value 1024.
            If isChange Then Me.saveChanges = Me.saveChanges Or 2 ^ (Me.ioNumber + 8) Else Me.saveChanges = Me.saveChanges And (Not (2 ^ (Me.ioNumber + 8)))
        End If
        ' The save button stays enabled while any channel, input or output, has an unsaved edit.
        If Me.saveChanges > 0 Then Me.btnSave.Enabled = True Else Me.btnSave.Enabled = False

    End Sub

End Class
