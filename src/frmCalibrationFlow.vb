' Runs a calibration screen for a gas flow sensor: it shows live flow and signal readings, reads
' stored calibration values from sensor EEPROM, and lets the user zero the sensor, save a new flow
' calibration, restore earlier settings or adjust the pump efficiency. ShowDialog calls FormShow,
' which sets the scale factors and starts a one-second timer; every tick calls ReadFlowNow.
' ReadFlowNow rereads EEPROM only while bolRefreshFactory is set, and it clears the flag once
' done. Zeroing, SaveCalibration and restoreFactory set the flag again after they succeed, so the
' next tick shows the new stored values. Pump changes are written straight to PVHData as they
' happen.
Imports System
Imports System.Threading
Public Class frmCalibrationFlow
#Region "Public Variables"

    Private Const SIGNAL_FORMAT As String = "# ### ##0"

    Private sngFlowNow As Single
    Private sngSignalNow As Single
    ''' <summary>
    ''' Flow value that SaveCalibration will write. It starts as a copy of the stored calibration
    ''' value and the user can change it through ClickValue.
    ''' </summary>
    Private sngFlowSource As Single
    Private sngSignalZero As Single
    ''' <summary>
    ''' When True, the next ReadFlowNow rereads the three EEPROM pages. It starts True so that the
    ''' first read loads the stored values.
    ''' </summary>
    Private bolRefreshFactory As Boolean
    Private bolErrorFactory As Boolean
    ''' <summary>
    ''' Hold-to-repeat flag for the pump buttons. MouseDown sets it, and MouseUp or reaching a limit
    ''' in pumpValue clears it.
    ''' </summary>
    Private bolAutoReg As Boolean
    'pump
    Private PumpEfficiency As Integer '%
    Private PumpEfficiency2 As Integer '%


