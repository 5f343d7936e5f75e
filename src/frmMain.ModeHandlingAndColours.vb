' Runs the main form's per-mode state machines when the left navigation button is pressed, and
' turns the current phase and device states into severity colours. Each mode handler reads its
' shared phase variable, asks a localized question, then stores or discards the recording and
' returns to continuous measurement through RestartContinousMeasurmentPhase. Zeroing deadlines are
' counted in seconds against SecondsCounter: DoZeroing and DoZeroingNoPurging set them, and
' CheckZero2ZeroTime compares against them. The Find...Color methods each fill one AllErrors slot
' (0 phase, 1 dryer, 2 thermos, 3 other), and FindHiError takes the maximum, so the slots must be
' filled before it is read. Work-log events go to the database, and the last event type is
' mirrored into the registry.
Imports mPhoton_S.Constans
Imports mPhoton_S.modMain

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region " XL Related "
    ''' <summary>
    ''' Acts on a button press in XL mode according to XLPhase. WaitForStart hands off to
    ''' CalculateXLPhases. The two later phases end the session by storing or deleting the
    ''' recording, then drop back to continuous measurement.
    ''' </summary>
    Private Sub XLHandling()

        Select Case XLPhase
            Case XLMeasurement.WaitForStart
                CalculateXLPhases()
            Case XLMeasurement.WaitForEnd
                ' YES stores the session and NO deletes its recordings; either way the restart and
                ' beep that follow always run.
                If QuestionBoxYN(arrLang.Item("mDecision_037"), arrLang.Item("mDecision_038")) = Answer.YES Then
                    StoreSessionToDB(StopRecording)
                Else
                    DeleteRecordings(StopRecording)
                End If
                RestartContinousMeasurmentPhase()
                BeepLong()
            Case XLMeasurement.XLMeasurement
                ' Three-way question: any answer other than YES or NO is treated as cancel and
                ' leaves through Exit Sub, so the XL measurement keeps running with no restart and
                ' no beep.
                Dim Decision As Answer = QuestionBoxYNC(arrLang.Item("mDecision_037"), arrLang.Item("mDecision_045"))
                If Decision = Answer.YES Then
                    StoreSessionToDB(StopRecording)
                ElseIf Decision = Answer.NO Then
                    DeleteRecordings(StopRecording)
                Else
                    Exit Sub
                End If
                RestartContinousMeasurmentPhase()
                BeepLong()
        End Select
    End Sub

#End Region

#Region " Cyclic modes "
    ''' <summary>
    ''' In each listed phase, a YES answer ends delayed cyclic mode and stores the session; phases
    ''' not listed, such as Zeroing, ignore the press. Here the restart and beep come before
    ''' StoreSessionToDB, the reverse of the XL handler's order.
    ''' </summary>
    Private Sub DelayedCyclicHandling()
        Select Case DelayedCyclicPhase
            Case Constans.DelayedCyclic.Measurements
                If QuestionBoxYN(arrLang.Item("mDecision_033"), arrLang.Item("mDecision_034")) = Answer.YES Then
                    RestartContinousMeasurmentPhase()
                    BeepLong()
                    StoreSessionToDB(StopRecording)
                End If
            Case Constans.DelayedCyclic.BeforeStandby
                If QuestionBoxYN(arrLang.Item("mDecision_033"), arrLang.Item("mDecision_034")) = Answer.YES Then
                    RestartContinousMeasurmentPhase()
                    BeepLong()
                    StoreSessionToDB(StopRecording)
                End If
            Case Constans.DelayedCyclic.Standby
                If QuestionBoxYN(arrLang.Item("mDecision_033"), arrLang.Item("mDecision_034")) = Answer.YES Then
                    RestartContinousMeasurmentPhase()
                    BeepLong()
                    StoreSessionToDB(StopRecording)
                End If
        End Select
    End Sub
    ''' <summary>
    ''' WaitForStart computes the cycle schedule via CalculateCyclicPhases; the other listed phases
    ''' use the same stop-and-store confirmation as delayed cyclic mode. A press during
    ''' Cyclic.Zeroing does nothing.
    ''' </summary>
    Private Sub CyclicHandling()

        Select Case CyclicPhase
            Case Cyclic.WaitForStart
                CalculateCyclicPhases()
                BeepLong()
            Case Cyclic.Measurements
                If QuestionBoxYN(arrLang.Item("mDecision_033"), arrLang.Item("mDecision_034")) = Answer.YES Then
                    RestartContinousMeasurmentPhase()
                    BeepLong()
                    StoreSessionToDB(StopRecording)
                End If
            Case Cyclic.BeforeStandby
                If QuestionBoxYN(arrLang.Item("mDecision_033"), arrLang.Item("mDecision_034")) = Answer.YES Then
                    RestartContinousMeasurmentPhase()
                    BeepLong()
                    StoreSessionToDB(StopRecording)
                End If
            Case Cyclic.Standby
                If QuestionBoxYN(arrLang.Item("mDecision_033"), arrLang.Item("mDecision_034")) = Answer.YES Then
                    RestartContinousMeasurmentPhase()
                    BeepLong()
                    StoreSessionToDB(StopRecording)
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Puts the device straight into continuous Measurements, skipping Warming and Zeroing. It
    ''' restamps ContinousTime as the new reference point, clears the left button selection, shows
    ''' the save button and restarts the session timer.
    ''' </summary>
    Public Sub RestartContinousMeasurmentPhase()
        WorkMode = Work_Mode.Continous
        ContinousPhase = Continous.Measurements
        ContinousTime = Date.Now
        NaviBar.SelectLeftButton(LeftBtn.None)
        NaviBar.ShowSaveButton()
        Session1TimeStart()
    End Sub
