' Builds the first results screen, refreshes the values shown on results screens 1 and 2, and
' cycles among three results screens. It also applies color schemes to every result display and
' picks the heater mode from temperature levels read from the device. Each measurement pass runs
' through DoMeasurments, which dispatches on the work mode and drives the XL and delayed-cyclic
' phase state machines. Callbacks that take an Object state hand their work to the UI thread
' through MainForm.Invoke before touching controls. The phase machines advance only when the
' current time passes end times computed up front, so their Serve methods must be called
' repeatedly.
Imports mPhoton_S.Constans.Work_Mode
Imports mPhoton_S.Constans.MeasType
Imports mPhoton_S.Constans.DeviceType
Imports mPhoton_S.modMain
Imports System.Windows.Forms


Partial Public Class frmMain
    Inherits System.Windows.Forms.Form


#Region "Results 1-3 controls"

    ''' <summary>
    ''' Creates the eight result displays, the mini graph and the background for screen 1, all
    ''' hidden until ResultsShow_1 reveals them. Each display is stored in displaysScr1 at index
    ''' DisplayNumber - 11. The Name strings ("disp1".."disp8") differ from the field numbers;
    ''' setDisp routes by DisplayNumber, not Name.
    ''' </summary>
    Public Sub CreateResultsControls_1()

        res1Bg = New PictureBox
        disp18 = New clsResDisplay
        disp17 = New clsResDisplay
        disp16 = New clsResDisplay
        disp15 = New clsResDisplay
        disp14 = New clsResDisplay
        disp13 = New clsResDisplay
        disp12 = New clsResDisplay
        disp11 = New clsResDisplay

        mGraph = New clsMiniGraph


        ' 
        ' res1Bg
        ' 
        res1Bg.Size = New Size(640, 380)
        ' The background starts at y = 50 and fills 640x380, the area the display and graph
        ' coordinates below are laid out in.
        res1Bg.Location = New Point(0, 50)
        res1Bg.Image = clsResources.getBitmap("bg_Results1")
        res1Bg.Visible = False

        ' 
        ' disp8
        '
        disp18.DisplayNumber = 18
        ' The right-hand column (displays 15-18) uses the Medium type and gets no graph color or
        ' NameChanged handler, so choosing a variable there never feeds the mini graph.
        disp18.DisplayType = clsResDisplay.DispType.Medium
        disp18.Location = New Point(411, 232)
        disp18.Name = "disp8"
        disp18.Visible = False
        displaysScr1(7) = disp18

        ' 
        ' disp7
        '
        disp17.DisplayNumber = 17
        disp17.DisplayType = clsResDisplay.DispType.Medium
        disp17.Location = New Point(411, 173)
        disp17.Name = "disp7"
        disp17.Visible = False
        displaysScr1(6) = disp17

        ' 
        ' disp6
        ' 
        disp16.DisplayNumber = 16
        disp16.DisplayType = clsResDisplay.DispType.Medium
        disp16.Location = New Point(411, 114)
        disp16.Name = "disp6"
        disp16.Visible = False
        displaysScr1(5) = disp16

        ' 
        ' disp5
        ' 
        disp15.DisplayNumber = 15
        disp15.DisplayType = clsResDisplay.DispType.Medium
        disp15.Location = New Point(411, 55)
        disp15.Name = "disp5"
        disp15.Visible = False
        displaysScr1(4) = disp15
        ' 
        ' disp4
        ' 
        disp14.ColorOnGraph = mGraph.graph_.getColor(3)
        disp14.DisplayNumber = 14
        disp14.Location = New Point(6, 232)
        disp14.Name = "disp4"
        disp14.Visible = False
        ' When the user picks a variable on this display, setDisp receives DisplayNumber 14 and
        ' binds that variable to mini graph channel 3.
        AddHandler disp14.NameChanged, AddressOf setDisp
        displaysScr1(3) = disp14
        ' 
        ' disp3
        ' 
        disp13.ColorOnGraph = mGraph.graph_.getColor(2)
        disp13.DisplayNumber = 13
        disp13.Location = New Point(6, 173)
        disp13.Name = "disp3"
        disp13.Visible = False
        AddHandler disp13.NameChanged, AddressOf setDisp
        displaysScr1(2) = disp13
        ' 
        ' disp2
        ' 
        disp12.ColorOnGraph = mGraph.graph_.getColor(1)
        disp12.DisplayNumber = 12
        disp12.Location = New Point(6, 114)
        disp12.Name = "disp2"
        disp12.Visible = False
        AddHandler disp12.NameChanged, AddressOf setDisp
        displaysScr1(1) = disp12
        ' 
        ' disp1
        ' 
        disp11.ColorOnGraph = mGraph.graph_.getColor(0)
        disp11.DisplayNumber = 11
        disp11.Location = New Point(6, 55)
        disp11.Name = "disp1"
        disp11.Visible = False
        AddHandler disp11.NameChanged, AddressOf setDisp
        displaysScr1(0) = disp11
        ' 
        ' mGraph
        ' 
        mGraph.Location = New Point(0, 287)
        mGraph.Name = "mGraph"
        mGraph.Visible = False

        ' Controls added earlier sit above later ones in the WinForms z-order, so adding res1Bg
        ' last keeps the background beneath the displays and the graph.
        Me.Controls.Add(disp18)
        Me.Controls.Add(disp17)
        Me.Controls.Add(disp16)
        Me.Controls.Add(disp15)
        Me.Controls.Add(disp14)
        Me.Controls.Add(disp13)
        Me.Controls.Add(disp12)
        Me.Controls.Add(disp11)
        Me.Controls.Add(mGraph)
        Me.Controls.Add(res1Bg)
    End Sub

    ''' <summary>
    ''' Ignores state and runs setDisplays synchronously on MainForm's UI thread, because it updates
    ''' controls.
    ''' </summary>
    Public Sub refreshDisplays(ByVal state As Object)
        setDsp = Nothing
        setDsp = New Dlg_NoArgs(AddressOf setDisplays)
        MainForm.Invoke(setDsp)
    End Sub

    ''' <summary>
    ''' Refreshes only the active results screen. Screen 3 is refreshed through bigGraph in
    ''' showResults instead.
    ''' </summary>
    Public Sub setDisplays()
        Select Case activeResScr
            Case 1
                mGraph.Refresh()

                ' Mini graph channel i supplies the last, minimum and maximum values for display
                ' 11 + i, for channels 0 to 3.
                disp11.updateValue(mGraph.graph_.getLastValue(0))
                disp11.MinValue = mGraph.graph_.getMinValue(0)
                disp11.MaxValue = mGraph.graph_.getMaxValue(0)
                disp12.updateValue(mGraph.graph_.getLastValue(1))
                disp12.MinValue = mGraph.graph_.getMinValue(1)
                disp12.MaxValue = mGraph.graph_.getMaxValue(1)
                disp13.updateValue(mGraph.graph_.getLastValue(2))
                disp13.MinValue = mGraph.graph_.getMinValue(2)
                disp13.MaxValue = mGraph.graph_.getMaxValue(2)
                disp14.updateValue(mGraph.graph_.getLastValue(3))
                disp14.MinValue = mGraph.graph_.getMinValue(3)
                disp14.MaxValue = mGraph.graph_.getMaxValue(3)

                ' The right-hand displays have no graph channel, so each refresh passes them the
                ' fixed value -2147483647 instead of a reading.
                disp15.updateValue(-2147483647)
                disp16.updateValue(-2147483647)
                disp17.updateValue(-2147483647)
                disp18.updateValue(-2147483647)
            Case 2
                ' All four line graphs and four area graphs are redrawn before reading. Each
                ' display disp21..disp24 then takes channel 0 of the matching graph1_..graph4_.
                graph1_.Refresh()
                graph2_.Refresh()
                graph3_.Refresh()
                graph4_.Refresh()
                graphArea1_.Refresh()
                graphArea2_.Refresh()
                graphArea3_.Refresh()
                graphArea4_.Refresh()
                disp21.updateGraph()
                disp21.updateValue(graph1_.getLastValue(0))
                disp21.MinValue = graph1_.getMinValue(0)
                disp21.MaxValue = graph1_.getMaxValue(0)

                disp22.updateGraph()
                disp22.updateValue(graph2_.getLastValue(0))
                disp22.MinValue = graph2_.getMinValue(0)
                disp22.MaxValue = graph2_.getMaxValue(0)

                disp23.updateGraph()
                disp23.updateValue(graph3_.getLastValue(0))
                disp23.MinValue = graph3_.getMinValue(0)
                disp23.MaxValue = graph3_.getMaxValue(0)

                disp24.updateGraph()
                disp24.updateValue(graph4_.getLastValue(0))
                disp24.MinValue = graph4_.getMinValue(0)
                disp24.MaxValue = graph4_.getMaxValue(0)


                ' Displays 25 to 212 have no graph on this screen and get the same fixed value as
                ' displays 15-18.
                disp25.updateValue(-2147483647)
                disp26.updateValue(-2147483647)
                disp27.updateValue(-2147483647)
                disp28.updateValue(-2147483647)
                disp29.updateValue(-2147483647)
                disp210.updateValue(-2147483647)
                disp211.updateValue(-2147483647)
                disp212.updateValue(-2147483647)

            Case 3
        End Select

    End Sub

    ''' <summary>
    ''' Handles NameChanged from the left-hand displays of both screens; any other displayNo is
    ''' ignored. For example, display 13 choosing block 5 with dp 2 stores the name and block on the
    ''' mini graph and calls setVariable(2, 5, 2, True, 1). Displays 21-24 only set channel 0 of
    ''' their own graph and store no name.
    ''' </summary>
    Private Sub setDisp(ByVal name As String, ByVal blockNo As Integer, ByVal displayNo As Integer, ByVal dp As Integer)
        Select Case displayNo
            Case 11
                mGraph.Variable_1 = name
                mGraph.BlockNoVar_1 = blockNo
                mGraph.graph_.setVariable(0, blockNo, dp, True, 1)
            Case 12
                mGraph.Variable_2 = name
                mGraph.BlockNoVar_2 = blockNo
                mGraph.graph_.setVariable(1, blockNo, dp, True, 1)
            Case 13
                mGraph.Variable_3 = name
                mGraph.BlockNoVar_3 = blockNo
                mGraph.graph_.setVariable(2, blockNo, dp, True, 1)
            Case 14
                mGraph.Variable_4 = name
                mGraph.BlockNoVar_4 = blockNo
                mGraph.graph_.setVariable(3, blockNo, dp, True, 1)

            Case 21
                graph1_.setVariable(0, blockNo, dp, True, 1)
            Case 22
                graph2_.setVariable(0, blockNo, dp, True, 1)
            Case 23
                graph3_.setVariable(0, blockNo, dp, True, 1)
            Case 24
                graph4_.setVariable(0, blockNo, dp, True, 1)

        End Select
    End Sub

    ''' <summary>
    ''' Steps backward through screens 3, 2, 1 and wraps from 1 to 3, then redraws.
    ''' </summary>
    Private Sub switchResultsUp(ByVal sender As Object, ByVal e As EventArgs)
        If activeResScr > 1 Then
            activeResScr -= 1
        Else
            activeResScr = 3
        End If
        showResults()
    End Sub

    ''' <summary>
    ''' Steps forward through screens 1, 2, 3 and wraps from 3 to 1.
    ''' </summary>
    Private Sub switchResultsDown(ByVal sender As Object, ByVal e As EventArgs)
        If activeResScr < 3 Then
            activeResScr += 1
        Else
            activeResScr = 1
        End If
        showResults()
    End Sub

    ''' <summary>
    ''' Hides the other two screens before showing the active one, so two screens are never visible
    ''' together. With refresh_ = False it switches screens and records strScreenName but skips the
    ''' value update and the form repaint.
    ''' </summary>
    Private Sub showResults(Optional ByVal refresh_ As Boolean = True)
        Select Case activeResScr
            Case 1
                activeResScr = 1
                ResultsShow_2(False)
                ResultsShow_3(False)
                mGraph.graph_.Refresh()
                If refresh_ Then
                    setDisplays()
                End If
                ResultsShow_1(True)
                strScreenName = "scr_Results1"
            Case 2
                activeResScr = 2
                ResultsShow_1(False)
                ResultsShow_3(False)
                If refresh_ Then
                    setDisplays()
                End If
                ResultsShow_2(True)
                strScreenName = "scr_Results2"
            Case 3
                activeResScr = 3
                ResultsShow_1(False)
                ResultsShow_2(False)
                bigGraph.graph_.Refresh()
                If refresh_ Then
                    setDisplays()
                End If
                ResultsShow_3(True)
                strScreenName = "scr_Results3"
        End Select
        If refresh_ Then
            Refresh()
        End If
    End Sub

#End Region

#Region "Color functions"
    ''' <summary>
    ''' In an archive session, any requested scheme is replaced by RESULTS_ARCHIVE. The early exit
    ''' means the 20 displays and the big graph are recolored only when the scheme actually changes,
    ''' although DoMeasurments calls this on every pass.
    ''' </summary>
    Friend Sub setDisplayScheme(ByVal scheme As Colors_Scheme)
        If bolArchiveSession Then
            scheme = Colors_Scheme.RESULTS_ARCHIVE
        End If
        If activeScheme = scheme Then Exit Sub
        activeScheme = scheme

        disp11.setPhaseColors(scheme)
        disp12.setPhaseColors(scheme)
        disp13.setPhaseColors(scheme)
        disp14.setPhaseColors(scheme)
        disp15.setPhaseColors(scheme)
        disp16.setPhaseColors(scheme)
        disp17.setPhaseColors(scheme)
        disp18.setPhaseColors(scheme)

        disp21.setPhaseColors(scheme)
        disp22.setPhaseColors(scheme)
        disp23.setPhaseColors(scheme)
        disp24.setPhaseColors(scheme)
        disp25.setPhaseColors(scheme)
        disp26.setPhaseColors(scheme)
        disp27.setPhaseColors(scheme)
        disp28.setPhaseColors(scheme)
        disp29.setPhaseColors(scheme)
        disp210.setPhaseColors(scheme)
        disp211.setPhaseColors(scheme)
        disp212.setPhaseColors(scheme)

        bigGraph.setPhaseColors(scheme)
    End Sub