#End Region


    ' Base unit für Druck - /pumpe/ - picht gibrauchen
    Private uBaseUnit As Unit

    ''' <summary>
    ''' Divisor of 10 raised to the base unit's decimal places, so stored integers become display
    ''' values. With DP = 1 it is 10, and a raw 300 shows as 30.0.
    ''' </summary>
    Private intGasFlowDP As Integer
    Private intPflowDP As Integer
    Private intCanal As Integer
    Private intModule As Integer


    Dim Font1 As Font = FontFromLogFont(Font_24px_normal)
    Dim Font4 As Font = FontFromLogFont(Font_18px_bold)


    ''' <summary>
    ''' Perform some initialization.
    ''' </summary>
    Sub New()

        ' Required for Windows Form Designer support
        Me.InitializeComponent()
        ' --- GUI initialization ---
        bolRefreshFactory = True
        ' --- GUI initialization ---
        GlobalVariables.strScreenName = "scr_CalibFlow"
    End Sub

#Region "Form Base Commands"
    ''' <summary>
    ''' Must run before the timer starts, because ReadFlowNow divides by intGasFlowDP and
    ''' intPflowDP. It shows one reading right away instead of waiting for the first tick.
    ''' </summary>
    Private Sub FormShow()
        intGasFlowDP = 10 ^ pMeasureBlocks(33).baseUnit.DP
        intPflowDP = 10 ^ pMeasureBlocks(32).baseUnit.DP
        PumpEfficiency = PVHData.PumpEfficiency
        labPompNow.Text = PumpEfficiency & "%"
        ReadFlowNow()
        TimerRead.Interval = 1000
        TimerRead.Enabled = True
    End Sub

    ''' <summary>
    ''' timer Read Value Now
    ''' </summary>
    Private Sub ReadFlowNow()

        ' Returns before any label is touched if the gas flow measure block is missing.
        If pMeasureBlocks(33) Is Nothing Then Return
        sngFlowNow = GasFlow / intGasFlowDP
        labFlowNow.Text = sngFlowNow.ToString(pMeasureBlocks(33).baseUnit.Format)

        sngSignalNow = Pflow / intPflowDP
        labSignalNow.Text = sngSignalNow.ToString(pMeasureBlocks(32).baseUnit.Format)

        ' The EEPROM reads go over the IR route, so they are done once per refresh request and not
        ' on every one-second tick.
        If bolRefreshFactory Then

            ' 1 Flow - Flow Value
            ' 2 Flow - Date calibration
            Dim arrData As Byte() = pCom.ReadMemory_EE(adrSMulti, 388, clsCom.Sensor_MemType.EEPROM, clsCom.TRANSMISSION_ROUTE.CS3_IR_CPU, True, Nothing)
            Dim sngTemp As Single
            Dim dateTemp As Date
            If Not arrData Is Nothing Then
                ' Bytes 3 and 4 hold a little-endian 16-bit flow value. For example, byte 4 = 1
                ' and byte 3 = 44 give 300, which divided by 10 is 30.0.
                sngTemp = (CInt(arrData(4)) << 8 Or arrData(3)) / intGasFlowDP
                labFlowCalib.Text = sngTemp.ToString(pMeasureBlocks(33).baseUnit.Format)
                ' Sets the new value from the stored one only while the field is still empty, so a
                ' value the user typed survives later refreshes.
                If labFlowNew_val.Text.Equals("") Then
                    sngFlowSource = sngTemp  'default copy current Value
                    labFlowNew_val.Text = labFlowCalib.Text
                End If
                ' Bytes 5 and 6 hold the calibration date as a whole OLE Automation day number,
                ' which SaveCalibration writes from the current date. One particular stored value
                ' is shown as "auto" instead of a date.
                sngTemp = (CInt(arrData(6)) << 8 Or arrData(5))
                dateTemp = Date.FromOADate(CDbl(sngTemp))
                If sngTemp = 36892 Then
                    labDateCalib.Text = "auto"
                Else
                    labDateCalib.Text = dateTemp.ToString("dd-MM-yyyy")
                End If

            End If
            'signal calibration
            arrData = pCom.ReadMemory_EE(adrSMulti, 391, clsCom.Sensor_MemType.EEPROM, clsCom.TRANSMISSION_ROUTE.CS3_IR_CPU, True, Nothing)
            If Not arrData Is Nothing Then
                ' Bytes 3 to 5 form a 24-bit value stored with an offset of 8388608, so it can
                ' hold negative signals. SaveCalibration adds the same offset back before writing.
                sngTemp = ((CInt(arrData(5)) << 16 Or CInt(arrData(4)) << 8 Or arrData(3)) - 8388608) / intPflowDP
                labSignalCalib.Text = sngTemp.ToString(pMeasureBlocks(32).baseUnit.Format)
            End If
            ' Flow, Zero - Signal
            arrData = pCom.ReadMemory_EE(adrSMulti, 392, clsCom.Sensor_MemType.EEPROM, clsCom.TRANSMISSION_ROUTE.CS3_IR_CPU, True, Nothing)
            If Not arrData Is Nothing Then
                ' The zero signal is a 16-bit value stored with an offset of 32768, which is
                ' subtracted here before scaling.
                sngSignalZero = ((CInt(arrData(4)) << 8 Or arrData(3)) - 32768) / intPflowDP
                labSignalZero.Text = sngSignalZero.ToString(pMeasureBlocks(32).baseUnit.Format)
            End If
            ' Cleared only after all three reads. A read that returns Nothing just leaves its
            ' labels unchanged.
            bolRefreshFactory = False

        End If

    End Sub