#End Region

#Region " Continous mode"
    ''' <summary>
    ''' Only Warming reacts to a press: a YES answer cuts warm-up short and starts zeroing. Every
    ''' other phase is left unchanged.
    ''' </summary>
    Private Sub ContinousHandling()
        Select Case ContinousPhase
            Case Continous.Warming
                If QuestionBoxYN(arrLang.Item("mDecision_027"), arrLang.Item("mDecision_028")) = Answer.YES Then
                    ContinousPhase = Continous.Zeroing
                    ' Deadlines are offsets from ContinousTime, e.g. ZeroingTime = 60 and
                    ' Zero2Measure = 10 give the before-measurement point at +50 s and the zeroing
                    ' end, which is also the measurement start, at +60 s. DoZeroing, called below,
                    ' recomputes these three values from the current time.
                    ContinousBeforeMeasurementStart = ContinousTime.AddSeconds(ZeroingTime - Zero2Measure)
                    ContinousZeroingTimeEnd = ContinousTime.AddSeconds(ZeroingTime)
                    ContinousMeasurementStart = ContinousZeroingTimeEnd
                    ContinousPhase = Continous.Zeroing
                    DoZeroing()
                    ' Setting bolWarmedUp here makes CheckZero2ZeroTime start enforcing the
                    ' zeroing deadlines, and the WarmBroken error is raised.
                    bolZeroing = True
                    bolWarmedUp = True
                    modMain.SetError(Error_.WarmBroken)
                    NaviBar.SelectLeftButton(LeftBtn.BreakOff)
                    BeepLong()
                End If
            Case Continous.Zeroing

        End Select
    End Sub
#End Region