#End Region

#Region "Temperature warming"
    ''' <summary>
    ''' With no CPU settings loaded, marks the unit as not warmed up and returns without going near
    ''' the UI. Otherwise CheckWarmingStatus runs synchronously on the UI thread.
    ''' </summary>
    Private Sub CheckCPU_IR(ByVal state As Object)
        If mainCPUSettings Is Nothing Then
            bolWarmedUp = False
            Exit Sub
        End If

        Dim refresh_ As Dlg_NoArgs = New Dlg_NoArgs(AddressOf CheckWarmingStatus)
        MainForm.Invoke(refresh_)

    End Sub

    ''' <summary>
    ''' Sets HeaterMode and, where needed, intForcedHeatTemp from the smoothed ambient temperature
    ''' and the selected warming mode.
    ''' </summary>
    Private Sub findWarmingTemp()
        ' Hysteresis: the stored ambient changes only when the reading moves by more than 1. With
        ' 20 stored, a reading of 21 keeps 20 and a reading of 22 replaces it.
        If AmbientTemp < intLastAmbientTemp - 1 Or AmbientTemp > intLastAmbientTemp + 1 Then
            intLastAmbientTemp = AmbientTemp
        End If
        Select Case enWarmingMode
            Case WarmingMode.Auto
                ' Bytes 0 to 5 of the result hold three 16-bit levels. If the read fails, the
                ' previous levels stay in use.
                Dim read() As Byte = pCom.CPU_IR_ReadMem(clsCom.CPU_MemType.WorkArea, 1, 36, 0, True, Nothing)
                If Not read Is Nothing Then
                    ' Each level is little-endian and offset by 32768, and only results from 0 to
                    ' 10000 are accepted. For example, bytes &HE8, &H83 give 33768, so the level
                    ' is 1000. Out-of-range values leave the old level.
                    Dim i As Integer = CInt(read(1)) << 8 Or read(0)
                    i -= 32768
                    If i >= 0 And i <= 10000 Then
                        If i <> intTempLevel_1 Then
                            intTempLevel_1 = i
                        End If
                    End If
                    i = CInt(read(3)) << 8 Or read(2)
                    i -= 32768
                    If i >= 0 And i <= 10000 Then
                        If i <> intTempLevel_2 Then
                            intTempLevel_2 = i
                        End If
                    End If
                    i = CInt(read(5)) << 8 Or read(4)
                    i -= 32768
                    If i >= 0 And i <= 10000 Then
                        If i <> intTempLevel_3 Then
                            intTempLevel_3 = i
                        End If
                    End If
                End If

                ' Ambient is scaled by 10 to match the level units. With ambient 22 (220) and
                ' levels 250 and 300, the result is HKeepT0; with ambient 26 (260), HKeepT1; with
                ' ambient 31 (310), HKeepT2.
                If intLastAmbientTemp * 10 < intTempLevel_1 Then
                    HeaterMode = clsCom.Heater_Mode.HKeepT0
                ElseIf intLastAmbientTemp * 10 < intTempLevel_2 Then
                    HeaterMode = clsCom.Heater_Mode.HKeepT1
                Else
                    HeaterMode = clsCom.Heater_Mode.HKeepT2
                End If

            Case WarmingMode.DeltaWarming
                ' The delta target applies only when AmbientTemp is not -32768. Otherwise the
                ' heater falls back to HNoMaster with WarmingTemp, the same as for unknown modes.
                If AmbientTemp <> -32768 Then  'delta
                    HeaterMode = clsCom.Heater_Mode.HKeepTx
                    ' For example, a stored ambient of 21 and intDeltaWarmingFactor 50 give a
                    ' forced heat temperature of 260.
                    intForcedHeatTemp = intLastAmbientTemp * 10 + intDeltaWarmingFactor
                Else
                    HeaterMode = clsCom.Heater_Mode.HNoMaster
                    intForcedHeatTemp = WarmingTemp
                End If
            Case Else
                HeaterMode = clsCom.Heater_Mode.HNoMaster
                intForcedHeatTemp = WarmingTemp
        End Select
    End Sub

