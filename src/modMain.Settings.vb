Partial Public Module modMain

    ''' <summary>
    ''' Loads the Settings row (SET_ID=1) and the times of the TimeCycle row (T_ID=1) into the
    ''' globals the menus, forms and the MODBUS server save them from, in the units they store.
    ''' Units, O2 reference, NO in NOx and formats are the device's here; LoadOperatorSettings
    ''' puts the operator's own over them.
    ''' </summary>
    Public Sub LoadSettings()
        Dim rec As Collection = clsDataBase.mGetRecord(clsDataBase.TableName.Settings, "*", "SET_ID=1", "")
        If rec IsNot Nothing Then
            AVRtime = CInt(rec("SET_TAVR"))
            LoadUnitsAndFormats(rec, "SET")

            ActiveFuelID = CInt(rec("SET_ACTIVE_FUEL"))
            ActiveObjectID = CInt(rec("SET_ACTIVE_OBJECT"))
            ActiveClientID = CInt(rec("SET_ACTIVE_CLIENT"))
            HomeCompanyID = CInt(rec("SET_HOME_COMPANY"))
            LastUserID = CInt(rec("SET_LAST_USER"))
            int_LastPrintoutNo = CInt(rec("SET_PRINTOUT_NO"))
            DemoModeFromDB = CInt(rec("SET_DEMO_MODE")) <> 0

            ' Service settings, stored ×1000 (Pitot factor) and ×10 (temperatures, pressure drop).
            intPitotCorr = CInt(rec("SET_PITOT_FACTOR"))
            PitotFactor = intPitotCorr / 1000
            bolDryerRequired = CInt(rec("SET_DRYER_REQUIRED")) <> 0
            TurnOffProgram = CInt(rec("SET_F12REACTION")) <> 0
            intCooler1ThresholdTemp = CInt(rec("SET_COLLER1_THRESHOLD_TEMP"))
            intHoseThresholdTemp = CInt(rec("SET_HOSE_THRESHOLD_TEMP"))
            intHoseSO2ThresholdTemp = CInt(rec("SET_HOSE_SO2_THRESHOLD_TEMP"))
            LeakageTestDelayTime = CInt(rec("SET_LEAKAGE_TEST_DELAY"))
            LeakageTestDurationTime = CInt(rec("SET_LEAKAGE_TEST_TIME"))
            MaxLeakageTestPressDrop = CInt(rec("SET_LEAKAGE_TEST_DROP"))
            LambdaEquationType = CType(rec("SET_LAMBDA_EQUATION"), Constans.LambdaCompute)
            MainTgasSens = CType(rec("SET_MAIN_TGAS_SENS"), Constans.Main_Temp_Sens)
            MainTambSens = CType(rec("SET_MAIN_TAMB_SENS"), Constans.Main_Temp_Sens)
            AnalyserProbeType = CType(rec("SET_ANALYSER_PROBE_TYPE"), Constans.Analyser_Probe_Type)
            DryerProbeType = CType(rec("SET_DRYER_PROBE_TYPE"), Constans.Dryer_Probe_Type)

            ' Set points of the heated probe, pumps and dryer, as the gas sampling screen keeps them.
            PVHData.PumpEfficiency_new = CInt(rec("SET_DRYER_POMP"))
            PVHData.PumpEfficiency2_new = CInt(rec("SET_PUMP2"))
            PVHData.HoseTemp_new = CInt(rec("SET_DRYER_HOSE"))
            PeltierDryerData.CoolerTemp_new = CInt(rec("SET_DRYER_COOLER1"))
            Pump1Mode = CByte(rec("SET_PUMP_1_MODE"))
            PumpWorkMode = CByte(rec("SET_PUMP_WORK_MODE"))
            BacklightLevel = CInt(rec("SET_BACKLIGHT"))
            intTCPModbusPort = CInt(rec("SET_MODBUS_PORT"))
            intModbusAddr = CInt(rec("SET_MODBUS_ADDR"))
        End If

        ' Times in seconds; the cyclic and period times of the memory slot in use.
        rec = clsDataBase.mGetRecord(clsDataBase.TableName.TimeCycle, "*", "T_ID=1", "")
        If rec IsNot Nothing Then
            ZeroingTime = CInt(rec("T_ZEROING_TIME"))
            Zero2ZeroTime = CInt(rec("T_ZERO2ZERO"))
            Zero2Measure = CInt(rec("T_BEFORE_MEASUREMENT_TIME"))
            XLCycleLength = CInt(rec("T_XL_TIME"))
            _3XLCycleLength = CInt(rec("T_3XL_TIME"))
            Dim strSlot As String = "T_CYCLIC_M" & CInt(rec("T_CYCLIC_MEMORY_INDEX")).ToString
            CyclicFullCycleTime = CInt(rec(strSlot & "_FULL_TIME"))
            CyclicMeasurmentTime = CInt(rec(strSlot & "_MEASURMENT_TIME"))
            CyclicZeroingTime = CInt(rec(strSlot & "_ZEROING_TIME_CYCLIC"))
            DCyclicFullCycleTimeEnd = CDate(rec(strSlot & "_FULL_CYCLE_TIME_END"))
            strSlot = "T_PERIOD_M" & CInt(rec("T_PERIOD_MEMORY_INDEX")).ToString
            PeriodMeasurmentTime = CInt(rec(strSlot & "_MEASURMENT_TIME"))
            PeriodZeroingTime = CInt(rec(strSlot & "_ZEROING_TIME_PERIOD"))
        End If
    End Sub

    ''' <summary>
    ''' Loads the operator's PersonSettings row (PS_ID = the person's P_SETTINGS) over the
    ''' device's values. An operator without a row gets one holding the current values, so that
    ''' the settings menu, the calendar and the MODBUS server can save to it.
    ''' </summary>
    Public Sub LoadOperatorSettings(ByVal UserID As Integer)
        Dim objPS_ID As Object = clsDataBase.mGetField(clsDataBase.TableName.Person, "P_SETTINGS", "P_ID = @id", "", New Object() {"@id", UserID})
        If objPS_ID Is Nothing Then Exit Sub

        Dim rec As Collection = clsDataBase.mGetRecord(clsDataBase.TableName.PersonSettings, "*", "PS_ID=@id", "", New Object() {"@id", CInt(objPS_ID)})
        If rec Is Nothing Then
            Dim intPS_ID As Integer = clsDataBase.mAddRecord(clsDataBase.TableName.PersonSettings, _
                "PS_TEMP_UNIT, PS_PRESS_ATM_UNIT, PS_PRESS_DIFF_UNIT, PS_O2_REL, PS_O2_SOURCE, PS_NO_IN_NOX, PS_NO_IN_NOX_SOURCE, PS_DATA_FORMAT, PS_TIME_FORMAT", _
                "@temp, @atm, @diff, @o2, @o2src, @nox, @noxsrc, @date, @time", _
                New Object() {"@temp", CInt(UnitTemp), "@atm", CInt(UnitPressAtm), "@diff", CInt(UnitPressDiff), "@o2", O2Level, "@o2src", O2LevelSource, _
                              "@nox", NOinNOx, "@noxsrc", NOinNOxSource, "@date", CInt(DateFormat), "@time", CInt(TimeFormat)})
            If intPS_ID > 0 Then clsDataBase.mSaveRecord(clsDataBase.TableName.Person, "P_SETTINGS", "@ps", "P_ID=@id", New Object() {"@ps", intPS_ID, "@id", UserID})
            Exit Sub
        End If

        LoadUnitsAndFormats(rec, "PS")
        ' The buffers take the new O2 reference and NO in NOx, as after SaveSettings.
        If pBuffers IsNot Nothing Then pBuffers.SetParameters(255, 255.0!, 255, 255.0!, 255.0!, 255.0!)
        If pBuffers_tmp IsNot Nothing Then pBuffers_tmp.SetParameters(255, 255.0!, 255, 255.0!, 255.0!, 255.0!)
    End Sub

    ''' <summary>
    ''' Units, O2 reference, NO in NOx and date and time formats from a Settings ("SET") or a
    ''' PersonSettings ("PS") row, which name them alike; each format is set with its strings.
    ''' </summary>
    Private Sub LoadUnitsAndFormats(ByVal rec As Collection, ByVal strPrefix As String)
        UnitTemp = CType(rec(strPrefix & "_TEMP_UNIT"), Constans.UnitSS)
        UnitPressAtm = CType(rec(strPrefix & "_PRESS_ATM_UNIT"), Constans.UnitSS)
        UnitPressDiff = CType(rec(strPrefix & "_PRESS_DIFF_UNIT"), Constans.UnitSS)
        O2Level = CByte(rec(strPrefix & "_O2_REL"))
        O2LevelSource = CByte(rec(strPrefix & "_O2_SOURCE"))
        NOinNOx = CByte(rec(strPrefix & "_NO_IN_NOX"))
        NOinNOxSource = CByte(rec(strPrefix & "_NO_IN_NOX_SOURCE"))
        DateFormat = CType(rec(strPrefix & "_DATA_FORMAT"), Constans.Date_Format)
        TimeFormat = CType(rec(strPrefix & "_TIME_FORMAT"), Constans.Time_Format)
        strDateFormat = GetDateFormatString(DateFormat)
        strTimeFormat = GetTimeFormatString(TimeFormat)
        strLongTimeFormat = strTimeFormat & ":ss"
        strDateTimeFormat = strDateFormat & " " & strTimeFormat
    End Sub

End Module