#Region " 3XL "
    ''' <summary>
    ''' Advances the 3XL state machine by comparing _3XLTime with the deadlines that
    ''' Calculate3XLPhases sets. Phase changes here are time-driven, while Calculate3XLPhases
    ''' handles the button-driven ones.
    ''' </summary>
    Private Sub Serve3XLMeasurments()
        Select Case _3XLPhase
            Case _3XLMeasurement.Defining
                ' Because this runs only while Start is not yet the selected button, the counter
                ' reset and hiding of the save button happen once on entering Defining, not on
                ' every call.
                If Not NaviBar.GetLeftButton(LeftBtn.Start) Then ' zmiana koloru tylko gdy inny niz GREEN
                    NaviBar.SelectLeftButton(LeftBtn.Start)
                    _3XLCounter = 0
                    NaviBar.HideSaveButton()
                End If
            Case _3XLMeasurement.WaitForStart
                ' Look-ahead check: if the next cycle would end past the zeroing deadline, zeroing
                ' is flagged to run first. E.g. SecondsCounter = 1000, cycle 300,
                ' SecondsNextZeroing = 1200 gives 1300 > 1200, so the flag is set. Once set, it
                ' stays until the zeroing end clears it.
                If bol3XLZeroRequired = False Then
                    Dim NextMeasure As Date = _3XLTime.AddSeconds(_3XLCycleLength)
                    Dim NextMeasureSeconds As Integer = SecondsCounter + _3XLCycleLength
                    If NextMeasureSeconds > SecondsNextZeroing Then
                        bol3XLZeroRequired = True
                    Else
                        bol3XLZeroRequired = False
                    End If
                End If
            Case _3XLMeasurement.Zeroing
                ' At the zeroing end, a counter of 0 waits for the user's Continue. Otherwise the
                ' counted measurement starts at once: recording is unpaused and its end is one
                ' cycle length later.
                If _3XLTime.CompareTo(_3XLZeroingTimeEnd) >= 0 Then
                    If _3XLCounter = 0 Then
                        _3XLPhase = _3XLMeasurement.WaitForStart
                        NaviBar.SelectLeftButton(LeftBtn._Continue)
                    Else
                        _3XLPhase = _3XLMeasurement.Measurement
                        _3XLMeasurementTimeEnd = _3XLTime.AddSeconds(_3XLCycleLength)
                        NaviBar.SelectLeftButton(LeftBtn.Break)
                        UnPauseRecording()
                        RequestUpdateCRCAfterZeroing()
                    End If
                    ' Both flags are cleared here so the next WaitForStart pass evaluates the
                    ' look-ahead afresh.
                    bolZeroing = False
                    bol3XLZeroRequired = False
                    BeepLong()
                    Session1TimeStart()
                End If
                ' Checked independently of the zeroing-end test above. bolBeforeMeasurement limits
                ' the Valve1 request to once per zeroing; Calculate3XLPhases and DoZeroing reset
                ' it to False.
                If _3XLTime.CompareTo(_3XLBeforeMeasurementStart) >= 0 Then
                    If Not bolBeforeMeasurement Then
                        bolBeforeMeasurement = True
                        SensorsZeroing(clsCom.ZeroingCodes.Valve1) 'Przedmuchuj cala droge przed zmiana konektora
                    End If
                End If
            Case _3XLMeasurement.Measurement
                ' Each Calculate3XLPhases call leads to exactly one measurement, either directly
                ' or after an inserted zeroing. So the counter equals the number of measurements:
                ' Defining → 1, Continue → 2, Continue → 3. After the third one ends, the phase
                ' becomes WaitForEnd; otherwise it returns to WaitForStart. Recording is paused in
                ' both cases.
                If _3XLTime.CompareTo(_3XLMeasurementTimeEnd) >= 0 Then
                    If _3XLCounter = 3 Then
                        _3XLPhase = _3XLMeasurement.WaitForEnd
                        NaviBar.SelectLeftButton(LeftBtn.Finish)
                        BlockUserDisplayMode()
                    Else
                        _3XLPhase = _3XLMeasurement.WaitForStart
                        NaviBar.SelectLeftButton(LeftBtn._Continue)
                    End If
                    PauseRecording()
                    BlockUserDisplayMode()
                    BeepLong()
                End If
                ' Runs on every call during Measurement, whether or not the cycle has just ended.
                CheckUserDisplayMode()
            Case _3XLMeasurement.WaitForEnd

        End Select
    End Sub
    ''' <summary>
    ''' Button-driven 3XL transitions. From Defining it starts the session with zeroing and begins
    ''' recording. From WaitForStart it either zeros first, when the look-ahead flag is set, or
    ''' starts a measurement lasting _3XLCycleLength seconds.
    ''' </summary>
    Private Sub Calculate3XLPhases()
        _3XLTime = Date.Now
        If _3XLPhase = _3XLMeasurement.Defining Then
            ' Same arithmetic as in continuous mode: the before-measurement point is Zero2Measure
            ' seconds before the zeroing end, measured from _3XLTime.
            _3XLBeforeMeasurementStart = _3XLTime.AddSeconds(ZeroingTime - Zero2Measure)
            _3XLZeroingTimeEnd = _3XLTime.AddSeconds(ZeroingTime)
            _3XLPhase = _3XLMeasurement.Zeroing
            DoZeroing()
            NaviBar.SelectLeftButton(LeftBtn.BreakOff)
            EnableRecording()
            ' Recording starts once per 3XL session here; later cycles only pause and unpause it.
            StartRecording(False)
            bolBeforeMeasurement = False
        ElseIf _3XLPhase = _3XLMeasurement.WaitForStart Then
            Dim IdealTimeMeasurementEnd As Date = _3XLTime.AddSeconds(_3XLCycleLength)
            If bol3XLZeroRequired = True Then
                _3XLPhase = _3XLMeasurement.Zeroing
                _3XLBeforeMeasurementStart = _3XLTime.AddSeconds(ZeroingTime - Zero2Measure)
                _3XLZeroingTimeEnd = _3XLTime.AddSeconds(ZeroingTime)
                NaviBar.SelectLeftButton(LeftBtn.BreakOff)
                DoZeroing()
                bolBeforeMeasurement = False
            Else
                _3XLPhase = _3XLMeasurement.Measurement
                _3XLMeasurementTimeEnd = _3XLTime.AddSeconds(_3XLCycleLength)
                NaviBar.SelectLeftButton(LeftBtn.Break)
                UnPauseRecording()
                Session1TimeStart()
            End If
        End If
        ' Incremented on every call whatever the phase, giving the measurement count that
        ' Serve3XLMeasurments compares with 3.
        _3XLCounter += 1
    End Sub
