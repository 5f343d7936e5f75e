' Refreshes one menu bar's shown state by dispatching on its numeric Code. Each branch sets some
' of ValueText, ValueData, AdditionalSelected, IsChecked, Visible and the enabled state, drawing
' on global settings, connection flags, database counts and fields, the sensor set and the files
' in the backup folder. Fixed codes are handled first, then ranges of codes that start at values
' held in GlobalVariables.PhotonMenu and stand for rows of dynamic lists. Many branches read
' ValueData, so it must already hold the bar's current value before the call. A code that no
' branch matches leaves the bar unchanged.
Option Explicit On 

Imports System.Collections.Generic
Imports System.IO
Imports mPhoton_S.clsDataBase
Imports mPhoton_S.Constans


Partial Public Class mMenuBar
    Inherits mButtonLayout

#Region "Public Method"

    ''' <summary>
    ''' Rebuilds this bar's display from Code and ValueData. A branch only writes the properties it
    ''' names, so anything it leaves alone keeps its value from the last refresh. That holds in
    ''' particular for the mapping branches, where a ValueData with no listed case keeps the earlier
    ''' AdditionalSelected.
    ''' </summary>
    Public Sub BarRefresh()

        Dim mMenu As mMenu = Parent, rec, recClient As Collection
        Dim dInfo As DirectoryInfo, fInfo As FileInfo()
        ' _nr holds the largest numeric backup suffix found so far and _bkpFileIndex the position
        ' of that file in fInfo; both are used only by case 113.
        Dim _nr As UInt64, _bkpFileIndex As Integer, _dtBK As DateTime
        Dim k As Integer

        ' Select Case tests its cases from top to bottom and runs only the first match. If a
        ' dynamic range below ever overlapped a fixed code above, the fixed code would win.
        Select Case Code

            Case 8 ' License

                ' ValueData is replaced with the result of mCount for the Session table with an
                ' empty filter, and ValueText shows the same number.
                ValueData = mCount(TableName.Session, "", Nothing)
                ValueText = ValueData.ToString

            Case 10, 11  'Analyser, dryer --------------------------------------------

                ' Codes 10 and 11 share one connection flag, so both bars are enabled or disabled
                ' together.
                If GlobalVariables.IsAnaOutsConnected Then
                    EnableBar()
                Else
                    DisableBar()
                End If

            Case 12  'Analog inputs  -------------------------------------------------

                If clsComAnaIns.bolAnaInsConnected Then
                    EnableBar()
                Else
                    DisableBar()
                End If

            Case 13  'Digit inputs & outputs

                If IsDigitIOsConnected Then
                    EnableBar()
                Else
                    DisableBar()
                End If

            Case 16  ' Fuels

                Dim FuelName As String = ""
                ' The name is looked up by ActiveFuelID. An empty result, including a missing row,
                ' shows the language text instead of a fuel name.
                FuelName = CStr(mGetField(TableName.Fuel, "F_NAME", "F_ID = " & ActiveFuelID.ToString, ""))
                If FuelName <> "" Then
                    ValueText = modMain.FuelName(FuelName)
                Else
                    ValueText = CStr(GlobalVariables.arrLang("mDecision_068"))
                End If

            Case 17 ' Averaging times

                ' AdditionalControls(8) is usable only while session_1ID is non-zero and recording
                ' is not paused; otherwise it is disabled and greyed. This branch needs at least
                ' nine additional controls.
                If session_1ID <> 0 And RecPause = False Then
                    AdditionalControls(8).Enabled = True
                    AdditionalControls(8).TextColor = Color.White
                    AdditionalControls(8).Invalidate()
                Else
                    AdditionalControls(8).Enabled = False
                    AdditionalControls(8).TextColor = Color.Gray
                    AdditionalControls(8).Invalidate()
                End If

                ' In averaging-time display mode ValueData holds the time. For example, 10 selects
                ' option 2 and shows "10" followed by the s unit name. A time not in the list
                ' keeps the previous selection.
                If UserDisplayMode = Constans.DisplayMode.AVRTime Then
                    Select Case ValueData
                        Case 2
                            AdditionalSelected = 0
                        Case 6
                            AdditionalSelected = 1
                        Case 10
                            AdditionalSelected = 2
                        Case 20
                            AdditionalSelected = 3
                        Case 30
                            AdditionalSelected = 4
                        Case 60
                            AdditionalSelected = 5
                        Case 120
                            AdditionalSelected = 6
                        Case 180
                            AdditionalSelected = 7
                    End Select
                    ValueText = ValueData.ToString & NazwaJednostki(UnitSS.s)
                Else
                    ' In any other display mode option 8 is selected and the text is built from "1
                    ' ", Chr(247) and " N" rather than from ValueData.
                    AdditionalSelected = 8
                    ValueText = "1 " & CStr(Chr(247)) & " N"
                End If

            Case 18 ' NO/NOx ratio

                ' For an analyser source, 95 selects 0, 97 selects 1 and any other value selects
                ' 2. A user source always selects 2. Any other source leaves AdditionalSelected
                ' unchanged, while the percentage text is still written.
                Select Case NOinNOxSource

                    Case NOinNOxSourceList.Analyzer
                        Select Case ValueData
                            Case 95
                                AdditionalSelected = 0
                            Case 97
                                AdditionalSelected = 1
                            Case Else
                                AdditionalSelected = 2
                        End Select
                    Case NOinNOxSourceList.User
                        AdditionalSelected = 2

                End Select

                ValueText = ValueData.ToString & "%"

            Case 19 ' O2 reference level

                ' From the analyser, a value of 3 selects 0 and anything else selects 1. The fuel
                ' selects 2 (its button) and a typed-in value 3 (the edit button).
                Select Case O2LevelSource

                    Case O2LevelSrcType.Analyzer
                        If ValueData = 3 Then
                            AdditionalSelected = 0
                        Else
                            AdditionalSelected = 1
                        End If
                    Case O2LevelSrcType.User
                        AdditionalSelected = 3
                    Case Else
                        AdditionalSelected = 2

                End Select

                ' The text is always the raw number with a percent sign, whichever option was
                ' selected, for example "3%".
                ValueText = ValueData.ToString & "%"

            Case 20 ' Eff. temperature

                ' ValueData doubles as a UnitSS value: 2, 3 and 21 pick options 0 to 2. The text
                ' is the unit name for that same value, so a value with no listed case still gets
                ' its unit name shown.
                Select Case ValueData
                    Case 2
                        AdditionalSelected = 0
                    Case 3
                        AdditionalSelected = 1
                    Case 21
                        AdditionalSelected = 2
                End Select

                ValueText = NazwaJednostki(CType(ValueData, UnitSS))

            Case 21 'Eff. temp
                ' The same pattern as case 20 with five options. For example, ValueData 18 selects
                ' option 3 and shows the name of UnitSS value 18.
                Select Case ValueData
                    Case 6
                        AdditionalSelected = 0
                    Case 7
                        AdditionalSelected = 1
                    Case 20
                        AdditionalSelected = 2
                    Case 18
                        AdditionalSelected = 3
                    Case 19
                        AdditionalSelected = 4
                End Select
                ValueText = NazwaJednostki(CType(ValueData, UnitSS))

            Case 22 'Flue loss
                ' Flue loss units map 6, 7, 20, 8 and 9 to options 0 to 4 in that order. The order
                ' of the options is not the numeric order of the values.
                Select Case ValueData
                    Case 6
                        AdditionalSelected = 0
                    Case 7
                        AdditionalSelected = 1
                    Case 20
                        AdditionalSelected = 2
                    Case 8
                        AdditionalSelected = 3
                    Case 9
                        AdditionalSelected = 4
                End Select
                ValueText = NazwaJednostki(CType(ValueData, UnitSS))

            Case 24 'Zeroing time

                ' Int truncates the quotient, so a ZeroingTime of 150 gives 2.5 and is shown as
                ' "2" followed by the min unit name.
                ValueText = (Int(ZeroingTime / 60)).ToString & NazwaJednostki(UnitSS.min)

                ' The availability check runs after the text is set, so it is free to change the
                ' bar's enabled state.
                ZeroGazAvailability()

            Case 25 'Zeroing

                ZeroGasNoPurgeAvailability()


            Case 26 'Zeroing pdif
                ZeroPdifAvailability()

            Case 27 'Sensor parameters
                DisableBar()

            Case 28  'Starting cycle
                Call EnableRestartingCycle()
            Case 31 ' Pump efficiency

                ' Thresholds are tested in order: 50 fails "<= 35" and passes "<= 65", giving
                ' option 1, while 80 gives 0. Any value up to and including 0 gives 3.
                If PVHData.PumpEfficiency_new <= 0 Then
                    AdditionalSelected = 3
                ElseIf PVHData.PumpEfficiency_new <= 35 Then
                    AdditionalSelected = 2
                ElseIf PVHData.PumpEfficiency_new <= 65 Then
                    AdditionalSelected = 1
                ElseIf PVHData.PumpEfficiency_new > 65 Then
                    AdditionalSelected = 0
                End If
                ' Option 3 shows a language text in place of the percentage, so a zero or negative
                ' efficiency is never shown as a number.
                If AdditionalSelected <> 3 Then
                    ValueText = CStr(PVHData.PumpEfficiency_new) & NazwaJednostki(UnitSS.Procent)
                Else
                    ValueText = CStr(arrLang("mMenuStr_049"))
                End If

            Case 32 'Backlight level
                ' The level is shown out of 15, for example "7/15". AdditionalSelected is set to
                ' 255, the value other branches here use when no option applies.
                ValueText = BacklightLevel & "/15"
                AdditionalSelected = 255

            Case 33 'Langs
                ValueText = CStr(arrLang("txtLanguage"))


            Case 36 'Objects
                ' Codes 36 to 41 show counts of rows that match an active-flag filter. P_TYPE
                ' separates clients (1) from users (0) in the same Person table.
                ValueText = mCount(TableName.Object_tab, "O_ACTIVE = 1", Nothing).ToString
            Case 37  'Actice clients
                ValueText = CStr(mCount(TableName.Person, "P_TYPE=1 AND P_ACTIVE = 1", Nothing))
            Case 38 'Fuels
                ValueText = CStr(mCount(TableName.Fuel, "F_ACTIVE=1", Nothing))
            Case 39 'Active users
                ValueText = CStr(mCount(TableName.Person, "P_TYPE=0 AND P_ACTIVE = 1", Nothing))
            Case 40

            Case 41 'Companys
                ValueText = CStr(mCount(TableName.Company, "C_ACTIVE = 1", Nothing))


            Case 42 'Continous mode
                ' When continuous mode is active the bar is checked and enabled. Otherwise it is
                ' enabled only when the current mode is in its waiting phase (or, for the 3XL
                ' mode, also while it is being defined), so that mode can still be switched to
                ' continuous.
                If WorkMode = Constans.Work_Mode.Continous Then
                    IsChecked = True
                    AdditionalSelected = 0
                    EnableBar()
                Else
                    If (WorkMode = Constans.Work_Mode.Cyclic And CyclicPhase = Constans.Cyclic.WaitForStart) _
                        Or (WorkMode = Constans.Work_Mode.DelayedCyclic And DelayedCyclicPhase = Constans.DelayedCyclic.BeforeStandby) _
                        Or (WorkMode = Constans.Work_Mode.XL And XLPhase = Constans.XLMeasurement.WaitForStart) _
                        Or (WorkMode = Constans.Work_Mode._3XL And (_3XLPhase = Constans._3XLMeasurement.Defining Or _3XLPhase = Constans._3XLMeasurement.WaitForStart)) Then
                        EnableBar()
                    Else
                        DisableBar()
                    End If
                    IsChecked = False
                    AdditionalSelected = 255
                End If
                ' Cases 42 to 46 each end with this call, so it runs whichever branch of the mode
                ' test was taken.
                CheckForWarmingZeroing()


            Case 43 'Cyclic mode
                ' For modes 43 and 44 the bar is enabled only when switching from continuous mode.
                ' When the bar's own mode is active, its enabled state is not touched here.
                If WorkMode = Constans.Work_Mode.Cyclic Then
                    IsChecked = True
                    AdditionalSelected = 0
                Else
                    If WorkMode = Constans.Work_Mode.Continous Then
                        EnableBar()
                    Else
                        DisableBar()
                    End If
                    IsChecked = False
                    AdditionalSelected = 255
                End If
                CheckForWarmingZeroing()

            Case 44 'TimeTable mode
                If WorkMode = Constans.Work_Mode.TimeTable Then
                    IsChecked = True
                    AdditionalSelected = 0
                Else
                    If WorkMode = Constans.Work_Mode.Continous Then
                        EnableBar()
                    Else
                        DisableBar()
                    End If
                    IsChecked = False
                    AdditionalSelected = 255
                End If
                CheckForWarmingZeroing()

            Case 45 'XL mode
                If WorkMode = Constans.Work_Mode.XL Then
                    IsChecked = True
                Else
                    If WorkMode = Constans.Work_Mode.Continous Then
                        EnableBar()
                    Else
                        DisableBar()
                    End If
                    IsChecked = False

                End If
                ' XLCycleLength is divided by 60 and compared with whole minutes. For example, 900
                ' gives 15 and selects option 3. The XL branch does not set option 0, even when
                ' the mode is active.
                Select Case (XLCycleLength / 60)
                    Case 5
                        AdditionalSelected = 1
                    Case 10
                        AdditionalSelected = 2
                    Case 15
                        AdditionalSelected = 3
                    Case 20
                        AdditionalSelected = 4
                    Case 30
                        AdditionalSelected = 5
                    Case Else
                        AdditionalSelected = 255
                End Select

                ' The division gives a Double, so 450 shows as "7.5" followed by the min unit, and
                ' falls to AdditionalSelected 255 above.
                ValueText = (XLCycleLength / 60).ToString & NazwaJednostki(UnitSS.min)
                CheckForWarmingZeroing()

            Case 46 '3XL mode
                If WorkMode = Constans.Work_Mode._3XL Then
                    IsChecked = True
                Else
                    If WorkMode = Constans.Work_Mode.Continous Then
                        EnableBar()
                    Else
                        DisableBar()
                    End If
                    IsChecked = False
                End If
                Select Case (_3XLCycleLength / 60)
                    Case 5
                        AdditionalSelected = 1
                    Case 10
                        AdditionalSelected = 2
                    Case 15
                        AdditionalSelected = 3
                    Case 20
                        AdditionalSelected = 4
                    Case 30
                        AdditionalSelected = 5
                    Case Else
                        AdditionalSelected = 255
                End Select

                ' The same minute mapping as case 45, based on _3XLCycleLength. The text has a
                ' "3x" prefix, for example "3x10" followed by the unit for 600.
                ValueText = "3x" & (_3XLCycleLength / 60).ToString & NazwaJednostki(UnitSS.min)
                CheckForWarmingZeroing()

            Case 47 ' Sub cycles
                DisableBar()


            Case 52 ' Curent measurement -----------------------------------------------

                ' The bar is enabled only while the first measurement block exists.
                If pMeasureBlocks(0) Is Nothing Then
                    DisableBar()
                Else
                    EnableBar()
                End If

            Case 53 ' Blocks n1 value

                ' When block 1 is missing, ValueData is reset to 0 so later reads see no stale
                ' value, and the text shows "---".
                If Not pMeasureBlocks(1) Is Nothing Then
                    EnableBar()
                    ValueText = ValueData.ToString & "ppm"
                Else
                    ValueData = 0
                    ValueText = "---"
                    DisableBar()
                End If
                AdditionalSelected = 255

            Case 56 'List of gasses

                ' Codes 56 to 61 look up electrochemical sensors by gas name. The result goes into
                ' ValueData, and 255 disables the bar.
                ValueData = CheckSensorsSet("CO", Sensor_Type.Elchem)
                If ValueData = 255 Then
                    DisableBar()
                Else
                    EnableBar()
                End If

            Case 57 'List of gasses
                ValueData = CheckSensorsSet("NO", Sensor_Type.Elchem)
                If ValueData = 255 Then
                    DisableBar()
                Else
                    EnableBar()
                End If

            Case 58 'List of gasses
                ValueData = CheckSensorsSet("NO2", Sensor_Type.Elchem)
                If ValueData = 255 Then
                    DisableBar()
                Else
                    EnableBar()
                End If

            Case 59 'List of gasses

                ValueData = CheckSensorsSet("SO2", Sensor_Type.Elchem)
                If ValueData = 255 Then
                    DisableBar()
                Else
                    EnableBar()
                End If

            Case 60 'List of gasses

                ValueData = CheckSensorsSet("H2S", Sensor_Type.Elchem)
                If ValueData = 255 Then
                    DisableBar()
                Else
                    EnableBar()
                End If

            Case 61 'List of gasses

                ValueData = CheckSensorsSet("NH3", Sensor_Type.Elchem)
                If ValueData = 255 Then
                    DisableBar()
                    ' NH3 is the only sensor bar that is also hidden when the sensor is absent and
                    ' shown again when it is present.
                    Visible = False
                Else
                    EnableBar()
                    Visible = True
                End If

            Case 62 ' CO2
                ' Codes 62 to 71 repeat the lookup for IR sensors. Names are passed exactly as
                ' written, such as "CO2!" and "CO↑". The sensor type is what tells these apart
                ' from the electrochemical codes that share gas names like "CO" and "NO".
                ValueData = CheckSensorsSet("CO2!", Sensor_Type.IR)
                If ValueData = 255 Then
                    DisableBar()
                Else
                    EnableBar()
                End If

            Case 63 'CO2 Lo
                ValueData = CheckSensorsSet("CO2Lo", Sensor_Type.IR)
                If ValueData = 255 Then
                    DisableBar()
                Else
                    EnableBar()
                End If

            Case 64 'CH4
                ValueData = CheckSensorsSet("CH4", Sensor_Type.IR)
                If ValueData = 255 Then
                    DisableBar()
                Else
                    EnableBar()
                End If

            Case 65 ' Ch4 Lo
                ValueData = CheckSensorsSet("CH4Lo", Sensor_Type.IR)
                If ValueData = 255 Then
                    DisableBar()
                Else
                    EnableBar()
                End If
            Case 66 ' CO
                ValueData = CheckSensorsSet("CO", Sensor_Type.IR)
                If ValueData = 255 Then
                    DisableBar()
                Else
                    EnableBar()
                End If


            Case 67 ' Co↑
                ValueData = CheckSensorsSet("CO↑", Sensor_Type.IR)
                If ValueData = 255 Then
                    DisableBar()
                Else
                    EnableBar()
                End If

            Case 68 ' NO
                ValueData = CheckSensorsSet("NO", Sensor_Type.IR)
                If ValueData = 255 Then
                    DisableBar()
                Else
                    EnableBar()
                End If

            Case 69 ' SO2
                ValueData = CheckSensorsSet("SO2", Sensor_Type.IR)
                If ValueData = 255 Then
                    DisableBar()
                Else
                    EnableBar()
                End If

            Case 70 ' NO2
                ValueData = CheckSensorsSet("NO2", Sensor_Type.IR)
                If ValueData = 255 Then
                    DisableBar()
                Else
                    EnableBar()
                End If

            Case 71 ' N2O
                ValueData = CheckSensorsSet("N2O", Sensor_Type.IR)
                If ValueData = 255 Then
                    DisableBar()
                Else
                    EnableBar()
                End If

            Case 85 ' Tryb filtra
                ' From here on the codes are not in numeric order. Select Case matches by value,
                ' so the order of these fixed cases does not matter.
                If ValueData = 1 Then
                    ValueText = CStr(arrLang("mMenuStr_071"))
                Else
                    ValueText = CStr(arrLang("mMenuStr_072"))
                End If

            Case 82 'Przerwa rozpoczęta
                If ValueData = 1 Then
                    ValueText = CStr(arrLang("txtYes"))
                Else
                    ValueText = CStr(arrLang("txtNo"))
                End If

            Case 73 'General settings -----------------------------------------------------------------------

                ValueText = ValueData.ToString & NazwaJednostki(UnitSS.min)

            Case 86 ' Sleeping

                If ValueData = 1 Then
                    ValueText = CStr(arrLang("txtYes"))
                Else
                    ValueText = CStr(arrLang("txtNo"))
                End If

            Case 87 ' First test delay
                ' The format keeps three decimals, so 1.5 shows as "1.500" and 0.25 as "0.250".
                ValueText = ValueData.ToString("##0.000")

            Case 72, 83
                ValueText = ValueData.ToString & NazwaJednostki(UnitSS.min)

            Case 74, 75 ' Drive Start Time, Drive Stop Time
                ValueText = ValueData.ToString & "s"

            Case 76 ' Final drive time
                ' One decimal with an "hPa" suffix: 12.34 shows as "12.3hPa".
                ValueText = ValueData.ToString("##0.0") & "hPa"

            Case 77 ' Warming temp
                ' Codes 77 to 80 round to whole numbers with the stC unit name, so 21.6 shows as
                ' "22" followed by the unit.
                ValueText = ValueData.ToString("##0") & NazwaJednostki(UnitSS.stC)

            Case 78 ' Zeroing temp
                ValueText = ValueData.ToString("##0") & NazwaJednostki(UnitSS.stC)
            Case 79 ' Start Temp
                ValueText = ValueData.ToString("##0") & NazwaJednostki(UnitSS.stC)
            Case 80 ' Stop Temp
                ValueText = ValueData.ToString("##0") & NazwaJednostki(UnitSS.stC)

            Case 84 'Silent pump start
                If ValueData = 1 Then
                    ValueText = CStr(arrLang("txtYes"))
                Else
                    ValueText = CStr(arrLang("txtNo"))
                End If

            Case 90 ' Backlight source

                ' 1 and 2 have their own fixed texts; every other value, including 0, shows "CPU".
                Select Case ValueData
                    Case 1
                        ValueText = "Auto"
                    Case 2
                        ValueText = "Tamb + DeltaWarming"
                    Case Else
                        ValueText = "CPU"
                End Select

            Case 91 'Backlight value
                ValueText = CStr(ValueData) & "°C"

            Case 81 ' Warning of service savings (11-05-2016)
                ' The check mark follows bolServiceSavings2CSV, not ValueData.
                If bolServiceSavings2CSV = True Then
                    IsChecked = True
                    AdditionalSelected = 0
                Else
                    IsChecked = False
                    AdditionalSelected = 255
                End If

            Case 92 ' 0/20 correction minutes

                ValueText = (ValueData).ToString("##0") & NazwaJednostki(UnitSS.min)

            Case 93 'General settings multimedia --------------------------------------------------

                ' Codes 93 to 96 cast ValueData to the matching enum and show the name returned
                ' for it.
                ValueText = GetMainTgasSensName(CType(ValueData, Main_Temp_Sens))
            Case 94

                ValueText = GetAnalyserProbeTypeName(CType(ValueData, Analyser_Probe_Type))

            Case 95

                ValueText = GetDryerProbeTypeName(CType(ValueData, Dryer_Probe_Type))
            Case 96
                ValueText = GetMainTambSensName(CType(ValueData, Main_Temp_Sens))

            Case 97
                ' Only the Pt500 type sets the text; any other type leaves ValueText as it was.
                ' The same holds for case 98.
                Select Case AnalyserTambType
                    Case Analyser_Tamb_Type.Pt500
                        ValueText = CStr(arrLang("mMenuStr_088"))
                End Select
            Case 98
                Select Case DryerTambType
                    Case Dryer_Tamb_Type.Pt500
                        ValueText = CStr(arrLang("mMenuStr_088"))
                End Select


            Case 99 ' RS232 Configuration

                DisableBar()

            Case 102 ' Images
                ' Codes 102 to 106 count IndexFile rows by I_TYPE. Code 104 uses ">=" and so
                ' counts Scans and every type numbered above it.
                ValueText = mCount(TableName.IndexFile, "I_TYPE = " & ImageType.General, Nothing).ToString
            Case 103 ' Printouts
                ValueText = mCount(TableName.IndexFile, "I_TYPE = " & ImageType.Calibration, Nothing).ToString
            Case 104 ' Templates
                ValueText = mCount(TableName.IndexFile, "I_TYPE >= " & ImageType.Scans, Nothing).ToString
            Case 105 ' Screenshots
                ValueText = mCount(TableName.IndexFile, "I_TYPE = " & ImageType.Report, Nothing).ToString
            Case 106 ' Database archives
                ValueText = mCount(TableName.IndexFile, "I_TYPE = " & ImageType.NetRaport, Nothing).ToString
            Case 107 ' User
                ' The active user's record gives the first and last names joined by a space.
                rec = mGetRecord(TableName.Person, "*", "P_ID=" & GlobalVariables.ActiveUserID.ToString, "")

                strUser += "Operator"

                ValueText = CStr(rec("P_FIRST_NAME") & " " & rec("P_LAST_NAME"))

                ' Editing the user is blocked while the work mode is XL, 3XL or nPoint.
                If WorkMode = Constans.Work_Mode.XL Or WorkMode = Constans.Work_Mode._3XL Or WorkMode = Constans.Work_Mode.nPoint Then
                    DisableBar()
                Else
                    EnableBar()
                End If

            Case 108 'Home company

                ' The company name is read only for a positive ID. Otherwise the previous
                ' ValueText stays.
                If HomeCompanyID > 0 Then

                    recClient = mGetRecord(TableName.Company, "*", "C_ID=" & GlobalVariables.HomeCompanyID.ToString, "")
                    strUser += "Firma macierzysta"

                    ValueText = CStr(recClient("C_NAME"))
                End If

            Case 109 'Client company

                If ClientCompanyID > 0 Then
                    recClient = mGetRecord(TableName.Company, "*", "C_ID=" & GlobalVariables.ClientCompanyID.ToString, "")
                    strUser += "Firma kontrahenta"

                    ValueText = CStr(recClient("C_NAME"))
                End If
                ' AdditionalSelected follows ClientCompSrc even when no client company is set.
                If ClientCompSrc = 1 Then
                    AdditionalSelected = 1
                Else
                    AdditionalSelected = 255
                End If

            Case 110 ' Object

                ' The object name is read directly by ActiveObjectID.
                ValueText = CStr(mGetField(TableName.Object_tab, "O_NAME", "O_ID = " & GlobalVariables.ActiveObjectID.ToString, ""))

            Case 113
                ' Shows the write time of the backup with the highest number. Nothing changes if
                ' the folder or any matching file is missing.
                If Directory.Exists(Constans.strBackup_Path) Then
                    dInfo = New DirectoryInfo(Constans.strBackup_Path)
                    fInfo = dInfo.GetFiles("mPhotonBase2_bkp*.sdf")
                    If fInfo.Length > 0 Then
                        _bkpFileIndex = 0
                        _nr = Nothing
                        For k = 0 To (fInfo.Length - 1)
                            ' The automatic backup shares the name pattern but has no numeric
                            ' suffix, so it is skipped before the number is parsed.
                            If fInfo(k).Name = "mPhotonBase2_bkp_Auto.sdf" Then Continue For
                            ' The number is the file name without the prefix and the ".sdf"
                            ' extension, and it must parse as an unsigned integer. For example,
                            ' with "…bkp5.sdf" and "…bkp12.sdf" the file with 12 wins. _nr starts
                            ' at Nothing, which for UInt64 is 0.
                            If (Convert.ToUInt64(fInfo(k).Name.Replace("mPhotonBase2_bkp", "").Replace(".sdf", "")) > _nr) Then
                                _bkpFileIndex = k : _nr = CType(fInfo(k).Name.Replace("mPhotonBase2_bkp", "").Replace(".sdf", ""), UInt64)
                            End If
                        Next

                        ' If no file passes the test, _bkpFileIndex stays 0 and the first file in
                        ' the list is the one whose date is shown.
                        _dtBK = CType(fInfo(_bkpFileIndex).LastWriteTime, DateTime)
                        ValueText = _dtBK.ToString(GlobalVariables.strDateTimeFormat)
                    End If
                End If

            Case 111 'autobackup catebase

                DisableBar()

            Case 112 'last backup

            Case 114 'backup frequency
                ' The stored setting is read as a Byte. 0 and 1 each have their own text, 2 to 4
                ' share one plural text, and any other value leaves ValueText unchanged.
                AdditionalSelected = CType(mGetField(TableName.Settings, "SET_DB_AUTO_BACKUP", "", ""), Byte)
                Select Case AdditionalSelected
                    Case 0
                        ValueText = CStr(arrLang("mMenuStr_128"))
                    Case 1
                        ValueText = AdditionalSelected.ToString & " " & CStr(arrLang("mMenuStr_129"))
                    Case 2, 3, 4
                        ValueText = AdditionalSelected.ToString & " " & CStr(arrLang("mMenuStr_130"))
                End Select

            Case 115 'service savings

            ' Fuel list rows: a row is checked and gets option 0 when its ValueData equals
            ' ActiveFuelID. The range ends at start plus length minus 1.
            Case GlobalVariables.PhotonMenu.FuelListStart To (GlobalVariables.PhotonMenu.FuelListStart + GlobalVariables.PhotonMenu.FuelListLength - 1) 'Fuels list (on predefined)

                If ValueData = ActiveFuelID Then
                    AdditionalSelected = 0 : IsChecked = True
                Else
                    AdditionalSelected = 255 : IsChecked = False
                End If

            ' Database fuel rows follow the same rule, but the range stops one code earlier, at
            ' start plus length minus 2.
            Case GlobalVariables.PhotonMenu.FuelDBListStart To (GlobalVariables.PhotonMenu.FuelDBListStart + GlobalVariables.PhotonMenu.FuelDBListLength - 2) 'FuelsDBList

                If ValueData = ActiveFuelID Then
                    AdditionalSelected = 0 : IsChecked = True
                Else
                    AdditionalSelected = 255 : IsChecked = False
                End If

            Case GlobalVariables.PhotonMenu.ClientsLevelStart To (GlobalVariables.PhotonMenu.ClientsLevelStart + GlobalVariables.PhotonMenu.ClientsLevelLength - 2) ' Clients lists

                ' A matching client is checked, but its AdditionalSelected is not changed; only
                ' rows that don't match are reset to 255.
                If ValueData = ActiveClientID Then
                    IsChecked = True
                Else
                    AdditionalSelected = 255 : IsChecked = False
                End If

            Case GlobalVariables.PhotonMenu.UsersLevelStart To (GlobalVariables.PhotonMenu.UsersLevelStart + GlobalVariables.PhotonMenu.UsersLevelLength - 2) ' User list

                If ValueData = ActiveUserID Then
                    IsChecked = True
                Else
                    AdditionalSelected = 255 : IsChecked = False
                End If
                ' For the active user, every additional control with Code 1 is disabled and all
                ' others are enabled. Other rows keep whatever enabled states they had.
                If ValueData = ActiveUserID Then
                    'Aktywny klient - sprawdz znacznik i zablokuj edycje
                    For j As Byte = 0 To CByte(AddControlsNumber - 1)
                        If AdditionalControls(j).Code = 1 Then AdditionalControls(j).Enabled = False Else AdditionalControls(j).Enabled = True
                    Next
                End If


            Case GlobalVariables.PhotonMenu.ObjectsLevelStart To (GlobalVariables.PhotonMenu.ObjectsLevelStart + GlobalVariables.PhotonMenu.ObjectsLevelLength - 2) ' Objects list

                If ValueData = ActiveObjectID Then
                    IsChecked = True
                Else
                    AdditionalSelected = 255 : IsChecked = False
                End If
                If ValueData = ActiveObjectID Then
                    'Aktywny klient - sprawdz znacznik i zablokuj edycje
                    For j As Byte = 0 To CByte(AddControlsNumber - 1)
                        If AdditionalControls(j).Code = 1 Then AdditionalControls(j).Enabled = False Else AdditionalControls(j).Enabled = True
                    Next
                End If

            Case GlobalVariables.PhotonMenu.CompanyLevelStart To (GlobalVariables.PhotonMenu.CompanyLevelStart + GlobalVariables.PhotonMenu.CompanyLevelLength - 2) 'Company lists

            Case GlobalVariables.PhotonMenu.ImageFilesLevelStart To (GlobalVariables.PhotonMenu.ImageFilesLevelStart + GlobalVariables.PhotonMenu.ImageFilesLevelLength - 2) 'Image files

                AdditionalSelected = 255
                ' Code minus the range start indexes the list, so the code start+2 reads the third
                ' entry. The I_DATETIME value must convert to Date.
                ValueText = CType(GlobalVariables.PhotonMenu.ImageFilesList(Code - GlobalVariables.PhotonMenu.ImageFilesLevelStart).Item("I_DATETIME"), Date).ToString(GlobalVariables.strDateTimeFormat)

            Case GlobalVariables.PhotonMenu.PrintoutFilesLevelStart To (GlobalVariables.PhotonMenu.PrintoutFilesLevelStart + GlobalVariables.PhotonMenu.PrintoutFilesLevelLength - 1) 'Print save

                AdditionalSelected = 255
                ' The printout text joins the date, then the page and the printout number, each
                ' after its language label, separated by commas.
                ValueText = CType(GlobalVariables.PhotonMenu.PrintoutFilesList(Code - GlobalVariables.PhotonMenu.PrintoutFilesLevelStart).Item("I_DATETIME"), Date).ToString(GlobalVariables.strDateTimeFormat) & ", " & _
                    CStr(arrLang("mMenuStr_117")) & GlobalVariables.PhotonMenu.PrintoutFilesList(Code - GlobalVariables.PhotonMenu.PrintoutFilesLevelStart).Item("I_PRINT_PAGE") & ", " & _
                    CStr(arrLang("mMenuStr_118")) & GlobalVariables.PhotonMenu.PrintoutFilesList(Code - GlobalVariables.PhotonMenu.PrintoutFilesLevelStart).Item("I_PRINT_NO")

            Case GlobalVariables.PhotonMenu.TemplateFilesLevelStart To (GlobalVariables.PhotonMenu.TemplateFilesLevelStart + GlobalVariables.PhotonMenu.TemplateFilesLevelLength - 2) ' Template/settings

                AdditionalSelected = 255

            Case GlobalVariables.PhotonMenu.PrintScrFilesLevelStart To (GlobalVariables.PhotonMenu.PrintScrFilesLevelStart + GlobalVariables.PhotonMenu.PrintScrFilesLevelLength - 1) 'Screen save

                AdditionalSelected = 255
                ValueText = CType(GlobalVariables.PhotonMenu.PrintScrFilesList(Code - GlobalVariables.PhotonMenu.PrintScrFilesLevelStart).Item("I_DATETIME"), Date).ToString(GlobalVariables.strDateTimeFormat)

            Case GlobalVariables.PhotonMenu.SessionsLevelStart To (GlobalVariables.PhotonMenu.SessionsLevelStart + GlobalVariables.PhotonMenu.SessionsLevelLength - 1) 'Session lists

                ' Session rows set the bar's own Text, not ValueText, from the creation date.
                Me.Text = CType(GlobalVariables.PhotonMenu.SessionsList(Code - GlobalVariables.PhotonMenu.SessionsLevelStart).Item("S_DATE_CREATION"), Date).ToString(GlobalVariables.strDateTimeFormat)
                ' Only the session whose S_ID equals session_1ID has AdditionalControls(3)
                ' disabled; every other session row enables it.
                If GlobalVariables.PhotonMenu.SessionsList(Code - GlobalVariables.PhotonMenu.SessionsLevelStart).Item("S_ID") = GlobalVariables.session_1ID Then
                    'Aktualnie pracujaca sesja - zablokuj tworzenie podglądu
                    AdditionalControls(3).Enabled = False
                Else
                    'Odblokuj tworzeni podgladu
                    AdditionalControls(3).Enabled = True
                End If

            Case GlobalVariables.PhotonMenu.GasListLevelStart To (GlobalVariables.PhotonMenu.GasListLevelStart + GlobalVariables.PhotonMenu.GasListLevelLength - 1) ' Gas list
                ' The settings column name is built from ValueData, so a ValueData of 3 reads
                ' "SET_BLOCK3_UNIT". 0 selects ppm as option 0, and any other value selects
                ' percent as option 1.
                Dim unitType As Byte = CType(mGetField(TableName.Settings, "SET_BLOCK" & ValueData.ToString & "_UNIT", "", ""), Byte)
                If unitType >= 0 Then
                    If unitType = 0 Then
                        ValueText = NazwaJednostki(UnitSS.ppm)
                        AdditionalSelected = 0
                    Else
                        ValueText = NazwaJednostki(UnitSS.Procent)
                        AdditionalSelected = 1
                    End If
                End If

            Case GlobalVariables.PhotonMenu.LangsLevelStart To (GlobalVariables.PhotonMenu.LangsLevelStart + GlobalVariables.PhotonMenu.LangsLevelLength - 2) ' List of languages
                ' Language rows compare the ValueText already on the bar with the active language.
                ' The branch therefore relies on ValueText being set before the refresh.
                If ValueText = clsLang.strLangActive Then
                    IsChecked = True
                Else
                    IsChecked = False
                End If
                If IsChecked = True Then
                    'Aktywny jezyk - sprawdz znacznik i zablokuj edycje
                    For j As Byte = 0 To CByte(AddControlsNumber - 1)
                        If AdditionalControls(j).Code = 1 Then AdditionalControls(j).Enabled = False Else AdditionalControls(j).Enabled = True
                    Next
                End If
                AdditionalSelected = 255

            ' Archive database rows only have their selection reset to 255.
            Case PhotonMenu.ArchiveDBLevelStart To PhotonMenu.ArchiveDBLevelStart + PhotonMenu.ArchiveDBLevelLength - 1 'Archive DB
                AdditionalSelected = 255

            Case Else
        End Select

    End Sub

#End Region

End Class