#End Region

#Region "Control_functions"

    ''' <summary>
    ''' Acts only with a Peltier dryer, copying the current dryer state into LastDryerStatus when it
    ''' has changed.
    ''' </summary>
    Private Sub checkDryer_Settings()
        If Not IsPeltierDryer Then Exit Sub

        If LastDryerStatus <> DryerState Then
            LastDryerStatus = DryerState
        End If
    End Sub



    ''' <summary>
    ''' Runs one measurement pass: the mode-specific step first, then flow errors, error colors, the
    ''' color scheme from the highest error, the zeroing refresh, and finally stopping recording on
    ''' error. An Idle state is switched to Continous with phase Idle, so the next pass serves
    ''' continuous measurement. nPoint does nothing, and Emergency leaves ActualTime unchanged.
    ''' </summary>
    Private Sub DoMeasurments()
        CheckZero2ZeroTime()
        Select Case WorkMode
            Case Idle
                ActualTime = Now
                WorkMode = Work_Mode.Continous
                ContinousPhase = Continous.Idle
                CheckLastRun()
            Case Work_Mode.Continous
                ContinousTime = Now
                ActualTime = ContinousTime
                ServeContinousMeasurments()
                FindContPhaseColor()
            Case Work_Mode.Cyclic
                CyclicTime = Now
                ActualTime = CyclicTime
                ServeCyclicMeasurments()
                FindCyclicPhaseColor()
            Case Work_Mode.DelayedCyclic
                DelayedCyclicTime = Now
                ActualTime = DelayedCyclicTime
                ServeDelayedCyclicMeasurments()
                FindDelayedCyclicColor()
            Case Work_Mode.XL
                XLTime = Now
                ActualTime = XLTime
                ServeXLMeasurments()
                FindXLPhaseColor()
            Case Work_Mode._3XL
                _3XLTime = Now
                ActualTime = _3XLTime
                Serve3XLMeasurments()
                Find3XLphaseColor()
            Case Work_Mode.TimeTable
                TimeTableTime = Now
                ActualTime = TimeTableTime
                ServeTimeTableMeasurments()
                FindTimeTablePhaseColor()
            Case Work_Mode.nPoint
            Case Work_Mode.Emergency
                ServeEmergencyMode()
            Case Work_Mode.PLC
                ActualTime = Now
                ServePLCMode()

        End Select

        ' The flow limits are exclusive at both ends. A GasFlow of 100 sets FlowErr2 and 2000 sets
        ' FlowErr3, while 150 through 1900 clears all three. FlowErr is cleared in every branch.
        If GasFlow < 150 Then
            ClearError(Error_.FlowErr)
            ClearError(Error_.FlowErr3)
            SetError(Error_.FlowErr2)
        ElseIf GasFlow > 1900 Then
            ClearError(Error_.FlowErr)
            ClearError(Error_.FlowErr2)
            SetError(Error_.FlowErr3)
        Else
            ClearError(Error_.FlowErr)
            ClearError(Error_.FlowErr2)
            ClearError(Error_.FlowErr3)
        End If
        ServeNaviInfo()
        FindTermosErrColor()
        FindDryerErrColor()
        FindOtherErrColor()
        ' This runs after this pass's error flags are set, so the scheme reflects the current
        ' errors.
        setDisplayScheme(FindHiError())

        MainMenu.RefreshZeroing()

        ' This comes last, so it sees every error set or cleared in this pass.
        StopRecOnError()
    End Sub