#End Region

#Region " zero2zero time server"
    ''' <summary>
    ''' Does nothing until warm-up is done. Past SecondsNextZeroing it raises NoZeroing. Past the
    ''' critical deadline, which is 1.5 times the interval, it also raises CryticalNoZeroing, but
    ''' only while OtherErrors(9) is not set.
    ''' </summary>
    Private Sub CheckZero2ZeroTime()
        If Not bolWarmedUp Then Return
        If SecondsCounter > SecondsNextZeroing Then
            SetError(Constans.Error_.NoZeroing)
            If OtherErrors(9) = False Then
                If SecondsCounter > SecondsCriticalNextZeroing Then
                    SetError(Constans.Error_.CryticalNoZeroing)
                End If
            End If
        End If
    End Sub
#End Region

#Region " zeroing code"
    ''' <summary>
    ''' Restarts the deadlines from now without adding a zeroing duration, e.g. SecondsCounter = 500
    ''' and Zero2ZeroTime = 600 give next 1100 and critical 1400. Unlike DoZeroing, it changes no
    ''' phase, flag or ventilation valve state.
    ''' </summary>
    Public Sub DoZeroingNoPurging()
        LastZeroingTime = ActualTime
        SecondsNextZeroing = SecondsCounter + Zero2ZeroTime
        SecondsCriticalNextZeroing = SecondsCounter + (1.5 * Zero2ZeroTime)

        ClearError(Constans.Error_.CryticalNoZeroing)
        ClearError(Constans.Error_.NoZeroing)
        ClearError(Constans.Error_.NoZeroing)
        ClearError(Constans.Error_.CryticalNoZeroing)

        SensorsZeroing(clsCom.ZeroingCodes.Valve1) 'Przedmuchuj cala droge przed zmiana konektora
    End Sub


    <Obsolete("NIGDZIE NIE WYWOLYWANA", True)> Public Sub DoZeroing_()
        LastZeroingTime = ActualTime
        If WorkMode = Work_Mode.Cyclic Or WorkMode = Work_Mode.DelayedCyclic Then

            NextZeroingTime = ActualTime.AddSeconds(CyclicZeroingTime + Zero2ZeroTime)
            CriticalNextZeroingTime = ActualTime.AddSeconds(CyclicZeroingTime + (1.5 * Zero2ZeroTime))
        Else
            NextZeroingTime = ActualTime.AddSeconds(ZeroingTime + Zero2ZeroTime)
            CriticalNextZeroingTime = ActualTime.AddSeconds(ZeroingTime + (1.5 * Zero2ZeroTime))
        End If
        ClearError(Constans.Error_.CryticalNoZeroing)
        ClearError(Constans.Error_.NoZeroing)
        bolZeroing = True
        bolBeforeMeasurement = False
        ClearError(Constans.Error_.NoZeroing)
        ClearError(Constans.Error_.CryticalNoZeroing)
        BlockUserDisplayMode()
        If ContinousPhase = Continous.Measurements And WorkMode = Work_Mode.Continous Then
            ContinousPhase = Continous.Zeroing
            ContinousBeforeMeasurementStart = ContinousTime.AddSeconds(ZeroingTime - Zero2Measure)
            ContinousZeroingTimeEnd = ContinousTime.AddSeconds(ZeroingTime)
            ContinousMeasurementStart = ContinousZeroingTimeEnd
            NaviBar.SelectLeftButton(LeftBtn.BreakOff)
            StoreSessionToDB(StopRecording)
        End If

    End Sub
    ''' <summary>
    ''' Starts a zeroing. Deadlines include the zeroing's own length, e.g. ZeroingTime = 60,
    ''' Zero2ZeroTime = 600 and SecondsCounter = 1000 give next 1660 and critical 1000 + 60 + 900 =
    ''' 1960. Cyclic modes use CyclicZeroingTime in place of ZeroingTime.
    ''' </summary>
    Public Sub DoZeroing()
        LastZeroingTime = ActualTime
        If WorkMode = Work_Mode.Cyclic Or WorkMode = Work_Mode.DelayedCyclic Then
            SecondsNextZeroing = SecondsCounter + CyclicZeroingTime + Zero2ZeroTime
            SecondsCriticalNextZeroing = SecondsCounter + CyclicZeroingTime + (1.5 * Zero2ZeroTime)
        Else
            SecondsNextZeroing = SecondsCounter + ZeroingTime + Zero2ZeroTime
            SecondsCriticalNextZeroing = SecondsCounter + ZeroingTime + (1.5 * Zero2ZeroTime)
        End If
        ClearError(Constans.Error_.CryticalNoZeroing)
        ClearError(Constans.Error_.NoZeroing)
        bolZeroing = True
        bolBeforeMeasurement = False
        ClearError(Constans.Error_.NoZeroing)
        ClearError(Constans.Error_.CryticalNoZeroing)

        ' Switches the PVH ventilation valve on for the zeroing.
        PVHData.SetValveState(Constans.PVH_VALVES.VentilationValve, Constans.PVH_VALVE_STATE.On_)

        BlockUserDisplayMode()
        ' If called during continuous measurement, the phase moves to Zeroing and the current
        ' session is stored before zeroing proceeds.
        If ContinousPhase = Continous.Measurements And WorkMode = Work_Mode.Continous Then
            ContinousPhase = Continous.Zeroing
            ContinousBeforeMeasurementStart = ContinousTime.AddSeconds(ZeroingTime - Zero2Measure)
            ContinousZeroingTimeEnd = ContinousTime.AddSeconds(ZeroingTime)
            ContinousMeasurementStart = ContinousZeroingTimeEnd
            NaviBar.SelectLeftButton(LeftBtn.BreakOff)
            StoreSessionToDB(StopRecording)
        End If

        BeepLong()
        ' These three continuous deadlines are recomputed from the current time in every mode,
        ' replacing any values set just above from the older ContinousTime.
        ContinousTime = Date.Now
        ContinousBeforeMeasurementStart = ContinousTime.AddSeconds(ZeroingTime - Zero2Measure)
        ContinousZeroingTimeEnd = ContinousTime.AddSeconds(ZeroingTime)
        ContinousMeasurementStart = ContinousZeroingTimeEnd

        ' Second-based forms of the same deadlines, e.g. SecondsCounter = 1000, ZeroingTime = 60
        ' and Zero2Measure = 10 give 1060 and 1050.
        TimeToZeroingEnd = SecondsCounter + ZeroingTime
        TimeToStartBeforMeasurements = TimeToZeroingEnd - Zero2Measure
        ModePhase = Mode_Phase.Zeroing

        ' Clears the Zero_sensors bit in the DigitInFuncInProgress mask and leaves the other bits
        ' unchanged.
        DigitInFuncInProgress = DigitInFuncInProgress And Not clsDigitIO.DigIOFunction.Zero_sensors


    End Sub

#End Region

#Region " timetable code"
    ''' <summary>
    ''' Sets slot 0 from the timetable phase: Standby and Measurements map to default, while Zeroing
    ''' and any unlisted phase map to useless.
    ''' </summary>
    Private Sub FindTimeTablePhaseColor()
        Select Case TimeTablePhase
            Case TimeTableMeasurements.Standby
                AllErrors(0) = modMain.Colors_Scheme.RESULTS_DEFAULT
            Case TimeTableMeasurements.Measurements
                AllErrors(0) = modMain.Colors_Scheme.RESULTS_DEFAULT
            Case TimeTableMeasurements.Zeroing
                AllErrors(0) = modMain.Colors_Scheme.RESULTS_USELESS
            Case Else
                AllErrors(0) = modMain.Colors_Scheme.RESULTS_USELESS
        End Select
    End Sub
#End Region

#Region " FindPhaseColors"
    ''' <summary>
    ''' In 3XL mode only the Zeroing phase marks results useless.
    ''' </summary>
    Private Sub Find3XLphaseColor()
        Select Case _3XLPhase
            Case _3XLMeasurement.Zeroing
                AllErrors(0) = modMain.Colors_Scheme.RESULTS_USELESS
                Exit Sub
            Case Else
                AllErrors(0) = modMain.Colors_Scheme.RESULTS_DEFAULT
        End Select
    End Sub
    Private Sub FindXLPhaseColor()
        Select Case XLPhase
            Case XLMeasurement.Zeroing
                AllErrors(0) = modMain.Colors_Scheme.RESULTS_USELESS
            Case Else
                AllErrors(0) = modMain.Colors_Scheme.RESULTS_DEFAULT
        End Select
    End Sub
    ''' <summary>
    ''' Zeroing, BeforeStandby and Standby mark results useless; Measurements and unlisted phases
    ''' map to default.
    ''' </summary>
    Private Sub FindDelayedCyclicColor()
        Select Case DelayedCyclicPhase
            Case Constans.DelayedCyclic.Zeroing
                AllErrors(0) = modMain.Colors_Scheme.RESULTS_USELESS
            Case Constans.DelayedCyclic.BeforeStandby
                AllErrors(0) = modMain.Colors_Scheme.RESULTS_USELESS
            Case Constans.DelayedCyclic.Standby
                AllErrors(0) = modMain.Colors_Scheme.RESULTS_USELESS
            Case Constans.DelayedCyclic.Measurements
                AllErrors(0) = modMain.Colors_Scheme.RESULTS_DEFAULT
            Case Else
                AllErrors(0) = modMain.Colors_Scheme.RESULTS_DEFAULT
        End Select
    End Sub
    ''' <summary>
    ''' A phase not listed here leaves AllErrors(0) holding whatever value it had before.
    ''' </summary>
    Private Sub FindCyclicPhaseColor()
        Select Case CyclicPhase
            Case Constans.Cyclic.WaitForStart
                AllErrors(0) = modMain.Colors_Scheme.RESULTS_DEFAULT
            Case Constans.Cyclic.Zeroing
                AllErrors(0) = modMain.Colors_Scheme.RESULTS_USELESS
            Case Constans.Cyclic.Measurements
                AllErrors(0) = modMain.Colors_Scheme.RESULTS_DEFAULT
            Case Constans.Cyclic.BeforeStandby
                AllErrors(0) = modMain.Colors_Scheme.RESULTS_USELESS
            Case Constans.Cyclic.Standby
                AllErrors(0) = modMain.Colors_Scheme.RESULTS_USELESS
        End Select
    End Sub
    ''' <summary>
    ''' As with the cyclic colours, a phase not listed leaves slot 0 unchanged.
    ''' </summary>
    Private Sub FindContPhaseColor()
        Select Case ContinousPhase
            Case Constans.Continous.Measurements
                AllErrors(0) = modMain.Colors_Scheme.RESULTS_DEFAULT
            Case Constans.Continous.Warming
                AllErrors(0) = modMain.Colors_Scheme.RESULTS_USELESS
            Case Constans.Continous.Zeroing
                AllErrors(0) = modMain.Colors_Scheme.RESULTS_USELESS
        End Select
    End Sub