#End Region


    Private Sub TimerRead_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimerRead.Tick
        ReadFlowNow()
    End Sub
    ''' <summary>
    ''' Asks the sensor to zero its Pflow channel. Only on success does it beep and request an
    ''' EEPROM refresh, so a failed attempt keeps the old values on screen.
    ''' </summary>
    Public Sub Zeroing(ByVal sender As Object, ByVal e As System.EventArgs)
        lblInfo.Text = ""

        If pCom.makeZeroing(clsCom.ZeroingCodes.PFlow, True, Nothing) Then
            lblInfo.Text = textPart(CType(GlobalVariables.arrLang.Item("frmCalibPdif_010"), String), lblInfo.Font, 382)
            BeepLong()
            bolRefreshFactory = True
        Else
            lblInfo.Text = textPart(CType(GlobalVariables.arrLang.Item("frmCalibPdif_011"), String), lblInfo.Font, 382)
        End If

    End Sub
    ''' <summary>
    '''  Zapis 
    ''' </summary>
    Public Sub SaveCalibration(ByVal sender As Object, ByVal e As System.EventArgs)
        lblInfo.Text = ""

        Dim w As New mDecisionWindow(cDecisionWindow.YES_NO, cDecisionIco.QUESTION, _
        CType(GlobalVariables.arrLang.Item("frmCalibPdif_012"), String), CType(GlobalVariables.arrLang.Item("frmCalibPdif_013"), String), _
        False, clsLabel2.TextAlignType.MiddleCenter, Nothing, Nothing)
        w.ShowDialog()
        w.Dispose()
        Select Case GlobalVariables.YesNoCancel
            Case Constans.Answer.YES

                ' The date is saved as whole days since the OLE Automation epoch, and only its low
                ' 16 bits are written.
                Dim intTempDate As Integer = Fix(DateTime.Now.ToOADate)
                Dim intTempValue As Integer = CInt(sngFlowSource * intGasFlowDP)
                Dim intTemp2 As Integer

                ' Page 388 gets the flow as two bytes, low byte first, and then the date as two
                ' bytes. A flow of 30.0 with a factor of 10 is stored as 44 and 1.
                pCom.SavePageEE(adrSMulti, 388, _
                                CByte(intTempValue And 255), CByte(intTempValue >> 8), CByte(intTempDate And 255), CByte(intTempDate >> 8), _
                                clsCom.TRANSMISSION_ROUTE.CS3_IR_CPU, True, Nothing)
                ' The live signal reading, not the stored one, is scaled and given the 8388608
                ' offset, then written to page 391 as three bytes, low byte first.
                intTemp2 = CInt(sngSignalNow * intPflowDP + 8388608)
                pCom.SavePageEE(adrSMulti, 391, CByte(intTemp2 And 255), CByte((intTemp2 >> 8) And 255), CByte((intTemp2 >> 16) And 255), 0, clsCom.TRANSMISSION_ROUTE.CS3_IR_CPU, True, Nothing)

                lblInfo.Text = textPart(CType(GlobalVariables.arrLang.Item("frmCalibPdif_014"), String), lblInfo.Font, 382)

                ' Passes the same scaled flow and signal integers to UpdateFlowFactor, so it
                ' matches what was just stored.
                UpdateFlowFactor(CInt(sngFlowSource * intGasFlowDP), CInt(sngSignalNow * intPflowDP))

                ' ORs the gas flow calibration bit into this sensor's CRC update mask, keeping any
                ' bits already set. FormClose then sets bolUpdateCRC.
                GlobalVariables.arrCRCToUpdate(adrSMulti) = Constans.FlashExclude.GAS_FLOW_CALIBRATION Or GlobalVariables.arrCRCToUpdate(adrSMulti)

                BeepLong()
                bolRefreshFactory = True
        End Select
    End Sub

    ''' <summary>
    ''' After the user confirms, copies six bytes read from the CPU work area into work area
    ''' addresses &amp;H38 to &amp;H3D, one byte at a time.
    ''' </summary>
    Public Sub restoreFactory(ByVal sender As Object, ByVal e As System.EventArgs)
        lblInfo.Text = ""
        If bolErrorFactory Then
            Dim errFactory As New mDecisionWindow(cDecisionWindow.MESSAGE_BOX, cDecisionIco.INFO, _
            CType(GlobalVariables.arrLang.Item("frmCalibPdif_012"), String), CType(GlobalVariables.arrLang.Item("frmCalibPdif_016"), String), _
            False, clsLabel2.TextAlignType.MiddleCenter, Nothing, Nothing)
            errFactory.ShowDialog()
            errFactory.Dispose()
        Else

            Dim w As New mDecisionWindow(cDecisionWindow.YES_NO, cDecisionIco.QUESTION, _
            CType(GlobalVariables.arrLang.Item("frmCalibPdif_012"), String), CType(GlobalVariables.arrLang.Item("frmCalibPdif_017"), String), _
            False, clsLabel2.TextAlignType.MiddleCenter, Nothing, Nothing)
            w.ShowDialog()
            w.Dispose()
            Select Case GlobalVariables.YesNoCancel
                Case Constans.Answer.YES
                    ' --- Offset ---
                    Dim bolRes As Boolean = False
                    ' If this read fails, nothing is written and the failure message is shown.
                    Dim arrDataFromEEprom As Byte() = pCom.CPU_IR_ReadMem(clsCom.CPU_MemType.WorkArea, 1, &H60, &H0, True, Nothing)
                    If arrDataFromEEprom Is Nothing Then
                        bolRes = True
                    Else
                        ' The memory is unlocked again before each byte is written. Each byte's
                        ' result is checked separately, and a failure of any single byte marks the
                        ' whole restore as failed.
                        pCom.CPU_UnlockMem(True, Nothing)

                        ' --- Restore data ---
                        If Not SavedByte(pCom.CPU_SaveByte(clsCom.CPU_MemType.WorkArea, &H38, &H0, arrDataFromEEprom(0), True, Nothing)) Then bolRes = True
                        pCom.CPU_UnlockMem(True, Nothing)
                        If Not SavedByte(pCom.CPU_SaveByte(clsCom.CPU_MemType.WorkArea, &H39, &H0, arrDataFromEEprom(1), True, Nothing)) Then bolRes = True
                        pCom.CPU_UnlockMem(True, Nothing)
                        If Not SavedByte(pCom.CPU_SaveByte(clsCom.CPU_MemType.WorkArea, &H3A, &H0, arrDataFromEEprom(2), True, Nothing)) Then bolRes = True
                        pCom.CPU_UnlockMem(True, Nothing)
                        If Not SavedByte(pCom.CPU_SaveByte(clsCom.CPU_MemType.WorkArea, &H3B, &H0, arrDataFromEEprom(3), True, Nothing)) Then bolRes = True
                        pCom.CPU_UnlockMem(True, Nothing)
                        If Not SavedByte(pCom.CPU_SaveByte(clsCom.CPU_MemType.WorkArea, &H3C, &H0, arrDataFromEEprom(4), True, Nothing)) Then bolRes = True
                        pCom.CPU_UnlockMem(True, Nothing)
                        If Not SavedByte(pCom.CPU_SaveByte(clsCom.CPU_MemType.WorkArea, &H3D, &H0, arrDataFromEEprom(5), True, Nothing)) Then bolRes = True
                    End If
                    ' --- Send result ---
                    If bolRes Then
                        lblInfo.Text = textPart(CType(GlobalVariables.arrLang.Item("frmCalibPdif_018"), String), lblInfo.Font, 382)
                    Else
                        lblInfo.Text = textPart(CType(GlobalVariables.arrLang.Item("frmCalibPdif_019"), String), lblInfo.Font, 382)
                        BeepLong()
                        bolRefreshFactory = True
                    End If
            End Select


        End If
    End Sub

    ''' <summary>CPU_SaveByte returns the raw reply; &amp;HE5 means the byte was saved.</summary>
    Private Function SavedByte(ByVal arrReply As Array) As Boolean
        ' A Nothing reply also counts as not saved.
        Return arrReply IsNot Nothing AndAlso arrReply(0) = &HE5
    End Function

    ''' <summary>
    ''' Opens the numeric keyboard with the current source flow and a range of 50 to 150 in the gas
    ''' flow unit. A cancel leaves sngFlowSource and the label as they were.
    ''' </summary>
    Private Sub ClickValue(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim strWhatAmI As String = CType(sender, Control).Name
        Dim result As NumKbdResult = frmKeybordNum.EditNumber(sngFlowSource.ToString, 50, 150, _
                    labCaption_8.Text, pMeasureBlocks(33).baseUnit.ToString, pMeasureBlocks(33).baseUnit.Format, True, False, "")
        If result.canceled Then Exit Sub
        ' Val parses the text in invariant format, so the label shows the text exactly as it was
        ' entered.
        sngFlowSource = Val(result.number)
        labFlowNew_val.Text = result.number

    End Sub

#Region "Pump"
    ''' <summary>
    ''' Releasing either pump button ends the hold-to-repeat loop running in its MouseDown handler.
    ''' </summary>
    Private Sub btn_up(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnPlus_Pump.MouseUp, btnMinus_Pump.MouseUp
        bolAutoReg = False
    End Sub
    ''' <summary>
    ''' Waits up to 10 × 50 ms = 500 ms before repeating. During that time DoEvents lets MouseUp run
    ''' and clear bolAutoReg, so a short tap is handled by the Click handler alone. After that the
    ''' value goes up every 50 ms until release or the limit.
    ''' </summary>
    Private Sub btnPlus_Pomp_down(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnPlus_Pump.MouseDown

        bolAutoReg = True
        For i As Integer = 1 To 10
            System.Threading.Thread.Sleep(50)
            DoEvents()
            If bolAutoReg = False Then Exit Sub
        Next

        Do While bolAutoReg
            pumpValue(False)
            System.Threading.Thread.Sleep(50)
            DoEvents()
        Loop

    End Sub
    ''' <summary>
    ''' A single tap changes the value by one step. A long press also raises Click after MouseUp,
    ''' which adds one more step.
    ''' </summary>
    Private Sub btnPlus_Pomp_click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPlus_Pump.Click
        pumpValue(False)

    End Sub
    ''' <summary>
    ''' Works like the plus button's hold handler, but lowers the value.
    ''' </summary>
    Private Sub btnMinus_Pomp_down(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnMinus_Pump.MouseDown

        bolAutoReg = True
        For i As Integer = 1 To 10
            System.Threading.Thread.Sleep(50)
            DoEvents()
            If bolAutoReg = False Then Exit Sub
        Next
        Do While bolAutoReg
            pumpValue(True)
            System.Threading.Thread.Sleep(50)
            DoEvents()
        Loop
    End Sub
    Private Sub btnMinus_Pomp_click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMinus_Pump.Click
        pumpValue(True)

    End Sub
    ''' <summary>
    ''' Keeps the value between 0 and 100, and hitting either limit also stops the hold loop. A
    ''' stored 254 or 255 is first treated as 0, so increasing from 255 gives 1 and decreasing gives
    ''' 0.
    ''' </summary>
    Private Sub pumpValue(ByVal decrease As Boolean)

        If PumpEfficiency = 0 And decrease Then
            bolAutoReg = False
            Exit Sub
        End If
        If PumpEfficiency = 100 And Not decrease Then
            bolAutoReg = False
            Exit Sub
        End If

        If PumpEfficiency = 255 Or PumpEfficiency = 254 Then
            PumpEfficiency = 0
        End If
        If decrease Then
            If PumpEfficiency > 0 Then PumpEfficiency -= 1


        Else
            PumpEfficiency += 1
        End If

        labPompNow.Text = PumpEfficiency.ToString & "%"
        PVHData.PumpEfficiency = PumpEfficiency
        ' Writes both PVHData fields so the current and the new efficiency stay the same.
        PVHData.PumpEfficiency_new = PumpEfficiency
    End Sub
    ''' <summary>
    ''' Lets the user type an efficiency from 0 to 100. Any exception from the keyboard or parsing
    ''' is ignored, and the previous value is kept.
    ''' </summary>
    Private Sub labPompNow_click(ByVal sender As Object, ByVal e As System.EventArgs) Handles labPompNow.Click
        Try
            Dim result As NumKbdResult = frmKeybordNum.EditNumber(PumpEfficiency.ToString, 0, 100, _
                        CType(arrLang.Item("frmDryerSettings_002"), String), "%", "##0", True, True, "")
            If result.canceled Then
                Exit Sub
            Else
                PumpEfficiency = Val(result.number)
                labPompNow.Text = PumpEfficiency.ToString & result.unit
                PVHData.PumpEfficiency = PumpEfficiency
                PVHData.PumpEfficiency_new = PumpEfficiency
            End If
        Catch ex As Exception
        End Try


    End Sub

#End Region

    ''' <summary>
    ''' Hides Form.ShowDialog so that the status text, scale factors and timer are set before the
    ''' modal loop starts.
    ''' </summary>
    Public Shadows Sub ShowDialog()

        StatusBar.Text = CType(arrLang.Item("frmCalibFlow_005"), String)
        FormShow()
        TopMost = True
        MyBase.ShowDialog()
    End Sub

    Public Sub FormClose(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The timer is stopped before closing so that no tick reads the device after the form is
        ' gone.
        TimerRead.Enabled = False
        StatusBar.Text = ""
        GlobalVariables.bolUpdateCRC = True
        Me.Close()
    End Sub

    Private Sub SnapShotMe(ByVal sender As Object, ByVal e As System.EventArgs)

        'do snapshot of device screen 
        SnapShot("device", Nothing)

    End Sub

    ''' <summary>
    ''' Catches the Snapshot key anywhere on this form. This saves to the pendrive, while SnapShotMe
    ''' saves to the device.
    ''' </summary>
    Private Sub frmMain_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        'handles program-global key-events, e.g. shortcuts
        Select Case e.KeyCode
            Case Keys.Snapshot

                'do snapshot of pendrive screen
                SnapShot("pendrive", Nothing)


        End Select
    End Sub
End Class