#Region "XL Measurements"
    ''' <summary>
    ''' XLPhase moves Zeroing -&gt; XLMeasurement -&gt; WaitForEnd. WaitForEnd does nothing here, so
    ''' the phase stays there until other code changes it.
    ''' </summary>
    Private Sub ServeXLMeasurments()
        Select XLPhase
            Case XLMeasurement.WaitForStart

                ' Selects Start only when it is not already selected, avoiding a reselect on every
                ' pass.
                If Not NaviBar.GetLeftButton(LeftBtn.Start) Then
                    NaviBar.SelectLeftButton(LeftBtn.Start)
                End If
            Case XLMeasurement.Zeroing
                ' When zeroing ends, recording and session timing start in the same pass as the
                ' phase change. The pre-measurement check below still runs in that pass.
                If XLTime.CompareTo(XLZeroingTimeEnd) >= 0 Then
                    NaviBar.SelectLeftButton(LeftBtn.Break)
                    XLPhase = XLMeasurement.XLMeasurement
                    bolZeroing = False
                    BeepLong()
                    StartRecording(True)
                    Session1TimeStart()
                    RequestUpdateCRCAfterZeroing()
                End If

                ' bolBeforeMeasurement makes this sensor zeroing fire once per run;
                ' CalculateXLPhases resets it.
                If XLTime.CompareTo(XLBeforeMeasurementStart) >= 0 Then
                    If Not bolBeforeMeasurement Then
                        bolBeforeMeasurement = True
                        SensorsZeroing(CType(65, clsCom.ZeroingCodes))
                    End If
                End If

            Case XLMeasurement.XLMeasurement
                ' Once the measurement end is reached, recording pauses and the Finish button is
                ' offered. CheckUserDisplayMode still runs on every pass of this phase.
                If XLTime.CompareTo(XLMeasurementTimeEnd) >= 0 Then
                    PauseRecording()
                    NaviBar.SelectLeftButton(LeftBtn.Finish)
                    XLPhase = XLMeasurement.WaitForEnd
                    BeepLong()
                    BlockUserDisplayMode()
                End If
                CheckUserDisplayMode()

            Case XLMeasurement.WaitForEnd
        End Select

    End Sub
    ''' <summary>
    ''' Sets up the XL timeline from now. For example, ZeroingTime 300, Zero2Measure 30 and
    ''' XLCycleLength 600 give the pre-measurement zeroing at +270 s, the zeroing end at +300 s and
    ''' the measurement end at +900 s. It must run before ServeXLMeasurments, because it sets
    ''' XLPhase to Zeroing and clears bolBeforeMeasurement.
    ''' </summary>
    Private Sub CalculateXLPhases()
        XLTime = Now
        XLBeforeMeasurementStart = XLTime.AddSeconds(ZeroingTime - Zero2Measure)
        XLZeroingTimeEnd = XLTime.AddSeconds(ZeroingTime)
        XLMeasurementTimeEnd = XLZeroingTimeEnd.AddSeconds(XLCycleLength)

        XLPhase = XLMeasurement.Zeroing
        DoZeroing()
        NaviBar.SelectLeftButton(LeftBtn.BreakOff)
        NaviBar.HideSaveButton()
        EnableRecording()
        bolBeforeMeasurement = False
    End Sub