#End Region

#Region " FindErrColors"
    ''' <summary>
    ''' Slot 2 from the thermos state: Error_ and NotReady map to error, Good only to unsafe, and
    ''' Best or no thermos at all to default.
    ''' </summary>
    Private Sub FindTermosErrColor()
        Select Case TermosStatus
            Case Constans.Termos_Status.NoTermos
                AllErrors(2) = modMain.Colors_Scheme.RESULTS_DEFAULT
            Case Constans.Termos_Status.Error_
                AllErrors(2) = modMain.Colors_Scheme.RESULTS_ERROR
            Case Constans.Termos_Status.NotReady
                AllErrors(2) = modMain.Colors_Scheme.RESULTS_ERROR
            Case Constans.Termos_Status.Good
                AllErrors(2) = modMain.Colors_Scheme.RESULTS_UNSAFE
            Case Constans.Termos_Status.Best
                AllErrors(2) = modMain.Colors_Scheme.RESULTS_DEFAULT
        End Select
    End Sub
    ''' <summary>
    ''' Slot 1 is one step more severe when bolDryerRequired is set, e.g. NotReady gives ERROR if
    ''' required and UNSAFE if not. A dryer state not listed leaves the slot unchanged.
    ''' </summary>
    Private Sub FindDryerErrColor()
        Select Case DryerState
            Case Constans.DRYER_STATE.NotReady
                AllErrors(1) = CByte(IIf(bolDryerRequired, modMain.Colors_Scheme.RESULTS_ERROR, modMain.Colors_Scheme.RESULTS_UNSAFE))
            Case Constans.DRYER_STATE.Good
                AllErrors(1) = CByte(IIf(bolDryerRequired, modMain.Colors_Scheme.RESULTS_UNSAFE, modMain.Colors_Scheme.RESULTS_DEFAULT))
            Case Constans.DRYER_STATE.Best
                AllErrors(1) = CByte(IIf(bolDryerRequired, modMain.Colors_Scheme.RESULTS_DEFAULT, modMain.Colors_Scheme.RESULTS_DEFAULT))
        End Select
    End Sub
    ''' <summary>
    ''' Slot 3 combines two groups of OtherErrors flags into the more severe result. With no flag
    ''' set, both locals keep the enum's default value.
    ''' </summary>
    Private Sub FindOtherErrColor()
        Dim tmpGeneral As Colors_Scheme, tmpError As Colors_Scheme

        If OtherErrors(1) Or OtherErrors(8) Then
            tmpGeneral = modMain.Colors_Scheme.RESULTS_UNSAFE
        End If
        If OtherErrors(7) Or OtherErrors(9) Or OtherErrors(10) Or OtherErrors(11) Or OtherErrors(18) Then
            tmpError = modMain.Colors_Scheme.RESULTS_ERROR
        End If
        ' Math.Max relies on the numeric order of Colors_Scheme, the same order FindHiError uses
        ' to rank severity.
        AllErrors(3) = Math.Max(tmpGeneral, tmpError)
    End Sub
    ''' <summary>
    ''' Scans slots 0 to 3 and keeps the largest value, so the worst of phase, dryer, thermos and
    ''' other colours wins. The slots hold whatever the Find... methods last wrote.
    ''' </summary>
    Friend Function FindHiError() As Colors_Scheme ' funkcja zwraca najwiekszy z numerow bledow, lub zero jesli zadnego nie bylo
        Dim Found As Colors_Scheme = Colors_Scheme.RESULTS_DEFAULT
        For ErrCounter As Byte = 0 To 3
            If Found < AllErrors(ErrCounter) Then Found = AllErrors(ErrCounter)
        Next
        Return Found
    End Function
    ''' <summary>
    ''' Localized dryer text. Best gives an empty string, so nothing is shown, and an unknown state
    ''' gives a fixed marker.
    ''' </summary>
    Friend Function GetDryerStatus() As String
        Select Case DryerState
            Case Constans.DRYER_STATE.NotReady
                Return arrLang.Item("mNaviErrors_014")
            Case Constans.DRYER_STATE.Good
                Return arrLang.Item("mNaviErrors_015")
            Case Constans.DRYER_STATE.Best
                'Dryer in best condition
                Return ""
            Case Else
                Return "*!*"
        End Select
    End Function
    ''' <summary>
    ''' Localized thermos text. No thermos gives an empty string, and an unknown state gives a fixed
    ''' marker.
    ''' </summary>
    Private Function GetTermosStatus() As String
        Select Case TermosStatus
            Case Constans.Termos_Status.NoTermos
                Return ""
            Case Constans.Termos_Status.Error_
                Return arrLang.Item("mNaviErrors_017")
            Case Constans.Termos_Status.NotReady
                'thermos not ready
                Return arrLang.Item("mNaviErrors_018")
            Case Constans.Termos_Status.Good
                'Thermos good
                Return arrLang.Item("mNaviErrors_019")
            Case Constans.Termos_Status.Best
                Return arrLang.Item("mNaviErrors_020")
            Case Else
                Return ";;'"
        End Select
    End Function
