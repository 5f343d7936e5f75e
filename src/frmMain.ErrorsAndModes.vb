' Runs the form's periodic mode handling. ServePLCMode is a state machine over ModePhase that,
' across repeated calls, moves through start-up, PLC standby, washing, leakage (pressure) test,
' warming, zeroing and measurement, and compares against PrevModePhase so entry actions run only
' on the first call in a phase. ServeContinousMeasurments is a similar machine over
' ContinousPhase, timed against SecondsCounter and DateTime markers, and ServeEmergencyMode drives
' the emergency UI. NaviErrors builds localized error text from DryerState and the OtherErrors
' flags 1 to 18, and the left navigation button dispatches by WorkMode to handlers that ask the
' user before storing or discarding a recording. Both machines share flags such as bolWarmedUp,
' bolZeroing, bolFirstZeroing and bolBeforeMeasurement, so each phase relies on values set in an
' earlier one.
#Region "Imports"

Imports System.Math
Imports mPhoton_S.clsCom

#End Region

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Declarations"

#End Region

#Region "Errors and modes"


    ''' <summary>
    ''' Builds a two-part message: a dryer status line, then an errors line only when at least one
    ''' OtherErrors flag is set. One error is shown as its localized text, several as a
    ''' comma-separated list of their indexes.
    ''' </summary>
    Private Function NaviErrors() As String

        NaviErrors = ""

        ' The first line is either the dryer status text or an empty line, so the errors line
        ' always sits in the same position below it.
        If DryerState <> DRYER_STATE.Best Then
            NaviErrors = arrLang.Item("mNaviErrors_000") & " " & GetDryerStatus() & vbCrLf
        Else
            NaviErrors = vbCrLf
        End If

        ' Byte counters are enough because at most 18 flags are scanned.
        Dim lngCnt As Byte = 0
        Dim lngLastErr As Byte = 0
        Dim bstrErrors As String = ""

        ' Every flag is checked, so the list gets each set index in ascending order and lngLastErr
        ' ends as the highest set index.
        For lngIdx As Byte = 1 To 18
            If OtherErrors(lngIdx) Then
                lngLastErr = lngIdx
                lngCnt = lngCnt + 1
                bstrErrors = bstrErrors & ", " & lngIdx.ToString
            End If
        Next

        ' With no errors the result is just the status part built above.
        If lngCnt = 0 Then Exit Function
        If lngCnt = 1 Then
            NaviErrors = NaviErrors & vbCrLf & arrLang.Item("mNaviInfo_005") & " "
            ' Indexes 1 to 9 map to mNaviErrors_003 to _011, 10 maps to a decision string, and 11
            ' to 18 map to mNaviErrors_021 to _028.
            Select Case lngLastErr
                Case 1
                    NaviErrors = NaviErrors & arrLang.Item("mNaviErrors_003")
                Case 2
                    NaviErrors = NaviErrors & arrLang.Item("mNaviErrors_004")
                Case 3
                    NaviErrors = NaviErrors & arrLang.Item("mNaviErrors_005")
                Case 4
                    NaviErrors = NaviErrors & arrLang.Item("mNaviErrors_006")
                Case 5
                    NaviErrors = NaviErrors & arrLang.Item("mNaviErrors_007")
                Case 6
                    NaviErrors = NaviErrors & arrLang.Item("mNaviErrors_008")
                Case 7
                    NaviErrors = NaviErrors & arrLang.Item("mNaviErrors_009")
                Case 8
                    NaviErrors = NaviErrors & arrLang.Item("mNaviErrors_010")
                Case 9
                    NaviErrors = NaviErrors & arrLang.Item("mNaviErrors_011")
                Case 10
                    NaviErrors = NaviErrors & arrLang.Item("mDecision_057")
                Case 11
                    NaviErrors = NaviErrors & arrLang.Item("mNaviErrors_021")
                Case 12
                    NaviErrors = NaviErrors & arrLang.Item("mNaviErrors_022")
                Case 13
                    NaviErrors = NaviErrors & arrLang.Item("mNaviErrors_023")
                Case 14
                    NaviErrors = NaviErrors & arrLang.Item("mNaviErrors_024")
                Case 15
                    NaviErrors = NaviErrors & arrLang.Item("mNaviErrors_025")
                Case 16
                    NaviErrors = NaviErrors & arrLang.Item("mNaviErrors_026")
                Case 17
                    NaviErrors = NaviErrors & arrLang.Item("mNaviErrors_027")
                Case 18
                    NaviErrors = NaviErrors & arrLang.Item("mNaviErrors_028")
                Case Else
                    NaviErrors = NaviErrors & "E-" & lngLastErr.ToString
            End Select
        Else
            ' The list was built with a leading ", ", so the first two characters are dropped;
            ' errors 3 and 9 give ", 3, 9", shown as "3, 9".
            NaviErrors = NaviErrors & vbCrLf & arrLang.Item("mNaviInfo_005") & " " & Strings.Right(bstrErrors, bstrErrors.Length - 2)
        End If


    End Function


    ''' <summary>
    ''' Stops and stores an active, unpaused session when error flag 9 is set, then tells the user.
    ''' Nothing happens without an open session or while recording is paused.
    ''' </summary>
    Private Sub StopRecOnError()
        If OtherErrors(9) And Session_1ID <> 0 And Not RecPause Then
            StoreSessionToDB(StopRecording)
            MyMsgBox(cDecisionIco.EXCLAMATION, arrLang.Item("mDecision_016"), arrLang.Item("mDecision_067"))
        End If
    End Sub

    ''' <summary>
    ''' The first call in Idle sets up the emergency UI once and moves to Active. Later calls only
    ''' refill the status text if something cleared it.
    ''' </summary>
    Private Sub ServeEmergencyMode()
        Select Case EmergencyPhase
            Case Emergency.Idle
                NaviBar.SelectLeftButton(LeftBtn.BreakOff)
                NaviBar.HideSaveButton()
                EmergencyPhase = Emergency.Active
                StatusBar.ForeColor = Color.Red
            Case Emergency.Active
                If StatusBar.Text = "" Then StatusBar.Text = "      " & arrLang.Item("mMenuStr_142")
        End Select
    End Sub

    ''' <summary>
    ''' Called repeatedly; each case checks PrevModePhase against its own phase to run entry actions
    ''' once, then records the phase. Any unrecognized phase, including the value reached from Iddle
    ''' through Warming's later steps, falls back to PLC_Startup via Case Else.
    ''' </summary>
    Public Sub ServePLCMode()

        Dim bytData As Byte

        Select Case ModePhase
            ' Start-up without synchronisation goes straight to warming, with the save button
            ' hidden and no left button selected.
            Case Mode_Phase.Iddle
                ' if application started and synchonisation not ready
                NaviBar.HideSaveButton()
                NaviBar.SelectLeftButton(LeftBtn.None)
                PrevModePhase = Mode_Phase.Iddle
                ModePhase = Mode_Phase.Warming
            Case Mode_Phase.PLC_Startup
                ' Flag_PhotonReady stays False until a PLC_Standby call completes.
                Flag_PhotonReady = False
                PrevModePhase = ModePhase
                ' The phase waits here on every call until the digital I/Os report connected, then
                ' switches to manual mode and moves to standby.
                If IsDigitIOsConnected Then
                    ' if DIOs connected  then PLC connected
                    ' set manual mode to switch relays
                    pCom.GSS_SetMode(TRANSMISSION_ROUTE.CS1_CT_DIO, DryerMode.PDR_Manual, 0, 0, True, Nothing)
                    ModePhase = Mode_Phase.PLC_Standby
                End If
            Case Mode_Phase.PLC_Standby
                ' Entry into standby ends any recording and resets the leakage-test state.
                ' LeakageTestDrop = 0 is what lets a later press test capture its starting
                ' pressure.
                If PrevModePhase <> Mode_Phase.PLC_Standby Then
                    ' beep ON and store recording and switch mode
                    BeepLong()
                    StoreSessionToDB(StopRecording)
                    LeakageTestDrop = 0
                    LeakageTestEnded = False
                    Flag_LeakageTestPassed = False
                    If IsPVHModul Then
                        ' The Nafion branch clears bit 0 of the EEPROM byte at &H1E before
                        ' restarting the module. The restart comes before the mode change so the
                        ' module picks up the new heater setting.
                        Dim arrbytPVHData() As Byte = pCom.GSS_ReadMemory(TRANSMISSION_ROUTE.CS7_GS_PVH, &H1E, DryerMemoType.EEPROM, True, Nothing)
                        If Not arrbytPVHData Is Nothing Then bytData = arrbytPVHData(1)
                        pCom.GSS_Restart(TRANSMISSION_ROUTE.CS7_GS_PVH, True, Nothing)
                        pCom.GSS_SetMode(TRANSMISSION_ROUTE.CS7_GS_PVH, DryerMode.PDR_Standby, &HFF, 0, True, Nothing)
                    End If
                    If IsPeltierDryer Then
                        ' store setings
                        Dim arrbytDryerData() As Byte = pCom.GSS_ReadMemory(TRANSMISSION_ROUTE.CS6_GS_PDR, &H1E, DryerMemoType.EEPROM, True, Nothing)
                        If Not arrbytDryerData Is Nothing Then bytData = arrbytDryerData(1) 'Get heater on state
                    End If
                    If IsNafionDryer Then
                        ' store setings and set standby mode
                        Dim arrbytDryerData() As Byte = pCom.GSS_ReadMemory(TRANSMISSION_ROUTE.CS5_GS_NDR, &H1E, DryerMemoType.EEPROM, True, Nothing)
                        If Not arrbytDryerData Is Nothing Then bytData = arrbytDryerData(1) 'Get heater on state
                        pCom.GSS_WriteMemory(TRANSMISSION_ROUTE.CS5_GS_NDR, &H1E, DryerMemoType.EEPROM, bytData And Not &H1, True, Nothing)  'Set all heaters off
                        pCom.GSS_Restart(TRANSMISSION_ROUTE.CS5_GS_NDR, True, Nothing)  'Restart sensor multimodul because of effect to heaters
                        pCom.GSS_SetMode(TRANSMISSION_ROUTE.CS5_GS_NDR, DryerMode.PDR_Standby, &HFF, 0, True, Nothing)  'Set standby mode
                    End If
                End If
                ' Runs on every standby call, not only on entry, passing 0 in the sixth setting.
                ' The press test passes &H9B there instead, and warming passes 0 again.
                pCom.CPU_IR_SetSettings(&H10, -1, -1, -1, -1, 0, -1, -1, -1, -1, -1)

                Flag_PhotonReady = True
                PrevModePhase = ModePhase
            Case Mode_Phase.PLC_Washing
                If PrevModePhase <> Mode_Phase.PLC_Washing Then
                    BeepLong()
                End If
                PrevModePhase = ModePhase
            Case Mode_Phase.PLC_PressTest
                ' Time markers are set once on entry. For example, with SecondsCounter 1000, delay
                ' 60 and duration 120, sampling starts at 1060 and evaluation happens at 1180.
                If PrevModePhase <> Mode_Phase.PLC_PressTest Then
                    ' beep on and set time markers
                    BeepLong()
                    LeakageTestDelayTimeEnd = SecondsCounter + LeakageTestDelayTime
                    LeakageTestTimeEnd = LeakageTestDelayTimeEnd + LeakageTestDurationTime
                End If
                pCom.CPU_IR_SetSettings(&H10, -1, -1, -1, -1, &H9B, -1, -1, -1, -1, -1)
                ' measure initial pressure drop
                If SecondsCounter >= LeakageTestDelayTimeEnd And LeakageTestDrop = 0 And LeakageTestEnded = False Then
                    LeakageTestDrop = GasPress
                End If
                ' measure final pressure drop
                If SecondsCounter >= LeakageTestTimeEnd And LeakageTestEnded = False Then
                    LeakageTestDrop = LeakageTestDrop - GasPress
                    If LeakageTestDrop < MaxLeakageTestPressDrop Then
                        Flag_LeakageTestPassed = True
                    Else
                        Flag_LeakageTestPassed = False
                    End If
                    LeakageTestEnded = True
                    ' evaluate the leakage test and store result
                    ShowLeakageTestResult()
                End If
                PrevModePhase = ModePhase
            Case Mode_Phase.Warming
                pCom.CPU_IR_SetSettings(&H10, -1, -1, -1, -1, 0, -1, -1, -1, -1, -1)
                ' Entry block: it beeps, ends recording, settles an interrupted leakage test, then
                ' switches heaters on (bit 0 set) and sets manual mode on each fitted module.
                If PrevModePhase <> Mode_Phase.Warming Then
                    ' beep on and stop street recording
                    BeepLong()
                    StoreSessionToDB(StopRecording)
                    If PrevModePhase = Mode_Phase.PLC_PressTest Then
                        ' if was switched from leakagetest
                        If SecondsCounter < LeakageTestDelayTimeEnd And LeakageTestEnded = False Then
                            ShowMsgBox(arrLang.Item("mDecision_181"), arrLang.Item("mDecision_176"))
                        ElseIf SecondsCounter < LeakageTestTimeEnd And LeakageTestEnded = False Then
                            LeakageTestDrop = LeakageTestDrop - GasPress
                            If LeakageTestDrop < MaxLeakageTestPressDrop Then
                                Flag_LeakageTestPassed = True
                            Else
                                Flag_LeakageTestPassed = False
                            End If
                            LeakageTestEnded = True
                            ' evaluate the leakage test and store result
                            ShowLeakageTestResult()
                        End If
                    End If
                    If IsPeltierDryer Then
                        ' store setings and set manual mode
                        Dim arrbytDryerData() As Byte = pCom.GSS_ReadMemory(TRANSMISSION_ROUTE.CS6_GS_PDR, &H1E, DryerMemoType.EEPROM, True, Nothing)
                        If Not arrbytDryerData Is Nothing Then bytData = arrbytDryerData(1)
                        pCom.GSS_WriteMemory(TRANSMISSION_ROUTE.CS6_GS_PDR, &H1E, DryerMemoType.EEPROM, bytData Or &H1, True, Nothing)  'Set heater on
                        pCom.GSS_Restart(TRANSMISSION_ROUTE.CS6_GS_PDR, True, Nothing)  'Restart sensor multimodul because of the effect to heaters
                        ' A failed mode change exits before PrevModePhase is updated, so the whole
                        ' entry block, including the beep and the EEPROM write, runs again on the
                        ' next call.
                        If Not pCom.GSS_SetMode(TRANSMISSION_ROUTE.CS6_GS_PDR, DryerMode.PDR_Manual, &HFF, 0, True, Nothing) Then Exit Sub  'Set manual mode
                    End If

                    If IsNafionDryer Then
                        ' store setings and set manual mode
                        Dim arrbytDryerData() As Byte = pCom.GSS_ReadMemory(TRANSMISSION_ROUTE.CS5_GS_NDR, &H1E, DryerMemoType.EEPROM, True, Nothing)
                        If Not arrbytDryerData Is Nothing Then bytData = arrbytDryerData(1)
                        pCom.GSS_WriteMemory(TRANSMISSION_ROUTE.CS5_GS_NDR, &H1E, DryerMemoType.EEPROM, bytData Or &H1, True, Nothing)  'Set heaters on
                        pCom.GSS_Restart(TRANSMISSION_ROUTE.CS5_GS_NDR, True, Nothing)  'Restart sensor multimodul because of effect to heaters
                        If Not pCom.GSS_SetMode(TRANSMISSION_ROUTE.CS5_GS_NDR, DryerMode.PDR_Manual, &HFF, 0, True, Nothing) Then Exit Sub  'Set manual mode
                    End If

                    If IsPVHModul Then
                        Dim arrbytPVHData() As Byte = pCom.GSS_ReadMemory(TRANSMISSION_ROUTE.CS7_GS_PVH, &H1E, DryerMemoType.EEPROM, True, Nothing)
                        If Not arrbytPVHData Is Nothing Then bytData = arrbytPVHData(1)
                        pCom.GSS_WriteMemory(TRANSMISSION_ROUTE.CS7_GS_PVH, &H1E, DryerMemoType.EEPROM, bytData Or &H1, True, Nothing)  'Set multimodul state flag to working
                        pCom.GSS_Restart(TRANSMISSION_ROUTE.CS7_GS_PVH, True, Nothing)
                        If Not pCom.GSS_SetMode(TRANSMISSION_ROUTE.CS7_GS_PVH, DryerMode.PDR_Manual, &HFF, 0, True, Nothing) Then Exit Sub  'Set Manual Mode so haeter is not switched on
                    End If

                End If
                ' While error flag 11 is set, the warm-up countdown is not checked and the phase
                ' stays in Warming.
                If OtherErrors(11) Then ' LaserTubeOK

                Else
                    ' If the stored warming end has already passed when warming is entered, a
                    ' fresh 30-second wait is started. For example, SecondsCounter 100 gives an
                    ' end of 130, and DoZeroing runs once the counter reaches 131.
                    If ContinousWarmingEnd < SecondsCounter And PrevModePhase <> Mode_Phase.Warming Then ContinousWarmingEnd = SecondsCounter + 30
                    If SecondsCounter > ContinousWarmingEnd Then
                        ' check the warmup time state
                        bolWarmedUp = True
                        DoZeroing()
                        ' The exit skips the PrevModePhase update below, so the phase change made
                        ' by DoZeroing is entered as new.
                        Exit Sub
                    End If
                End If
                PrevModePhase = ModePhase
            Case Mode_Phase.Zeroing
                ' synchronize from out of contunous warming demand
                If Not bolWarmedUp Then
                    ModePhase = Mode_Phase.Warming
                    Exit Sub
                End If
                If PrevModePhase <> Mode_Phase.Zeroing Then
                    ' stop the street recording
                    StoreSessionToDB(StopRecording)
                Else
                    ' Sensor zeroing runs once per zeroing pass, guarded by bolBeforeMeasurement.
                    ' The very first pass uses the best-method code, and later passes use
                    ' averaging.
                    If SecondsCounter >= TimeToStartBeforMeasurements AndAlso Not bolBeforeMeasurement Then
                        bolBeforeMeasurement = True
                        If bolFirstZeroing Then
                            bolFirstZeroing = False
                            SensorsZeroing(ZeroingCodes.SensorsZeroingBestMethod)
                        Else
                            SensorsZeroing(ZeroingCodes.SensorsZeroingAverage)
                        End If
                    End If
                    ' Clearing bolZeroing here is what lets the check below move the machine on to
                    ' Measurements in the same call.
                    If SecondsCounter >= TimeToZeroingEnd Then
                        ' check the conditions to end the zeroing pocess
                        NaviBar.SelectLeftButton(LeftBtn.None)
                        bolZeroing = False
                        RequestUpdateCRCAfterZeroing()
                        BeepLong()
                        NaviBar.SelectLeftButton(LeftBtn.None)
                        NaviBar.ShowSaveButton()
                    End If
                End If
                PrevModePhase = ModePhase
                ' Advancement depends only on bolZeroing, so if it is already False the phase
                ' moves to Measurements without waiting for the zeroing end time.
                If bolZeroing = False Then
                    ModePhase = Mode_Phase.Measurements
                End If
            Case Mode_Phase.Measurements
                ' Recording is enabled and started once, on the first call in Measurements.
                If PrevModePhase <> Mode_Phase.Measurements Then
                    EnableRecording()
                    StartRecording(True)
                End If
                ' synchronize from out of contunous warming demand
                If Not bolWarmedUp Then
                    ModePhase = Mode_Phase.Warming
                    Exit Sub
                End If
                PrevModePhase = ModePhase
            Case Else
                ModePhase = Mode_Phase.PLC_Startup
        End Select

    End Sub

    ''' <summary>
    ''' Shows pass or fail, the measured drop and the allowed limit. Both values are divided by 10
    ''' and shown with one decimal in hPa, so a stored 30 displays as 3.0hPa.
    ''' </summary>
    Private Sub ShowLeakageTestResult()
        Dim bstrInfo As String = ""
        If Flag_LeakageTestPassed Then
            bstrInfo = arrLang.Item("mDecision_180") & vbCrLf & vbCrLf
        Else
            bstrInfo = arrLang.Item("mDecision_179") & vbCrLf & vbCrLf
        End If
        bstrInfo &= arrLang.Item("mDecision_177") & " " & (LeakageTestDrop / 10).ToString("##0.0") & "hPa" & vbCrLf
        bstrInfo &= arrLang.Item("mDecision_178") & " " & (MaxLeakageTestPressDrop / 10).ToString("##0.0") & "hPa"
        ShowMsgBox(bstrInfo, arrLang.Item("mDecision_176"))
    End Sub

    ''' <summary>
    ''' The continuous-mode sequence goes from Idle to Warming to Zeroing to Measurements. The first
    ''' two stages are timed with SecondsCounter, zeroing with DateTime values taken from
    ''' ContinousTime.
    ''' </summary>
    Private Sub ServeContinousMeasurments()
        Select Case ContinousPhase
            Case Continous.Idle
                ContinousTime = DateTime.Now
                ContinousMinWarmingEnd = SecondsCounter + PartialWarmingTime
                ContinousWarmingEnd = SecondsCounter + WarmingTime
                NaviBar.SelectLeftButton(LeftBtn.BreakOff)
                NaviBar.HideSaveButton()
                bolWarmedUp = False
                ' With error flag 11 set, Idle repeats on every call and resets the warming
                ' deadlines each time, so warming never starts.
                If OtherErrors(11) Then ' LaserTubeOK

                Else
                    ContinousPhase = Continous.Warming
                End If
            Case Continous.Warming
                If SecondsCounter >= ContinousWarmingEnd Then
                    ContinousPhase = Continous.Zeroing
                    bolWarmedUp = True
                    NaviBar.SelectLeftButton(LeftBtn.BreakOff)
                    DoZeroing()
                    BeepLong()
                    bolBeforeMeasurement = False
                    ContinousTime = DateTime.Now
                    ' For example, with ZeroingTime 60 and Zero2Measure 10 starting at T, sensor
                    ' zeroing is due at T+50 and zeroing ends, with measurement starting, at T+60.
                    ContinousBeforeMeasurementStart = ContinousTime.AddSeconds(ZeroingTime - Zero2Measure)
                    ContinousZeroingTimeEnd = ContinousTime.AddSeconds(ZeroingTime)
                    ContinousMeasurementStart = ContinousZeroingTimeEnd
                End If
            Case Continous.Zeroing
                If ContinousTime.CompareTo(ContinousBeforeMeasurementStart) >= 0 AndAlso Not bolBeforeMeasurement Then
                    bolBeforeMeasurement = True
                    If bolFirstZeroing Then
                        bolFirstZeroing = False
                        SensorsZeroing(ZeroingCodes.SensorsZeroingBestMethod)
                        ' After the first zeroing, when a module exists at adrSMulti, its zeroing
                        ' flag is ORed into the pending CRC updates without clearing other bits.
                        If Modules(adrSMulti) IsNot Nothing Then arrCRCToUpdate(adrSMulti) = arrCRCToUpdate(adrSMulti) Or FlashExclude.PDIF_ZEROING
                    Else
                        SensorsZeroing(ZeroingCodes.SensorsZeroingAverage)
                    End If
                End If
                If ContinousTime.CompareTo(ContinousZeroingTimeEnd) >= 0 Then
                    NaviBar.SelectLeftButton(LeftBtn.None)
                    ContinousPhase = Continous.Measurements
                    bolZeroing = False
                    RequestUpdateCRCAfterZeroing()
                    BeepLong()
                    NaviBar.SelectLeftButton(LeftBtn.None)
                    NaviBar.ShowSaveButton()
                End If
            ' On each call in measurement the ventilation valve is switched off and the results
            ' display mode is re-evaluated.
            Case Continous.Measurements
                PVHData.SetValveState(PVH_VALVES.VentilationValve, PVH_VALVE_STATE.Off_)
                CheckUserDisplayMode()
        End Select
    End Sub

#End Region

#Region "Display modes"

    ''' <summary>
    ''' Session-time display is used only when the user chose it, a session exists and recording is
    ''' not paused. In every other case averaging time is shown.
    ''' </summary>
    Private Sub CheckUserDisplayMode()
        If UserDisplayMode = DisplayMode.SessionTime And Session_1ID <> 0 And Not RecPause Then
            ResultsDisplayMode = DisplayMode.SessionTime
        Else
            ResultsDisplayMode = DisplayMode.AVRTime
        End If
    End Sub

    ''' <summary>
    ''' Forces averaging time when the user prefers session time. Otherwise ResultsDisplayMode is
    ''' left as it is.
    ''' </summary>
    Private Sub BlockUserDisplayMode()
        If UserDisplayMode = DisplayMode.SessionTime Then ResultsDisplayMode = DisplayMode.AVRTime
    End Sub

#End Region

#Region "Left button"

    ''' <summary>
    ''' While an archived session is loaded, the button only unloads it and restores the button, and
    ''' the work mode is not consulted.
    ''' </summary>
    Private Sub ServeLeftButton(ByVal sender As Object, ByVal e As EventArgs)

        If bolArchiveSession Then
            clsGraph.unloadSession()
            NaviBar.RestoreLeftButton()
            StatusBar.Text = ""
            Exit Sub
        End If

        Select Case WorkMode
            Case Work_Mode.Continous
                ContinousHandling()
            Case Work_Mode.Cyclic
                CyclicHandling()
            Case Work_Mode.DelayedCyclic
                DelayedCyclicHandling()
            ' nPoint mode has no left-button action.
            Case Work_Mode.nPoint

            Case Work_Mode.TimeTable
                TimeTableHandling()
            Case Work_Mode.XL
                XLHandling()
            Case Work_Mode._3XL
                _3XLHandling()
        End Select

    End Sub

    Private Sub TimeTableHandling()
        Select Case TimeTablePhase
            ' In any of these three phases the user is asked to confirm. On yes, the session is
            ' stored and the continuous phase restarts. On no, nothing changes.
            Case TimeTableMeasurements.Standby, TimeTableMeasurements.Measurements, TimeTableMeasurements.BeforeStandby
                If QuestionBoxYN(arrLang.Item("mDecision_033"), arrLang.Item("mDecision_034")) = Answer.YES Then
                    StoreSessionToDB(StopRecording)
                    RestartContinousMeasurmentPhase()
                    BeepLong()
                End If
        End Select
    End Sub

    Private Sub _3XLHandling()
        Select Case _3XLPhase
            ' Before the measurement starts, the button only recalculates the 3XL phases.
            Case _3XLMeasurement.Defining
                Calculate3XLPhases()
            Case _3XLMeasurement.WaitForStart
                Calculate3XLPhases()
            ' Breaking off during measurement deletes the recording rather than storing it, and
            ' only after the user confirms.
            Case _3XLMeasurement.Measurement
                If QuestionBoxYN(arrLang.Item("mDecision_037"), arrLang.Item("mDecision_044")) = Answer.YES Then
                    DeleteRecordings(StopRecording)
                    RestartContinousMeasurmentPhase()
                    BeepLong()
                End If
            Case _3XLMeasurement.WaitForEnd
                ' At the wait-for-end stage, yes stores and no deletes. The continuous phase
                ' restarts either way.
                If QuestionBoxYN(arrLang.Item("mDecision_037"), arrLang.Item("mDecision_038")) = Answer.YES Then
                    StoreSessionToDB(StopRecording)
                Else
                    DeleteRecordings(StopRecording)
                End If
                RestartContinousMeasurmentPhase()
                BeepLong()
        End Select
    End Sub

#End Region

End Class
