' Manages sensor warm-up, sensor zeroing and the recording of measurement sessions in the
' database. CheckWarmingStatus is polled and moves the continuous-mode timers into or out of the
' Warming phase. Zeroing runs on a thread-pool thread and raises SendCO2ZeroLevel while it works.
' A recording runs in a fixed order: EnableRecording inserts the Session row and sets session_1ID,
' StartRecording ends the pause, and StopRecording clears the ID and hands it to StoreSessionToDB.
' A non-zero session_1ID is the shared sign that a recording is open.
#Region "Imports"

Imports System.Threading

#End Region

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each call picks one branch. A continuous failure during warming restarts warming at its
    ''' minimum time. Otherwise a non-zero request word from the controller settings forces a new
    ''' warm-up. Otherwise the count advances until warming can be declared finished.
    ''' </summary>
    Private Sub CheckWarmingStatus()

        ' Resetting intWarmedUpCnt to 0 means at least eight more calls, each with settings
        ' present and no request word, must pass before the warmed-up branch below can run.
        If (OtherErrors(Error_.Continous_Failure) = True And ContinousPhase = Continous.Warming) Then

            'Reset warming time to minimum value
            WarmingTime = ContMinWarmingTime
            bolWarmedUp = False
            intWarmedUpCnt = 0

            ' Warming ends are in SecondsCounter units. The zeroing and measurement marks are
            ' wall-clock times. For example, with ZeroingTime 60 and Zero2Measure 10, the
            ' pre-measurement mark falls 50 s from now and zeroing ends, and measurement starts,
            ' at 60 s.
            ContinousWarmingEnd = SecondsCounter + WarmingTime
            ContinousMinWarmingEnd = SecondsCounter + PartialWarmingTime

            ContinousTime = DateTime.Now
            ContinousBeforeMeasurementStart = ContinousTime.AddSeconds(ZeroingTime - Zero2Measure)
            ContinousZeroingTimeEnd = ContinousTime.AddSeconds(ZeroingTime)
            ContinousMeasurementStart = ContinousZeroingTimeEnd

            ContinousPhase = Continous.Warming

            NaviBar.SelectLeftButton(LeftBtn.BreakOff)

            NaviBar.HideSaveButton()

        ElseIf (Not mainCPUSettings Is Nothing) Then

            ' Two settings bytes form a little-endian 16-bit value. For example, bytes 44 and 1
            ' give 44 + 1*256 = 300, which later becomes the warm-up length in SecondsCounter
            ' units.
            Dim Spare31 As Integer = mainCPUSettings(13) + (mainCPUSettings(14) * 256)

            If (Spare31 > 0) Then

                'Stop sensor warming
                If (ContinousPhase <> Continous.Warming And ContinousPhase <> Continous.Idle) Then
                    ' The message appears only when the request interrupts a phase past warming.
                    ' Idle and Warming are left silent.
                    ShowMsgBox(arrLang.Item("mNaviInfo_038"), arrLang.Item("mNaviInfo_037"))
                End If

                'Store Session 1
                If (session_1ID <> 0) Then
                    ' An open recording is closed before warming restarts. StopRecording clears
                    ' session_1ID, so the stored ID is the one that was active.
                    StoreSessionToDB(StopRecording)
                End If

                bolWarmedUp = False

                NaviBar.SelectLeftButton(LeftBtn.BreakOff)

                ContinousWarmingEnd = SecondsCounter + WarmingTime

                ContinousTime = DateTime.Now
                ContinousBeforeMeasurementStart = ContinousTime.AddSeconds(ZeroingTime - Zero2Measure)
                ContinousZeroingTimeEnd = ContinousTime.AddSeconds(ZeroingTime)
                ContinousMeasurementStart = ContinousZeroingTimeEnd

                ContinousPhase = Continous.Warming

                WorkMode = Work_Mode.Continous

                NaviBar.HideSaveButton()

                WarmingTime = ContMinWarmingTime

                ' This overrides the end set a few lines up. The warm-up actually ends Spare31
                ' seconds after the current SecondsCounter.
                ContinousWarmingEnd = SecondsCounter + Spare31

                ' Setting the count to 8 skips the counting branch. The next call in which the
                ' request word is 0 and the phase is still Warming goes directly to the warmed-up
                ' branch.
                intWarmedUpCnt = 8

            ElseIf (intWarmedUpCnt < 8) Then

                intWarmedUpCnt += 1

            ElseIf (ContinousPhase = Continous.Warming) Then

                bolWarmedUp = True

                ' Placing both warming ends one second in the past makes any check comparing
                ' SecondsCounter against them see warming as already over.
                ContinousWarmingEnd = SecondsCounter - 1
                ContinousMinWarmingEnd = SecondsCounter - 1

            End If

        End If

    End Sub


    ''' <summary>
    ''' Thread-pool entry point. params carries the boxed zeroing code queued by the overload below.
    ''' </summary>
    Private Sub SensorsZeroing(ByVal params As Object)

        Dim ZeroingCode As clsCom.ZeroingCodes = CType(params, clsCom.ZeroingCodes)

        Dim Buffer As Byte()

        Dim ZeroOK As Boolean

        'If Module 1 - check CO2 source
        If pMeasureBlocks(1) IsNot Nothing Then

            ' The CO2 zero reference is read from the module at block 1. Its address is shifted
            ' right by 4 to form the device address. Bytes 3 and 4 of the reply hold the level in
            ' ppm.
            Buffer = CType(pCom.ReadMemory_EE(pMeasureBlocks(1).address >> 4, 264, 0, 3, True, Nothing), Byte())

            If (Buffer IsNot Nothing) Then

                'CO2 ZeroLevel
                CO2ZeroLevel = (Buffer(3) + (Buffer(4) * 256))
                ' The ppm value is converted to percent with two decimals, the unit of the 0.04
                ' fallback used when the read or the module is missing.
                CO2ZeroLevel = ChangeUnit(CO2ZeroLevel, uPPM, uProc2DP, False)

            Else

                'CO2 ZeroLevel
                CO2ZeroLevel = 0.04F

            End If

        Else

            'CO2 ZeroLevel
            CO2ZeroLevel = 0.04F

        End If

        ' The flag stays raised from here until the end of the method, including after an
        ' exception, because it is reset outside the Try. The two-second pause happens with the
        ' flag already set and before any calibration starts.
        SendCO2ZeroLevel = True
        Thread.Sleep(2000)

        ' If any step throws, the remaining steps are skipped: the zeroed flag, the sensor
        ' restarts, the error update, bit &H40 clearing, the valve close and the beep. The
        ' exception is only written to the debug output.
        Try

            'Calibrate the oxygen sensor internally
            subKalibrujO2Parox()

            'Analyser module in process of zeroing...
            ZeroPVHPdiff()

            ' At most three zeroing attempts are made, stopping at the first success. ZeroOK keeps
            ' the result of the last attempt.
            For i As Integer = 0 To 2

                'Zeroing
                ZeroOK = pCom.makeZeroing(ZeroingCode, True, Nothing)

                If ZeroOK Then
                    Exit For
                End If

            Next

            'Sensors zeroed
            pBuffers.bolSensorsZeroed = True


            'Reset temperatures
            For k As Integer = 0 To Modules.Length - 1
                ' Every non-empty slot of Modules gets a restart, with its array index used as the
                ' sensor number.
                If Modules(k) IsNot Nothing Then
                    pCom.Restart_Sens(CType(k, Byte), True, Nothing)
                End If
            Next


            ' The error state follows the final zeroing result, even though the sensors were
            ' marked zeroed above whether or not it succeeded.
            If Not ZeroOK Then
                SetError(Error_.SensZeroingFailure)
            Else
                ClearError(Error_.SensZeroingFailure)
            End If

            'Zeroing finished
            DigitInFuncInProgress = DigitInFuncInProgress And Not &H40UI


            'CLOSE VENTILATION VALVE
            PVHData.SetValveState(Constans.PVH_VALVES.VentilationValve, Constans.PVH_VALVE_STATE.Off_)


            'Beep
            BeepShort()

        Catch ex As Exception
            Debug.WriteLine("Exception in SensorsZeroing(): " + ex.Message)
        End Try

        SendCO2ZeroLevel = False

    End Sub

    ''' <summary>
    ''' Returns at once. The work runs on a pool thread, with FULL_O2 used when no code is given.
    ''' </summary>
    Private Sub SensorsZeroing(Optional ByVal ZeroingCode As clsCom.ZeroingCodes = clsCom.ZeroingCodes.FULL_O2)
        ThreadPool.QueueUserWorkItem(New WaitCallback(AddressOf SensorsZeroing), ZeroingCode)
    End Sub

    ''' <summary>
    ''' A non-zero session_1ID chooses stop instead of start. Both directions ask for confirmation
    ''' first, and an RTC failure blocks both.
    ''' </summary>
    Public Sub ToggleRecording(ByVal sender As Object, ByVal e As EventArgs)

        If (OtherErrors(Error_.RTC_Failure)) Then

            MyMsgBox(cDecisionIco.EXCLAMATION, arrLang.Item("mDecision_016"), arrLang.Item("mDecision_066"))

        Else

            'Toggle recording
            If session_1ID = 0 Then

                'Measurement recording - start
                If QuestionBoxYN(arrLang.Item("mDecision_020"), arrLang.Item("mDecision_021")) = Answer.YES Then

                    ' XL and _3XL have no branch, so confirming there creates no session, yet
                    ' Session1TimeStart still runs.
                    Select Case WorkMode

                        Case Work_Mode.PLC

                            EnableRecording()
                            StartRecording()

                        Case Work_Mode.Continous

                            EnableRecording()
                            StartRecording()


                        ' The counter starts at 0 when recording begins inside a zeroing or
                        ' measurement phase, and at -1 otherwise. Outside the measurement phase,
                        ' StartRecording(False) leaves the recording paused.
                        Case Work_Mode.Cyclic

                            'Reset cycle counter
                            If CyclicPhase = Constans.Cyclic.Measurements Or CyclicPhase = Constans.Cyclic.Zeroing Then
                                CyclicCycleNumber = 0
                            Else
                                CyclicCycleNumber = -1
                            End If
                            EnableRecording()
                            If CyclicPhase <> Constans.Cyclic.Measurements Then
                                StartRecording(False)
                            Else
                                StartRecording()
                            End If


                        Case Work_Mode.DelayedCyclic

                            'Reset cycle counter
                            If DelayedCyclicPhase = Constans.DelayedCyclic.Zeroing Or DelayedCyclicPhase = Constans.DelayedCyclic.Measurements Then
                                DCyclicCycleNumber = 0
                            Else
                                DCyclicCycleNumber = -1
                            End If
                            EnableRecording()
                            If DelayedCyclicPhase <> Constans.DelayedCyclic.Measurements Then
                                StartRecording(False)
                            Else
                                StartRecording()
                            End If


                        Case Work_Mode.XL


                        Case Work_Mode._3XL


                        Case Work_Mode.TimeTable

                            EnableRecording()
                            If TimeTablePhase <> TimeTableMeasurements.Measurements Then
                                StartRecording(False)
                            Else
                                StartRecording()
                            End If

                    End Select

                    ' The session clock starts after the mode-specific start, even if
                    ' EnableRecording failed to create a row.
                    Session1TimeStart()

                End If


            Else
                'Measurement recording - stop
                If QuestionBoxYN(arrLang.Item("mDecision_020"), arrLang.Item("mDecision_022")) = Answer.YES Then

                    Select Case WorkMode

                        Case Work_Mode.PLC
                            ' StopRecording runs first and returns the old ID, so StoreSessionToDB
                            ' finalizes the session that has just been closed.
                            StoreSessionToDB(StopRecording())


                        Case Work_Mode.Continous
                            StoreSessionToDB(StopRecording())


                        Case Work_Mode.Cyclic
                            StoreSessionToDB(StopRecording())


                        Case Work_Mode.DelayedCyclic
                            StoreSessionToDB(StopRecording())


                        Case Work_Mode.XL


                        Case Work_Mode._3XL


                        Case Work_Mode.TimeTable
                            StoreSessionToDB(StopRecording())


                    End Select

                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Resets the relative session clock, and switches the results view to session time only when
    ''' the user chose that mode.
    ''' </summary>
    Private Sub Session1TimeStart()

        'Session time relative
        Session1Start = DateTime.Now()
        Session1Duration = Nothing

        If UserDisplayMode = DisplayMode.SessionTime Then
            ResultsDisplayMode = DisplayMode.SessionTime
        End If

    End Sub

    ''' <summary>
    ''' The Session row is removed first. If that fails, nothing else is deleted. Failures after
    ''' that point show a message but do not stop the remaining deletions.
    ''' </summary>
    Friend Sub DeleteRecordings(ByVal SessionID As Integer)

        'Delete session
        If Not clsDataBase.mDeleteRecords(clsDataBase.TableName.Session, "S_ID = " & SessionID.ToString) Then
            MyMsgBox(cDecisionIco.EXCLAMATION, arrLang.Item("mDecision_016"), arrLang.Item("mDecision_051"))
            Exit Sub
        End If

        'Find Results
        Dim Result As Collection() = CType(clsDataBase.mGetRecordsBySQL("SELECT R_ID FROM Result WHERE R_SESSION_1=" & SessionID.ToString, Nothing), Collection())

        ' Result IDs are fetched before the Result rows are deleted, so the analog in and out rows
        ' of each result can still be found by R_ID afterwards.
        If (Not Result Is Nothing) Then

            'Delete Results
            If Not clsDataBase.mDeleteRecords(clsDataBase.TableName.Result, "R_SESSION_1 = " & SessionID.ToString) Then
                MyMsgBox(cDecisionIco.EXCLAMATION, arrLang.Item("mDecision_016"), arrLang.Item("mDecision_055"))
            End If

            'Delete AnalogInResult/s, AnalogOutResult/s for found Results
            For i As Integer = 0 To Result.Length - 1

                If Not clsDataBase.mExecuteQuery("DELETE FROM AnaInResults WHERE AIR_RES_ID=" & Result(i).Item("R_ID")) Then
                    MyMsgBox(cDecisionIco.EXCLAMATION, arrLang.Item("mDecision_016"), arrLang.Item("mDecision_055"))
                End If

                If Not clsDataBase.mExecuteQuery("DELETE FROM AnaOutResults WHERE AOR_RES_ID=" & Result(i).Item("R_ID")) Then
                    MyMsgBox(cDecisionIco.EXCLAMATION, arrLang.Item("mDecision_016"), arrLang.Item("mDecision_055"))
                End If

            Next

        End If

            ' The session's settings and user-variable copies are deleted whether or not any
            ' results were found.
            If Not clsDataBase.mExecuteQuery("DELETE FROM AnaOutSettings WHERE AO_SID=" & SessionID) Then
                MyMsgBox(cDecisionIco.EXCLAMATION, arrLang.Item("mDecision_016"), arrLang.Item("mDecision_055"))
            End If

            If Not clsDataBase.mExecuteQuery("DELETE FROM AnaInSettings WHERE AI_SID=" & SessionID) Then
                MyMsgBox(cDecisionIco.EXCLAMATION, arrLang.Item("mDecision_016"), arrLang.Item("mDecision_055"))
            End If

            If Not clsDataBase.mExecuteQuery("DELETE FROM UserVariables WHERE UV_SID=" & SessionID) Then
                MyMsgBox(cDecisionIco.EXCLAMATION, arrLang.Item("mDecision_016"), arrLang.Item("mDecision_055"))
            End If

    End Sub

    ''' <summary>
    ''' Clears session_1ID before anything else, so later code sees no open recording. Returns the
    ''' previous ID, which is 0 if none was open, for StoreSessionToDB.
    ''' </summary>
    Public Function StopRecording() As Integer

        Dim TempID As Integer = session_1ID
        session_1ID = 0

        'Stop recording
        StatusBar.DisableToggle(IcoStatus.Recording)
        StatusBar.ResetStatusIco(IcoStatus.Recording, 0)

        RecPause = False

        Session1Start = Nothing
        Session1Duration = Nothing

        ' Session time has no meaning without a session, so both display modes fall back to
        ' averaging time.
        If (UserDisplayMode = Constans.DisplayMode.SessionTime) Then
            UserDisplayMode = Constans.DisplayMode.AVRTime
            ResultsDisplayMode = Constans.DisplayMode.AVRTime
        End If

        Return TempID

    End Function

    ''' <summary>
    ''' Does nothing unless EnableRecording produced an ID. It stamps S_DATE_CREATION with the
    ''' database server's getdate(). With WithPauseOn False, RecPause stays True as EnableRecording
    ''' left it.
    ''' </summary>
    Public Sub StartRecording(Optional ByVal WithPauseOn As Boolean = True)

        If (session_1ID <> 0) Then
            clsDataBase.mSaveRecord(clsDataBase.TableName.Session, "S_DATE_CREATION", " getdate()", "S_ID = " & session_1ID.ToString)
            If (WithPauseOn) Then
                RecPause = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' Pauses recording, then inserts a Session row built from the active object, fuel, user and
    ''' measurement settings. On success it stores the new ID in session_1ID and snapshots the
    ''' analog settings.
    ''' </summary>
    Public Sub EnableRecording()

        'Enable recording / pause
        RecPause = True

        'Save data into Session - table
        Dim SessionNames As String = "S_DATE_CREATION, S_OBJECT, S_FUEL, S_O2REL, S_NO_IN_NOX, S_AVR_TIME, S_OPERATOR, S_NAME, S_TYPE, S_COUNT, S_INFO"
        ' S_NAME is the local date as yyyyMMdd, an underscore, then the time as HHmmss. S_TYPE
        ' stores the work mode as a byte, and S_COUNT starts at 0.
        Dim SessionValues As String = "getdate(), " & ActiveObjectID.ToString & ", " & ActiveFuelID.ToString & ", " & O2Level.ToString & ", " & NOinNOx.ToString & ", " & AVRtime.ToString & ", " & ActiveUserID.ToString & ", '" & DateTime.Now.ToString("yyyyMMdd") & "_" & DateTime.Now.ToString("HHmmss") & "', " & CByte(WorkMode).ToString & ", 0, ''"

        ' Slots 0 to 23 and slot 115 each add a unit code and decimal-places column pair, named by
        ' slot number, only when a measurement block is assigned there.
        For i As Integer = 0 To 23

            If pMeasureBlocks(i) Is Nothing Then
                'Photon modul is not assigned to photon input i
            Else
                SessionNames += ",S_UNIT_" + i.ToString
                SessionValues += "," & pMeasureBlocks(i).baseUnit.PhotonCode
                SessionNames += ",S_DP_" + i.ToString
                SessionValues += "," & pMeasureBlocks(i).baseUnit.DP
            End If

        Next

        If Not pMeasureBlocks(115) Is Nothing Then

            SessionNames += ",S_UNIT_" + 115.ToString
            SessionValues += "," & pMeasureBlocks(115).baseUnit.PhotonCode
            SessionNames += ",S_DP_" + 115.ToString
            SessionValues += "," & pMeasureBlocks(115).baseUnit.DP

        End If

        session_1ID = clsDataBase.mAddRecord(clsDataBase.TableName.Session, SessionNames, SessionValues)

        ' mAddRecord returns the new key. A result of 0 or less is treated as failure and leaves
        ' session_1ID at 0, so the next toggle will try to start again.
        If session_1ID > 0 Then
            StatusBar.EnableToggle(IcoStatus.Recording)
            'Save current AnalogInSettings to database
            SaveAnaInSettingsWithSession(session_1ID)
            SaveAnaOutSettingsWithSession(session_1ID)
            ' Counts results saved to this session. StoreSessionToDB only finalizes a session when
            ' the count is above 0.
            intResultsCnt = 0
        Else
            session_1ID = 0
            MyMsgBox(cDecisionIco.EXCLAMATION, arrLang.Item("mDecision_016"), arrLang.Item("mDecision_052"))
        End If

    End Sub

    ''' <summary>
    ''' Finalizes a closed session: the result count, the time of its latest result, the duration,
    ''' and a fresh analog settings snapshot. A session with no counted results is left as inserted.
    ''' </summary>
    Public Sub StoreSessionToDB(ByVal SessionID As Integer)
        If SessionID = 0 Then Exit Sub

        If intResultsCnt > 0 Then

            'Find last Result in results
            Dim Result As Collection = clsDataBase.mGetRecord(clsDataBase.TableName.Result, "R_DATETIME", "R_SESSION_1 = " & SessionID.ToString, "R_ID DESC")

            'Save number of saved results
            If Not clsDataBase.mSaveRecord(clsDataBase.TableName.Session, "S_COUNT, S_DATETIME", intResultsCnt.ToString & ", '" & CStr(DirectCast(Result.Item("R_DATETIME"), Date)) & "'", "S_ID = " & SessionID.ToString) Then
                MyMsgBox(cDecisionIco.EXCLAMATION, arrLang.Item("mMenuStr_033"), arrLang.Item("mDecision_052"))
            End If

            Result = Nothing

            'Save session duration
            Dim SessionTime As TimeSpan = FindSessionTime(SessionID)
            ' Duration is truncated to whole seconds. For example, 125.9 s is stored as 125.
            If Not clsDataBase.mSaveRecord(CType(clsDataBase.TableName.Session, Byte), "S_DURATION", Fix(SessionTime.TotalSeconds).ToString, "S_ID = " & SessionID.ToString) Then
                MyMsgBox(cDecisionIco.EXCLAMATION, arrLang.Item("mMenuStr_033"), arrLang.Item("mDecision_052"))
            End If

            'Save AnalogIn and AnalogOut user variables
            'Current values
            SaveAnaInSettingsWithSession(SessionID)
            SaveAnaOutSettingsWithSession(SessionID)


        End If
    End Sub

    ''' <summary>
    ''' Copies the user's template analog-input row (AI_SID = 0) into a row for this session. It
    ''' updates the existing row when there is one, otherwise it inserts one. Then it gives the
    ''' session its own copies of the referenced user variables.
    ''' </summary>
    Private Sub SaveAnaInSettingsWithSession(ByVal SessionID As Integer)

        If SessionID = 0 Then Exit Sub

        Dim User As Collection
        Dim Session As Collection
        Dim UserVar As Collection

        Dim vntVarsIds As Integer()         'AnalogInVarsIds For UserID and SessionID = 0
        Dim vntVarsIdsNew As Integer()      'AnalogInVarsIds For SessionID
        Dim lngVarIdNew As Integer
        Dim lngAI_Id As Integer

        'Remember AnalogIn vars IDs For UserID and SessionID=0
        User = clsDataBase.mGetRecord(clsDataBase.TableName.AnaInSettings, "*", "AI_UID=" & ActiveUserID & " AND AI_SID=0", "")
        If Not User Is Nothing Then

            'Remember AnalogIn vars IDs
            ReDim vntVarsIds(7)
            vntVarsIdsNew = Nothing

            Dim strNames As String = "AI_UID, AI_SID"
            Dim strValues As String = "'" & ActiveUserID & "','" & SessionID & "'"
            For k As Integer = 0 To 7
                strNames = strNames & ",AI_VAR_ID_" & k & ",AI_SIGNAL_MIN_" & k & ",AI_SIGNAL_MAX_" & k & ",AI_VALUE_MIN_" & k & ",AI_VALUE_MAX_" & k & ",AI_TYPE_" & k & ",AI_TILT_" & k & ",AI_SHIFT_" & k
                ' All 8 channels take their 8 fields from the template, so the session row first
                ' points at the template's variable IDs until the loop below re-points them.
                strValues = strValues & ",'" & User("AI_VAR_ID_" & k) & "','" & User("AI_SIGNAL_MIN_" & k) & "','" & User("AI_SIGNAL_MAX_" & k) & "','" & User("AI_VALUE_MIN_" & k) & "','" & User("AI_VALUE_MAX_" & k) & "','" & User("AI_TYPE_" & k) & "','" & User("AI_TILT_" & k) & "','" & User("AI_SHIFT_" & k) & "'"
                vntVarsIds(k) = User("AI_VAR_ID_" & k)
            Next

            'Store current user vars for this session into AnalogInSettings table
            Session = clsDataBase.mGetRecord(clsDataBase.TableName.AnaInSettings, "*", "AI_UID=" & ActiveUserID & " AND AI_SID=" & SessionID, "")
            If Not (Session Is Nothing) Then
                ReDim vntVarsIdsNew(7)
                For k As Integer = 0 To 7
                    vntVarsIdsNew(k) = Session("AI_VAR_ID_" & k)
                Next
                lngAI_Id = CInt(Session("AI_ID"))
            End If

            ' lngAI_Id is still 0 unless a session row was found, which selects INSERT the first
            ' time and UPDATE on later calls, such as from StoreSessionToDB.
            If lngAI_Id > 0 Then

                'UPDATE
                clsDataBase.mSaveRecord(clsDataBase.TableName.AnaInSettings, strNames, strValues, "AI_ID=" & lngAI_Id)

            Else
                'INSERT
                lngAI_Id = clsDataBase.mAddRecord(clsDataBase.TableName.AnaInSettings, strNames, strValues)

            End If

            ' Only channels whose template variable ID is above 0 are processed. Each referenced
            ' variable is copied once per call, keyed by its template ID.
            If lngAI_Id > 0 Then

                'Also remember which AnalogIn user vars are added to this session
                Dim lngVarIds As New Collection
                For k As Integer = 0 To 7

                    'Save Variable to this session
                    If vntVarsIds(k) > 0 Then

                        'Load UserVariable
                        UserVar = clsDataBase.mGetRecord(clsDataBase.TableName.UserVariables, "*", "UV_ID=" & vntVarsIds(k), "")

                        If Not UserVar Is Nothing Then

                            'prepare variables for next if statement (2x)
                            strNames = "UV_UID, UV_SID, UV_NAME, UV_SHORT_NAME, UV_UNIT, UV_ACCURACY"
                            strValues = "'" & UserVar("UV_UID") & "','" & SessionID & "','" & SqlText(UserVar("UV_NAME")) & "','" & SqlText(UserVar("UV_SHORT_NAME")) & "','" & SqlText(UserVar("UV_UNIT")) & "','" & UserVar("UV_ACCURACY") & "'"

                            'test if UserVar was already added to lngVarIds
                            If Not lngVarIds.Contains(CStr(vntVarsIds(k))) Then

                                'Generate a new VariableID for this SessionID
                                If (vntVarsIdsNew Is Nothing) Then
                                    ' When there was no session row before, each variable gets a
                                    ' new row. Otherwise the variable ID already stored at the
                                    ' same channel is overwritten with fresh template data.
                                    lngVarIdNew = clsDataBase.mAddRecord(clsDataBase.TableName.UserVariables, strNames, strValues)
                                Else
                                    lngVarIdNew = vntVarsIdsNew(k)
                                    clsDataBase.mSaveRecord(clsDataBase.TableName.UserVariables, strNames, strValues, "UV_ID=@uvid", New Object() {"@uvid", lngVarIdNew})
                                End If
                                ' The copy's ID is cached under the template ID. If channels 2 and
                                ' 5 both use variable 17, channel 5 reuses the copy made for
                                ' channel 2 instead of creating a second one.
                                lngVarIds.Add(lngVarIdNew, CStr(vntVarsIds(k)))

                            Else
                                lngVarIdNew = CInt(lngVarIds(CStr(vntVarsIds(k))))
                            End If


                            'Connect new UserVariable to this SessionID
                            If lngVarIdNew > 0 Then
                                ' Re-points this channel of the session row from the template
                                ' variable to its session copy.
                                clsDataBase.mSaveRecord(clsDataBase.TableName.AnaInSettings, "AI_VAR_ID_" & k, "'" & lngVarIdNew & "'", "AI_ID=" & lngAI_Id)
                            End If

                        End If

                    End If

                Next

            End If

        End If

    End Sub

    'Text value for a quoted SQL literal
    Private Shared Function SqlText(ByVal value As Object) As String
        ' Doubles each single quote so the text can sit inside a quoted SQL literal. For example,
        ' it's becomes it''s.
        Return Convert.ToString(value).Replace("'", "''")
    End Function

End Class