#End Region

    ''' <summary>
    ''' Writes one work-log event to the database. START always inserts a new row. Other events
    ''' insert a row the first time and then update that same row by W_ID, with the database's
    ''' getdate() as the time. The event type is then also stored in the registry.
    ''' </summary>
    Friend Sub SaveWorkLogToDB(ByVal LogType As Constans.Work_Log_Type)
        If WriteToWorkLog = False Then Exit Sub
        ' After FINISH or RESTART, writing is switched off, so every later call returns at the
        ' first check until WriteToWorkLog is set again.
        If LogType = LogType.FINISH Or LogType = LogType.RESTART Then WriteToWorkLog = False

        Dim ID As Byte = CByte(LogType)

        If LogType = LogType.START Then
            clsDataBase.mAddRecord(clsDataBase.TableName.WorkLog, "W_EVENT, W_WARM_STATUS, W_WARM_TEMP, W_SESSION, W_AMB_TEMP, W_MODE", ID.ToString & ", " & _
                GetWarmingStatus.ToString & ", " & _
                WarmingTemp.ToString & ", " & _
                RunNumber.ToString & ", " & _
                AmbientTemp.ToString & ", " & _
                CByte(WorkMode).ToString)
        Else

            ' LogRecNumber = 0 means no row exists yet. The id returned by mAddRecord is kept so
            ' later events overwrite that row rather than adding new ones.
            If LogRecNumber = 0 Then
                LogRecNumber = clsDataBase.mAddRecord(clsDataBase.TableName.WorkLog, "W_EVENT, W_WARM_STATUS, W_WARM_TEMP, W_SESSION, W_AMB_TEMP, W_MODE", _
                                                      ID.ToString & ", " & _
                                                      GetWarmingStatus.ToString & ", " & _
                                                      WarmingTemp.ToString & ", " & _
                                                      RunNumber.ToString & ", " & _
                                                      AmbientTemp.ToString & ", " & _
                                                      CByte(WorkMode).ToString)
            Else
                Dim Retval As Boolean = clsDataBase.mSaveRecord(clsDataBase.TableName.WorkLog, "W_DATETIME, W_EVENT, W_WARM_STATUS, W_WARM_TEMP, W_SESSION, W_AMB_TEMP, W_MODE", _
                                                   "getdate(), " & _
                                                   ID.ToString & ", " & _
                                                   GetWarmingStatus.ToString & ", " & _
                                                   WarmingTemp.ToString & ", " & _
                                                   RunNumber.ToString & ", " & _
                                                   AmbientTemp.ToString & ", " & _
                                                   CByte(WorkMode).ToString, "W_ID = " & LogRecNumber.ToString)
            End If
        End If

        Dim myKey As Microsoft.Win32.RegistryKey
        ' Opens the key for writing. OpenSubKey returns Nothing if the key is missing, and then
        ' the registry step is skipped.
        myKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\mPhoton\", True)
        If myKey IsNot Nothing Then
            myKey.SetValue("WorkLog", LogType, Microsoft.Win32.RegistryValueKind.DWord)
            myKey.Flush()
            myKey.Close()
        End If

    End Sub

    ''' <summary>
    ''' Warming status code for W_WARM_STATUS: 0 before warm-up and 2 once bolWarmedUp is set.
    ''' </summary>
    Private Function GetWarmingStatus() As Byte
        If bolWarmedUp = False Then
            Return 0
        Else
            If bolWarmedUp = True Then
                Return 2
            Else
                Return 3
            End If
        End If
    End Function

    ''' <summary>
    ''' Checks the warming status, logs the START event and runs the automatic backup, then warns if
    ''' less than 10% of the disk is free.
    ''' </summary>
    Private Sub CheckLastRun()
        CheckWarmingStatus()
        SaveWorkLogToDB(Constans.Work_Log_Type.START)
        ' The automatic backup, when Settings.SET_DB_AUTO_BACKUP says it is due.
        AutomaticDataBaseBackup(True)

        Dim freeBytesAvailable As ULong, totalNumberOfBytes As ULong, totalNumberOfFreeBytes As ULong
        Dim retvals As Boolean = GetDiskFreeSpaceEx(strHardDisk, freeBytesAvailable, totalNumberOfBytes, totalNumberOfFreeBytes)
        ' Compares the space available to the caller with a tenth of the disk size, e.g. a 500 GB
        ' disk with 40 GB free gives 50 > 40, so the warning is shown.
        If (CDbl(totalNumberOfBytes) * 0.1) > freeBytesAvailable Then
            MyMsgBox(cDecisionIco.EXCLAMATION, arrLang.Item("mMenuStr_033"), arrLang.Item("mDecision_098"))
        End If
    End Sub
End Class