#End Region


#Region "Delayed cyclic measurement"


    ''' <summary>
    ''' Cycles through Zeroing, Measurements, BeforeStandby and Standby. Every phase first checks
    ''' the full-cycle end and restarts through CalculateDelayedCyclicPhases, so a late pass starts
    ''' a new cycle instead of advancing. Recording is paused or resumed only when session_1ID is
    ''' nonzero.
    ''' </summary>
    Private Sub ServeDelayedCyclicMeasurments()


        Select Case DelayedCyclicPhase
            Case DelayedCyclic.Zeroing
                ' The full-cycle check comes first so a long gap between passes skips straight to
                ' a new cycle.
                If DelayedCyclicTime.CompareTo(DCyclicFullCycleTimeEnd) >= 0 Then
                    CalculateDelayedCyclicPhases()
                    Exit Sub
                End If

                If DelayedCyclicTime.CompareTo(DCyclicZeroingTimeEnd) >= 0 Then
                    DelayedCyclicPhase = DelayedCyclic.Measurements
                    bolZeroing = False
                    NaviBar.SelectLeftButton(LeftBtn.Break)
                    BeepLong()
                    If session_1ID <> 0 Then
                        UnPauseRecording()
                        Session1TimeStart()
                    End If
                    RequestUpdateCRCAfterZeroing()
                End If

                If DelayedCyclicTime.CompareTo(DCyclicBeforeMeasurementStart) >= 0 Then
                    If Not bolBeforeMeasurement Then
                        bolBeforeMeasurement = True
                        SensorsZeroing(CType(65, clsCom.ZeroingCodes))
                    End If
                End If

            Case DelayedCyclic.Measurements
                ' ElseIf gives the full-cycle end priority over the measurement end when both have
                ' passed.
                If DelayedCyclicTime.CompareTo(DCyclicFullCycleTimeEnd) >= 0 Then
                    CalculateDelayedCyclicPhases()
                ElseIf DelayedCyclicTime.CompareTo(DCyclicMeasurmentTimeEnd) >= 0 Then
                    DelayedCyclicPhase = DelayedCyclic.BeforeStandby
                    ' The ventilation valve is switched on when measuring stops, and again on
                    ' entering Standby.
                    PVHData.SetValveState(PVH_VALVES.VentilationValve, PVH_VALVE_STATE.On_)
                    If session_1ID <> 0 Then
                        PauseRecording()
                        BlockUserDisplayMode()
                    End If
                End If
                CheckUserDisplayMode()
            Case DelayedCyclic.BeforeStandby
                If DelayedCyclicTime.CompareTo(DCyclicFullCycleTimeEnd) >= 0 Then
                    CalculateDelayedCyclicPhases()
                    Exit Sub
                End If
                If DelayedCyclicTime.CompareTo(DCyclicBeforeStandbyTimeEnd) >= 0 Then
                    DelayedCyclicPhase = DelayedCyclic.Standby
                    PVHData.SetValveState(PVH_VALVES.VentilationValve, PVH_VALVE_STATE.On_)
                End If
            Case DelayedCyclic.Standby
                ' Standby only waits. At the cycle end it restarts the timeline, then beeps and
                ' shows the save button.
                If DelayedCyclicTime.CompareTo(DCyclicFullCycleTimeEnd) >= 0 Then
                    CalculateDelayedCyclicPhases()
                    BeepLong()
                    NaviBar.ShowSaveButton()
                    Exit Sub
                End If
        End Select
    End Sub

#End Region


#End Region

End Class
