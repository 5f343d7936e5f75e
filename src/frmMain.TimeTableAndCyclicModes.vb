' Runs three timed measurement schedules and builds the status text for the navigation bar. The
' cyclic and delayed cyclic modes work out absolute phase end times from fixed durations, in
' seconds, when a cycle starts. The timetable mode builds a list of daily start times from a
' database record, sorts it, and chains each cycle to the next start time. Each call to a Serve
' method compares a stored time with those end points, moves the phase forward, sets the
' ventilation valve, pauses or resumes recording, and calls the matching Calculate method once the
' full cycle end is reached. ServeNaviInfo uses call counters to rotate parameter, phase and error
' text.
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Builds the delayed cyclic status text. A header shows the configured durations in minutes
    ''' (seconds / 60, so 90 s prints as 1.5), followed by a line that depends on the current phase.
    ''' </summary>
    Private Function DelayedCyclicPhaseInfo() As Object
        Dim mString As String

        Select Case DelayedCyclicPhase
            Case Constans.DelayedCyclic.Zeroing
                Dim AktPeriod As System.TimeSpan
                ' The time left runs from DelayedCyclicTime to the end of the current phase, so it
                ' depends on that field being kept current.
                mString = arrLang("mNaviInfo_012") & " " & (CyclicZeroingTime / 60).ToString & "' +" & (CyclicMeasurmentTime / 60).ToString & "/" & (CyclicFullCycleTime / 60).ToString & ". " & arrLang("mNaviInfo_014") & (CyclicZeroingTime / 60).ToString & "'." & vbCrLf
                AktPeriod = DCyclicZeroingTimeEnd.Subtract(DelayedCyclicTime)
                mString = mString & arrLang("mNaviInfo_007") & " " & AktPeriod.Minutes.ToString & "'"
                ' Seconds are zero-padded so that 3 min 5 s prints as 3'05''. TimeSpan.Minutes is
                ' only the minute component (0-59).
                If AktPeriod.Seconds < 10 Then
                    mString = mString & "0" & AktPeriod.Seconds & "''" & vbCrLf
                Else
                    mString = mString & AktPeriod.Seconds & "''" & vbCrLf
                End If
                mString = mString & arrLang("mNaviInfo_002")

            Case Constans.DelayedCyclic.Measurements
                Dim AktPeriod As System.TimeSpan
                mString = arrLang("mNaviInfo_012") & " " & (CyclicZeroingTime / 60).ToString & "' +" & (CyclicMeasurmentTime / 60).ToString & "/" & (CyclicFullCycleTime / 60).ToString & ". " & arrLang("mNaviInfo_015") & (CyclicMeasurmentTime / 60).ToString & "'." & vbCrLf
                AktPeriod = DCyclicMeasurmentTimeEnd.Subtract(DelayedCyclicTime)
                mString = mString & arrLang("mNaviInfo_013") & " " & AktPeriod.Minutes.ToString & "'"
                If AktPeriod.Seconds < 10 Then
                    mString = mString & "0" & AktPeriod.Seconds & "''" & vbCrLf
                Else
                    mString = mString & AktPeriod.Seconds & "''" & vbCrLf
                End If
                mString = mString & arrLang("mNaviInfo_016")

            ' Both standby phases show the wall-clock time at which the next cycle starts, rather
            ' than a countdown.
            Case Constans.DelayedCyclic.BeforeStandby, Constans.DelayedCyclic.Standby
                mString = arrLang("mNaviInfo_012") & " " & (CyclicZeroingTime / 60).ToString & "' +" & (CyclicMeasurmentTime / 60).ToString & "/" & (CyclicFullCycleTime / 60).ToString & ". " & arrLang("mNaviInfo_017") & vbCrLf
                ' The hour is not padded but minutes and seconds are, e.g. 9:05:07.
                mString = mString & arrLang("mNaviInfo_018") & " " & DCyclicFullCycleTimeEnd.Hour.ToString & ":"
                If DCyclicFullCycleTimeEnd.Minute < 10 Then
                    mString = mString & "0" & DCyclicFullCycleTimeEnd.Minute.ToString & ":"
                Else
                    mString = mString & DCyclicFullCycleTimeEnd.Minute.ToString & ":"
                End If
                If DCyclicFullCycleTimeEnd.Second < 10 Then
                    mString = mString & "0" & DCyclicFullCycleTimeEnd.Second.ToString & vbCrLf
                Else
                    mString = mString & DCyclicFullCycleTimeEnd.Second.ToString & vbCrLf
                End If
                mString = mString & arrLang("mNaviInfo_016")

            Case Else
                ' Any phase not handled above returns this fixed marker string.
                mString = "&)("
        End Select
        Return mString
    End Function
    ''' <summary>
    ''' Starts a delayed cyclic cycle. Each end point is an absolute time counted from one Date.Now
    ''' reading. For example, with zeroing 120 s, measurement 600 s and full cycle 1800 s starting
    ''' at 10:00:00, zeroing ends at 10:02:00, measurement at 10:12:00 and the cycle at 10:30:00.
    ''' </summary>
    Public Sub CalculateDelayedCyclicPhases()
        DelayedCyclicTime = Date.Now
        ' The before-measurement point is Zero2Measure seconds before zeroing ends.
        DCyclicBeforeMeasurementStart = DelayedCyclicTime.AddSeconds(CyclicZeroingTime - Zero2Measure)
        DCyclicZeroingTimeEnd = DelayedCyclicTime.AddSeconds(CyclicZeroingTime)
        DCyclicMeasurmentTimeEnd = DCyclicZeroingTimeEnd.AddSeconds(CyclicMeasurmentTime)
        DCyclicBeforeStandbyTimeEnd = DCyclicMeasurmentTimeEnd.AddSeconds(CyclicBeforeStandbyTime)
        ' The full cycle end is counted from the cycle start, not chained after the standby end.
        DCyclicFullCycleTimeEnd = DelayedCyclicTime.AddSeconds(CyclicFullCycleTime)
        DelayedCyclicPhase = Constans.DelayedCyclic.Zeroing

        DoZeroing()

        ' The flag reset below re-arms the one-time sensor zeroing for this cycle. DCyclicSwitch
        ' is also cleared here.
        NaviBar.SelectLeftButton(LeftBtn.BreakOff)
        bolBeforeMeasurement = False
        DCyclicSwitch = False

        PauseRecording()

        ' The counter goes up after setup, so it counts cycles that have started.
        DCyclicCycleNumber += 1
    End Sub

    ''' <summary>
    ''' Advances the timetable phase by comparing TimeTableTime with the end points set by
    ''' CalculateTimeTablePhases. Each phase other than Standby first checks the full cycle end, so
    ''' reaching the next table start time starts a new cycle whatever phase is current.
    ''' </summary>
    Private Sub ServeTimeTableMeasurments()
        Select Case TimeTablePhase
            Case Constans.TimeTableMeasurements.Zeroing
                If TimeTableTime.CompareTo(TimeTableFullCycleTimeEnd) >= 0 Then
                    'end of this cycle through
                    'cycle doesn't start
                    CalculateTimeTablePhases()
                Else
                    ' Leaving zeroing resumes recording and starts the session timer only when a
                    ' session is open (session_1ID not 0).
                    If TimeTableTime.CompareTo(TimeTableZeroingTimeEnd) >= 0 Then
                        TimeTablePhase = Constans.TimeTableMeasurements.Measurements
                        bolZeroing = False
                        NaviBar.SelectLeftButton(LeftBtn.Break)
                        BeepLong()
                        If session_1ID <> 0 Then
                            UnPauseRecording()
                            Session1TimeStart()
                        End If
                    End If

                    ' This check also runs on the same call as the switch to Measurements.
                    ' bolBeforeMeasurement makes sure the sensor zeroing command is sent only once
                    ' per cycle, because CalculateTimeTablePhases resets the flag.
                    If TimeTableTime.CompareTo(TimeTableBeforeMeasurementStart) >= 0 Then
                        If Not bolBeforeMeasurement Then
                            bolBeforeMeasurement = True
                            SensorsZeroing(CByte(&H41S))
                        End If
                    End If
                End If
            Case Constans.TimeTableMeasurements.Measurements
                If TimeTableTime.CompareTo(TimeTableFullCycleTimeEnd) >= 0 Then
                    'end of this cycle through
                    'cycle doesn't start
                    CalculateTimeTablePhases()
                Else
                    ' At the end of measurement the valve is switched on. With an open session,
                    ' recording is paused and the user display mode is blocked.
                    If TimeTableTime.CompareTo(TimeTableMeasurementTimeEnd) >= 0 Then
                        TimeTablePhase = Constans.TimeTableMeasurements.BeforeStandby
                        PVHData.SetValveState(Constans.PVH_VALVES.VentilationValve, Constans.PVH_VALVE_STATE.On_)
                        If session_1ID <> 0 Then
                            PauseRecording()
                            BlockUserDisplayMode()
                        End If
                    End If
                End If
                ' Called on every pass through the Measurements phase, whichever branch ran.
                CheckUserDisplayMode()
            Case Constans.TimeTableMeasurements.BeforeStandby
                If TimeTableTime.CompareTo(TimeTableFullCycleTimeEnd) >= 0 Then
                    'end of this cycle through
                    'cycle doesn't start
                    CalculateTimeTablePhases()
                Else
                    ' Moves to Standby once the before-standby end is reached, then waits there
                    ' for the next start time.
                    If TimeTableTime.CompareTo(TimeTableBeforeStandbyEnd) >= 0 Then
                        TimeTablePhase = Constans.TimeTableMeasurements.Standby
                        PVHData.SetValveState(Constans.PVH_VALVES.VentilationValve, Constans.PVH_VALVE_STATE.On_)
                    End If
                End If
            Case Constans.TimeTableMeasurements.Standby
                ' Standby only waits for the next table start time. Reaching it starts the next
                ' cycle, signals with a beep and shows the save button.
                If TimeTableTime.CompareTo(TimeTableFullCycleTimeEnd) >= 0 Then
                    'end of this cycle through
                    CalculateTimeTablePhases()
                    'Signal
                    BeepLong()
                    NaviBar.ShowSaveButton()
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Loads the timetable settings, builds the sorted table and arms the first cycle. It returns
    ''' False when no slot is active. Otherwise it sets the phase to Standby with
    ''' TimeTableFullCycleTimeEnd as the waiting target, so the Standby case starts the first cycle
    ''' when that time comes.
    ''' </summary>
    Public Function InitializeTimeTableMeasurement() As Boolean
        'clear Globals
        TimeTableDB = Nothing

        TimeTableDB = clsDataBase.mGetRecord(clsDataBase.TableName.TimeCycle, "*", "", "")
        TimeTableNextCycleNumber = 0

        ' Selects which stored set of slots and durations the column names below refer to.
        TTMemorySet = TimeTableDB("T_PERIOD_MEMORY_INDEX")

        SortTimeTable()

        ' An empty table means no slot was active. Timetable mode then falls back to continuous
        ' measurement.
        If TimeTable.Length = 0 Then
            MyMsgBox(cDecisionIco.EXCLAMATION, arrLang("mDecision_016"), arrLang("mDecision_061"))
            If WorkMode = Constans.Work_Mode.TimeTable Then RestartContinousMeasurmentPhase()
            Return False
        Else
            ' Picks the first start time that is still ahead. For example, with a table of 08:00
            ' and 14:30 and the time now 10:00, index 1 is chosen and the wait runs until 14:30
            ' today.
            For i As Integer = 0 To TimeTable.Length - 1
                If DirectCast(TimeTable(i)("START_TIME"), Date).CompareTo(Date.Now()) > 0 Then
                    'Ac tual select is in the future
                    TimeTableNextCycleNumber = i
                    TimeTableFullCycleTimeEnd = DirectCast(TimeTable(TimeTableNextCycleNumber)("START_TIME"), Date)
                    WorkMode = Constans.Work_Mode.TimeTable

                    TimeTablePhase = Constans.TimeTableMeasurements.Standby
                    NaviBar.SelectLeftButton(LeftBtn.Break)
                    Return True
                End If
            Next

            'Actual time is after latest time from this days
            TimeTableNextCycleNumber = 0
            'Calculate first cycle start next day
            TimeTableFullCycleTimeEnd = DirectCast(TimeTable(0)("START_TIME"), Date).AddDays(1)
            ' Every start time today has passed (e.g. at 16:00), so the wait runs until the
            ' earliest entry tomorrow.
            WorkMode = Constans.Work_Mode.TimeTable

            TimeTablePhase = Constans.TimeTableMeasurements.Standby
            NaviBar.SelectLeftButton(LeftBtn.Break)

            Return True
        End If
    End Function
    ''' <summary>
    ''' Starts the timetable cycle at TimeTableNextCycleNumber. Phase end points count from now,
    ''' using the durations of the active set. For example, with TTMemorySet = 2 the zeroing column
    ''' is T_PERIOD_M2_ZEROING_TIME_PERIOD. The cycle ends at the next table entry's start time.
    ''' </summary>
    Private Sub CalculateTimeTablePhases()
        'only if ir is needed start a new cycle
        If TimeTable Is Nothing Then
            ' With no table built yet, the call only initializes and waits in Standby; no cycle
            ' starts.
            InitializeTimeTableMeasurement()
            Exit Sub
        End If
        'get actual system time
        TimeTableTime = Date.Now()
        'first step
        If TimeTableNextCycleNumber = 0 Then
            'get new values from DB (PVD) at start of the day or after a interruption
            SortTimeTable()
            ' Index 0 means a new round through the table. The table is re-sorted so its dates
            ' move to today, and an open session is stored and a new one started.
            If session_1ID <> 0 Then
                'close last and start a new session 1
                StoreSessionToDB(StopRecording())
                EnableRecording()
                StartRecording(False)
            End If
        End If
        'get end time from zero before measurement starts
        'getting point in time from display actualisation switch second before end of actual zeroing cycle
        TimeTableBeforeMeasurementStart = TimeTableTime.AddSeconds(TimeTableDB("T_PERIOD_M" & TTMemorySet & "_ZEROING_TIME_PERIOD") - Zero2Measure)
        ' Zeroing ends after the set's zeroing period. Measurement and before-standby end times
        ' follow from it in a chain.
        TimeTableZeroingTimeEnd = TimeTableTime.AddSeconds(TimeTableDB("T_PERIOD_M" & TTMemorySet & "_ZEROING_TIME_PERIOD"))
        'measurement end type, set by recording function
        TimeTableMeasurementTimeEnd = TimeTableZeroingTimeEnd.AddSeconds(TimeTableDB("T_PERIOD_M" & TTMemorySet & "_MEASURMENT_TIME"))
        'End time of the Standby phase
        TimeTableBeforeStandbyEnd = TimeTableMeasurementTimeEnd.AddSeconds(TimetableBeforeStandbyTime)
        'cycle end time
        'for display time
        If TimeTableNextCycleNumber < TimeTable.Length - 1 Then
            ' For example, with the table 08:00 and 14:30, starting entry 0 ends the cycle at
            ' 14:30. Starting entry 1 (the last) ends it at 08:00 the next day.
            TimeTableFullCycleTimeEnd = DirectCast(TimeTable(TimeTableNextCycleNumber + 1)("START_TIME"), Date)
        Else
            TimeTableFullCycleTimeEnd = DirectCast(TimeTable(0)("START_TIME"), Date).AddDays(1)
        End If

        'First phase of cyclic cycle
        TimeTablePhase = Constans.TimeTableMeasurements.Zeroing
        'zeroing of sensors (PVH and GFH)
        DoZeroing()
        'select odor concentration screen
        NaviBar.SelectLeftButton(LeftBtn.BreakOff)

        'no after zeroing measurement in cyclic mode
        bolBeforeMeasurement = False
        'call recording of laser values from PVH to Gfh
        PauseRecording()
        'number (tag) of measurment
        TimeTableCycleNumber = TimeTable(TimeTableNextCycleNumber)("NUMBER")
        'calculate next all next cycle values
        TimeTableNextCycleNumber += 1
        ' The index wraps after the last entry. The next start therefore re-sorts the table and
        ' renews the session.
        If TimeTableNextCycleNumber = TimeTable.Length Then
            TimeTableNextCycleNumber = 0
        End If
        ' The session time display is replaced by the AVR time display each time a cycle starts.
        If ResultsDisplayMode = Constans.DisplayMode.SessionTime Then ResultsDisplayMode = Constans.DisplayMode.AVRTime
    End Sub
    ''' <summary>
    ''' Builds TimeTable from the 25 slots (0 to 24) of the active set. There is one Collection per
    ''' slot whose _SET value is 1. START_TIME holds today's date at the slot's hour and minute,
    ''' with seconds set to zero, and NUMBER holds the slot index plus one. The entries are then put
    ''' in ascending START_TIME order.
    ''' </summary>
    Private Sub SortTimeTable()
        Dim ShortEntered As Boolean
        Dim NumberCtr2 As Integer
        Dim NumberCyclicsEntered As Integer = 0
        Dim TmpTime As DateTime
        Dim TmpTime2 As DateTime
        Dim TmpNumber As Integer
        Dim Today As DateTime
        Dim TopBorder As Integer
        Dim BottomBorder As Integer

        Today = Date.Now()

        ShortEntered = False
        NumberCtr2 = 0
        ' The first pass only counts active slots so the array can be sized before it is filled.
        Do While True
            'Select again active set
            If TimeTableDB("T_PERIOD_M" & TTMemorySet & "_" & NumberCtr2 & "_SET") = 1 Then
                NumberCyclicsEntered = NumberCyclicsEntered + 1
            End If
            NumberCtr2 = NumberCtr2 + 1
            If NumberCtr2 > 24 Then
                Exit Do
            End If
        Loop

        ' The old entries are dropped before the resize. Zero active slots gives an empty array,
        ' which InitializeTimeTableMeasurement reports.
        If Not TimeTable Is Nothing Then
            For BottomBorder = 0 To TimeTable.Length - 1
                TimeTable(BottomBorder) = Nothing
            Next

            TimeTable = Nothing
        End If

        'Create table with length of actual active entries
        'Due to starting with 0 decrementation by 1 is required
        ReDim TimeTable(NumberCyclicsEntered - 1)

        NumberCyclicsEntered = 0
        NumberCtr2 = 0

        Do While True
            'Create pointer to active entries
            If TimeTableDB("T_PERIOD_M" & TTMemorySet & "_" & NumberCtr2 & "_SET") = 1 Then
                TmpTime = DirectCast(TimeTableDB("T_PERIOD_M" & TTMemorySet & "_" & NumberCtr2 & "_VALUE"), Date)
                ' Only the time of day is taken from the stored value. The date is replaced by
                ' today's, so entries compare as times within one day.
                TmpTime = New Date(Today.Year, Today.Month, Today.Day, TmpTime.Hour, TmpTime.Minute, 0)
                TimeTable(NumberCyclicsEntered) = New Collection
                TimeTable(NumberCyclicsEntered).Add(TmpTime, "START_TIME", Nothing, Nothing)
                ' For example, if slots 3 and 7 hold 14:30 and 08:00, the entries are (14:30, 4)
                ' and (08:00, 8). After sorting they are (08:00, 8) then (14:30, 4).
                TimeTable(NumberCyclicsEntered).Add(NumberCtr2 + 1, "NUMBER", Nothing, Nothing)
                'Next active entry
                NumberCyclicsEntered = NumberCyclicsEntered + 1
            End If
            NumberCtr2 = NumberCtr2 + 1
            If NumberCtr2 > 24 Then
                Exit Do
            End If
        Loop

        'sort array in order of up start time
        For TopBorder = 0 To TimeTable.Length - 1
            'Set of svor variable to default, assume that list is sorted
            ShortEntered = False
            'Due to comparing of two elements comparetime
            'for last element with nothing
            For BottomBorder = 0 To TimeTable.Length - 2 - TopBorder
                ' Bubble sort. Each outer pass moves the latest remaining time to the end, so the
                ' inner range shrinks by TopBorder.
                TmpTime = DirectCast(TimeTable(BottomBorder)("START_TIME"), Date)
                If TmpTime.CompareTo(DirectCast(TimeTable(BottomBorder + 1)("START_TIME"), Date)) > 0 Then
                    'list not sorted up
                    'sort correct
                    TmpTime2 = TimeTable(BottomBorder)("START_TIME")
                    ' Swaps the two entries by clearing and refilling both Collections under the
                    ' same keys. The values of the first entry are saved beforehand.
                    TmpNumber = TimeTable(BottomBorder)("NUMBER")
                    'Exchange entries
                    TimeTable(BottomBorder).Clear()
                    TimeTable(BottomBorder).Add(TimeTable(BottomBorder + 1)("START_TIME"), "START_TIME", Nothing, Nothing)
                    TimeTable(BottomBorder).Add(TimeTable(BottomBorder + 1)("NUMBER"), "NUMBER", Nothing, Nothing)
                    TimeTable(BottomBorder + 1).Clear()
                    TimeTable(BottomBorder + 1).Add(TmpTime2, "START_TIME", Nothing, Nothing)
                    TimeTable(BottomBorder + 1).Add(TmpNumber, "NUMBER", Nothing, Nothing)
                    ShortEntered = True
                End If
            Next
            ' A pass with no swap means the list is already in order, so the sort stops early.
            If Not ShortEntered Then
                'No (furthe) change while sorting -> list all ready sorted up
                Exit For
            End If
        Next
    End Sub
    ''' <summary>
    ''' Advances the free-running cyclic phase in the same way as the timetable handler. Here the
    ''' cycle end comes from the fixed CyclicFullCycleTime, and WaitForStart only makes sure the
    ''' Start button and the save button are shown.
    ''' </summary>
    Private Sub ServeCyclicMeasurments()
        Select Case CyclicPhase
            Case Constans.Cyclic.WaitForStart
                'Request of start means that zeroing phase and the following
                'measurement phase must be started
                If Not NaviBar.GetLeftButton(LeftBtn.Start) Then
                    'start of cyclic phases start at zero phase
                    NaviBar.SelectLeftButton(LeftBtn.Start)
                    NaviBar.ShowSaveButton()
                End If
            Case Constans.Cyclic.Zeroing
                If CyclicTime.CompareTo(CyclicFullCycleTimeEnd) >= 0 Then
                    'bit zeroing of sensors and airvalve state)
                    'by old time
                    CalculateCyclicPhases()
                Else
                    ' Besides resuming recording, leaving zeroing here also requests a CRC update.
                    If CyclicTime.CompareTo(CyclicZeroingTimeEnd) >= 0 Then
                        CyclicPhase = Constans.Cyclic.Measurements
                        bolZeroing = False
                        NaviBar.SelectLeftButton(LeftBtn.Break)
                        BeepLong()

                        If session_1ID <> 0 Then
                            UnPauseRecording()
                            Session1TimeStart()
                        End If

                        RequestUpdateCRCAfterZeroing()
                    End If

                    'bit before measurement zeroing (GFH) 
                    If CyclicTime.CompareTo(CyclicBeforeMeasurementStart) >= 0 Then
                        ' The flag set here limits the zeroing command, with its fixed byte
                        ' argument, to once per cycle. CalculateCyclicPhases clears it again.
                        If Not bolBeforeMeasurement Then
                            bolBeforeMeasurement = True
                            SensorsZeroing(CByte(&H41S))
                        End If
                    End If
                End If
            Case Constans.Cyclic.Measurements
                If CyclicTime.CompareTo(CyclicFullCycleTimeEnd) >= 0 Then
                    'end of this cycle through
                    'cycle doesn't start
                    CalculateCyclicPhases()
                Else
                    ' The end of measurement is signalled by a beep before and after the valve is
                    ' switched.
                    If CyclicTime.CompareTo(CyclicMeasurementTimeEnd) >= 0 Then
                        CyclicPhase = Constans.Cyclic.BeforeStandby
                        'signal
                        BeepLong()
                        PVHData.SetValveState(Constans.PVH_VALVES.VentilationValve, Constans.PVH_VALVE_STATE.On_)
                        'signal
                        BeepLong()
                        If session_1ID <> 0 Then
                            PauseRecording()
                            BlockUserDisplayMode()
                        End If
                    End If
                End If
                CheckUserDisplayMode()
            Case Constans.Cyclic.BeforeStandby
                If CyclicTime.CompareTo(CyclicFullCycleTimeEnd) >= 0 Then
                    'end of this cycle through
                    'cycle doesn't start
                    CalculateCyclicPhases()
                Else
                    ' The valve is set on again when entering Standby, the same state that was set
                    ' at the end of measurement.
                    If CyclicTime.CompareTo(CyclicBeforeStandbyTimeEnd) >= 0 Then
                        CyclicPhase = Constans.Cyclic.Standby
                        PVHData.SetValveState(Constans.PVH_VALVES.VentilationValve, Constans.PVH_VALVE_STATE.On_)
                    End If
                End If
            ' In Standby nothing happens until the full cycle end. Then the next cycle starts and
            ' a beep sounds.
            Case Constans.Cyclic.Standby
                If CyclicTime.CompareTo(CyclicFullCycleTimeEnd) >= 0 Then
                    'end of this cycle through
                    CalculateCyclicPhases()
                    'Signal
                    BeepLong()
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Starts a free-running cycle using the same arithmetic as CalculateDelayedCyclicPhases, but
    ''' writes the Cyclic fields. Here the cycle number goes up before setup rather than after.
    ''' </summary>
    Public Sub CalculateCyclicPhases()
        'get actual system time
        CyclicTime = Date.Now()
        'get end time from zero before measurement starts
        CyclicBeforeMeasurementStart = CyclicTime.AddSeconds(CyclicZeroingTime - Zero2Measure)
        'zeroing time (PVH and GFH)
        CyclicZeroingTimeEnd = CyclicTime.AddSeconds(CyclicZeroingTime)
        'measurement end type, set by recording function
        CyclicMeasurementTimeEnd = CyclicZeroingTimeEnd.AddSeconds(CyclicMeasurmentTime)
        ' The before-standby end is chained after the measurement end. The full cycle end is
        ' counted from the cycle start.
        CyclicBeforeStandbyTimeEnd = CyclicMeasurementTimeEnd.AddSeconds(CyclicBeforeStandbyTime)
        'cycle end time for display time
        CyclicFullCycleTimeEnd = CyclicTime.AddSeconds(CyclicFullCycleTime)
        'cycle number increment at the cycle start
        CyclicCycleNumber += 1
        'First phase of cyclic cycle
        CyclicPhase = Constans.Cyclic.Zeroing
        'zeroing of sensors (PVH and GFH)
        DoZeroing()
        'select odor concentration screen
        NaviBar.SelectLeftButton(LeftBtn.BreakOff)

        'no after zeroing measurement in cyclic mode
        bolBeforeMeasurement = False
        'call recording of laser values from PVH to Gfh
        PauseRecording()
    End Sub

    ''' <summary>
    ''' Sets NaviBar.Text on each call. Parameter info takes priority while bolDispVariableInfo is
    ''' set. Otherwise phase info is shown, and in the error case it alternates with red error text.
    ''' </summary>
    Public Sub ServeNaviInfo()
        Dim mString As String = Nothing
        If bolDispVariableInfo = True Then
            ' The block text is written only on the first of three calls. The next two leave it in
            ' place, then the flag clears and normal display resumes.
            If PramInfoCnt = 0 Then
                NaviBar.ForeColor = System.Drawing.Color.Black
                ' A DispVariable of -1 selects cOptBlock.
                If DispVariable = -1 Then
                    mString = getBlockName(cOptBlock) & ": " & getBlockInfo(cOptBlock)
                Else
                    mString = getBlockName(DispVariable) & ": " & getBlockInfo(DispVariable)
                End If
            End If
            PramInfoCnt += CByte(1)
            If PramInfoCnt = 3 Then
                bolDispVariableInfo = False
                PramInfoCnt = 0
            End If
        Else
            ' When this condition holds, phase info is always shown in black.
            If Not OtherErrors(c_UnknownError) Or (bolDryerRequired = True And DryerState <> Constans.DRYER_STATE.Best) Or (bolDryerRequired = False) Then
                NaviBar.ForeColor = System.Drawing.Color.Black
                mString = InfoFromPhase()
            Else
                ' TglNaviError counts through 8 calls. On values 0-2 phase info is shown, and on 4
                ' the error text is shown in red. On 3 and 5-7 no string is built, so the last
                ' text stays visible.
                If TglNaviError < 3 Then
                    NaviBar.ForeColor = System.Drawing.Color.Black
                    mString = InfoFromPhase()
                ElseIf TglNaviError = 4 Then
                    NaviBar.ForeColor = System.Drawing.Color.IndianRed
                    mString = NaviErrors()
                End If
                TglNaviError += CByte(1)
                If TglNaviError = 8 Then TglNaviError = 0
            End If
        End If
        ' The bar is only updated when a string was built. VB treats Nothing and an empty string
        ' as equal here, so neither changes the bar.
        If mString <> Nothing Then NaviBar.Text = mString
    End Sub
End Class
