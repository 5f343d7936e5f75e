Option Strict On
Imports mPhoton_S.clsGraphArea
Imports mPhoton_S.clsGraphData
Imports mPhoton_S.clsMiniGraph
Imports mPhoton_S.modMain
Imports System.Threading        '--- Modif BA-4
''' <summary>
''' A module has one shared copy of every member for the whole process, and nothing here takes a
''' lock. A value written by a form, timer or worker thread is what every other reader sees next.
''' </summary>
Public Module GlobalVariables

    Public Delegate Sub Dlg_4StrArg(ByVal value0 As String, ByVal value1 As String, ByVal value2 As String, ByVal value3 As String)
    Public Delegate Sub Dlg_ArrByteArg(ByVal value As Byte())
    Public Delegate Sub Dlg_BolArg(ByVal value As Boolean)
    Public Delegate Sub Dlg_FileCopyArg(ByVal value0 As Integer, ByVal value1 As String, ByVal value2 As String)
    Public Delegate Sub Dlg_IcoArg(ByVal value As IcoStatus)
    Public Delegate Sub Dlg_IntArg(ByVal value As Integer)
    Public Delegate Sub Dlg_Progress(ByVal value0 As String, ByVal value1 As String, ByVal value3 As Boolean)
    Public Delegate Sub Dlg_SchemeArg(ByVal value As Colors_Scheme)
    Public Delegate Sub Dlg_StrArg(ByVal value As String)
    Public Delegate Sub Dlg_WorklogArg(ByVal value As Work_Log_Type)

    ''' <summary>
    ''' Each LogFont exists from the start; clsLang.FontCreate fills in its fields.
    ''' </summary>
    Public Font_12px_normal As New Microsoft.WindowsCE.Forms.LogFont '--- Modif BA-13 w7
    Public Font_12px_bold As New Microsoft.WindowsCE.Forms.LogFont
    Public Font_12px_italic As New Microsoft.WindowsCE.Forms.LogFont


    Public Font_14px_normal As New Microsoft.WindowsCE.Forms.LogFont
    Public Font_14px_bold As New Microsoft.WindowsCE.Forms.LogFont
    Public Font_14px_italic As New Microsoft.WindowsCE.Forms.LogFont

    Public Font_18px_normal As New Microsoft.WindowsCE.Forms.LogFont
    Public Font_18px_bold As New Microsoft.WindowsCE.Forms.LogFont
    Public Font_18px_italic As New Microsoft.WindowsCE.Forms.LogFont

    Public Font_20px_normal As New Microsoft.WindowsCE.Forms.LogFont
    Public Font_20px_bold As New Microsoft.WindowsCE.Forms.LogFont
    Public Font_20px_italic As New Microsoft.WindowsCE.Forms.LogFont

    Public Font_24px_normal As New Microsoft.WindowsCE.Forms.LogFont
    Public Font_24px_bold As New Microsoft.WindowsCE.Forms.LogFont
    Public Font_24px_italic As New Microsoft.WindowsCE.Forms.LogFont

    Public Font_28px_normal As New Microsoft.WindowsCE.Forms.LogFont
    Public Font_28px_bold As New Microsoft.WindowsCE.Forms.LogFont
    Public Font_28px_italic As New Microsoft.WindowsCE.Forms.LogFont

    Public FontCN_14px_normal As New Microsoft.WindowsCE.Forms.LogFont
    Public FontCN_18px_normal As New Microsoft.WindowsCE.Forms.LogFont
    Public FontCN_24px_bold As New Microsoft.WindowsCE.Forms.LogFont
    Public FontCN_40px_normal As New Microsoft.WindowsCE.Forms.LogFont

    Public Font_24px_printer_bold As New Microsoft.WindowsCE.Forms.LogFont
    Public Font_24px_printer_normal As New Microsoft.WindowsCE.Forms.LogFont
    Public Font_20px_printer_bold As New Microsoft.WindowsCE.Forms.LogFont

    '--- End Modif -------------------------------------

    Public startDate As DateTime
    Public restartTime As Int32
    Public bolRestart As Boolean
    Public NextRestartTime As DateTime
    '--- Modif p4
    Public bolWylaczProgram As Boolean   '--- Modif BA-4
    Public bolShuttingDownWndOpen As Boolean   '--- Modif BA-4
    Public bolShuttingDownConfirmed As Boolean   '--- Modif BA-4
    ''' <summary>
    ''' Set by the first power-key report; the second one asks for the shutdown.
    ''' </summary>
    Public bolPytajOKlawisz As Boolean
    ''' <summary>
    ''' A Hashtable returns Nothing for a missing key rather than throwing, so a lookup of an absent
    ''' entry has to handle Nothing.
    ''' </summary>
    Public arrLang As Hashtable   '--- Modif BA-6
    Public bolPenDrive As Boolean   '--- Modif BA-10
    Public strActiveUSB As String
    Public bolSnapSave As Boolean
    Public bolUpdate As Boolean
    Public datUpdateStart As DateTime
    '--- End Modif p4

    Public LastWorkMode As Work_Log_Type
    Public prnSource As clsPrintTemplate    '--- Modif BA-11
    Public WriteToWorkLog As Boolean
    Public bolIsServicePenDrive As Boolean   '--- Modif BA-11
    Public bolTimerEnabled As Boolean
    Public BacklightLevel As Integer   '--- Modif BA-4
    ' dysk
    Public strHardDiskName As String

    Public Delegate Sub Dlg_NoArgs()
    ''' <summary>
    ''' Invoking setDsp while it is Nothing throws NullReferenceException, so it must be assigned
    ''' before its first call.
    ''' </summary>
    Public setDsp As Dlg_NoArgs
    ' Tests
    Public TestMode As Boolean

    ' Nazwy wszystkich formularzy 
    Public MainForm As frmMain
    Public MainMenu As mMenu
    Public NaviBar As mNavigationBar
    Public txtKeybord As frmKeybord
    Public numKeybord As frmKeybordNum
    Public PhotonMenu As mMenuStructure
    Public Clock As cClock
    Public StatusBar As clsStatusBar

    ' przy automatycznych pomiarach
    Public bolBeforeMeasurement As Boolean
    Public ZeroingTime As Int32
    Public DCyclicSwitch As Boolean
    
    Public CyclicMeasurmentTime As Int32
    Public CyclicBeforeStandbyTime As Int32
    Public CyclicFullCycleTime As Int32
    Public CyclicZeroingTime As Int32
    
    Public PeriodMeasurmentTime As Int32
    Public PeriodZeroingTime As Int32
    ''' <summary>
    ''' Arrays declared without bounds stay Nothing until ReDim sizes them. Indexing one earlier
    ''' throws NullReferenceException.
    ''' </summary>
    Public PeriodTimeOn() As Boolean
    Public PeriodTimeTable() As DateTime


    ''' <summary>
    ''' Assigning a new object to a WithEvents field detaches the Handles handlers from the old
    ''' object and attaches them to the new one. Setting it to Nothing leaves those handlers
    ''' detached.
    ''' </summary>
    Friend WithEvents res1Bg As System.Windows.Forms.PictureBox
    Friend WithEvents disp11 As clsResDisplay
    Friend WithEvents disp12 As clsResDisplay
    Friend WithEvents disp13 As clsResDisplay
    Friend WithEvents disp14 As clsResDisplay
    Friend WithEvents disp15 As clsResDisplay
    Friend WithEvents disp16 As clsResDisplay
    Friend WithEvents disp17 As clsResDisplay
    Friend WithEvents disp18 As clsResDisplay

    Friend WithEvents res2Bg As System.Windows.Forms.PictureBox
    Friend WithEvents disp21 As clsResDisplay
    Friend WithEvents disp22 As clsResDisplay
    Friend WithEvents disp23 As clsResDisplay
    Friend WithEvents disp24 As clsResDisplay
    Friend WithEvents disp25 As clsResDisplay
    Friend WithEvents disp26 As clsResDisplay
    Friend WithEvents disp27 As clsResDisplay
    Friend WithEvents disp28 As clsResDisplay
    Friend WithEvents disp29 As clsResDisplay
    Friend WithEvents disp210 As clsResDisplay
    Friend WithEvents disp211 As clsResDisplay
    Friend WithEvents disp212 As clsResDisplay

    ' Wykresy

    Friend WithEvents bigGraph As clsGraph
    Friend WithEvents mGraph As clsMiniGraph

    Friend WithEvents graph1_ As clsGraphData
    Friend WithEvents graph2_ As clsGraphData
    Friend WithEvents graph3_ As clsGraphData
    Friend WithEvents graph4_ As clsGraphData

    Friend WithEvents graphArea1_ As clsGraphArea
    Friend WithEvents graphArea2_ As clsGraphArea
    Friend WithEvents graphArea3_ As clsGraphArea
    Friend WithEvents graphArea4_ As clsGraphArea

    ' Liczba odczytow ze sensorow
    Public Readings As Byte
    ' INDEKS ZMIENNEJ ZWIAZANYM Z PRZECISKANIEM BELEK NA EKRANIE GLOWNYM
    Public activeResScr As Int32
    Public bolNacisnietoBelke As Boolean
    Public arrButtonNaviVisible() As Int32
    Public bolMenuVisible As Boolean

    ' MENU NA NAVIGATION BAR 
    Public QuickMenu As mFastNavigation

    Public OperatorSelect As frmOperatorSelect
    Public ObjectSelect As frmObjectSelect

    ' Flaga ktora mowi czy wyswietlac info na prezencie czy nie
    Public bolFastShow As Boolean
    Public bolRS232Transparent As Boolean

    ' port
    Friend pCom As clsCom
    Friend pAnaInsCom As clsComAnaIns
    Public IsAnaOutsConnected As Boolean
    Public AnaOut_LedsOn As UInt32
    Public AnaOut_LedsBlink As UInt32

    ' wejscia/wyjscia
    Public IsDigitIOsConnected As Boolean
    Public arrDigitInputs() As clsDigitIO
    Public arrDigitOutputs() As clsDigitIO

    ''' <summary>
    ''' Each UInt32 state holds one bit per line, so at most 32 inputs or outputs fit. Bit n has the
    ''' value 2^n; for example, bit 3 is 8.
    ''' </summary>
    Public DigitOutputsState As UInt32
    Public DigitInputsState As UInt32
    Public DigitLastInputsState As UInt32
    Public DigitInputsActive As UInt32 ' prawda, jesli wejscie w stanie Active (tzn. wyzwala funkcje, jesli pod nim takowa jest przypisana)

    Public DigitInFunc2ToDo As UInt32   ' flagi zadan do wykonania dla wejsc przypisanych dla funkcji nr 2 (start phase 2)
    Public DigitInFuncInProgress As UInt32 ' kazda flaga w tym polu jest w czasie wykonywania funkcji kazdego wejscia -- tak, aby wykonac ja tylko raz!

    ''' <summary>
    ''' The codes are powers of two. If they are combined with Or, 6 means FirmwareVer and
    ''' InputError together, so test one code with And rather than with equality.
    ''' </summary>
    Public DigitIOsConnError As Int32 ' 0 - OK, 1 - ModuleError K8090, 2 - FirmwareVer, 4 - InputError - cos nie tak z int
    
    '------------------------------------------------------------------------------
    ' Tablice z parametrami pomiarowymi (stan aktywny/nieaktywny, typ sensora itd)
    '------------------------------------------------------------------------------
    Public pMeasureBlocks() As measurementBlock
    ' sensory przekazane do parsowania na podstawie konfiguracji (sa w petli odpytywania)
    Public pMeasureBlocks_tmp() As measurementBlock
    '---------------------------------
    ' Bufory na odczyty, nastawy, etc
    '---------------------------------
    Public pBuffers As clsBuffers
    ' bufory, do ktorych wyciam wszystkie odczyty dla wszystkich sesji/paliw/biorcow konfiguracji
    Public pBuffers_tmp As clsBuffers
    Public session_1ID As Int32
    Public session_2ID As Int32

    ' Liczb odczytow ze sensorow z I bloku z rozdzielczoscia 16bit
    Public intResultsCnt As Int32
    ' tablica odczytow z LP-11
    Public results() As Byte
    ' tablica odczytow z SM-4
    Public results_SM() As Int32

    ' Nastawy poszczegolnych lini z modulu glownego
    Public mainCPUSettings() As Byte
    Public mainCPUSettingsOrder() As Byte


    ' Stan arkuszy i zmiana arkuszy w trybie kolorow ERROR, Color, Short
    Public PVHData As PVHSettings
    Public NafionDryerData As NafionDryerSettings
    Public PeltierDryerData As PeltierDryerSettings
    ' Parametry aktualne
    ' Id aktualnie wybranego/obslugiwanego biorcy
    Public ActiveClientID As Int32
    ' Id aktualnie wybranego/obslugiwanego paliwa
    Public ActiveFuelID As Int32
    ' Id aktualnie wybranego/obslugiwanego obiektu
    Public ActiveObjectID As Int32
    ' Id aktualnie wybranego/obslugiwanego uzytkownika
    Public ActiveUserID As Int32
    ' Id ostatniego wybranego uzytkownika
    Public LastUserID As Int32
    ' Id etapu pomiarowego (nr. porzadkowy dla sterowania programem)
    Public ActiveSessionID As Int32
    ' Id biura pracy operatora/technika/etc...
    Public ActiveCompanyID As Int32
    Public SelectedResult As String             '---Modif BA-15

    ' Zmienna uzywana w funkcjach pytajacych o tak/nie/anuluj
    Public YesNoCancel As Answer

    Public ActiveSessionas As Int32

    ' zmienna uzywana przez Timer globalny
    Public GlobalTimer As System.Windows.Forms.Timer

    Public TurnOffProgram As Boolean

    ' Pobieranie rekordow
    Public ClientCompSrc As Byte
    Public ClientCompanyID As Int32
    ' Id firmy domowej
    Public HomeCompanyID As Int32

    Public tymMODBUSREGVersion As Int32 '----Modif BA-27

    ' Table of users
    Public arrUser() As Collection
    '--Modif BA-6
    Public strUser As String

    ' ustalanie jednostek
    Public UnitTemp As UnitSS
    Public UnitPressAtm As UnitSS
    Public UnitPressDiff As UnitSS
    Public NOinNOx As Byte
    Public NOinNOxSource As Byte 'p4

    Public O2Level As Byte          '--- Modif BA-3
    Public O2LevelSource As Byte          '--- Modif BA-3
    Public AVRtime As Int32          '--- Modif BA-3

    ''' <summary>
    ''' Nothing links strDateFormat to DateFormat, or strTimeFormat, strLongTimeFormat and
    ''' strDateTimeFormat to TimeFormat. When a format changes, its enum and its strings must be set
    ''' together.
    ''' </summary>
    Public DateFormat As Date_Format
    Public strDateFormat As String
    Public TimeFormat As Time_Format
    Public strTimeFormat As String
    Public strLongTimeFormat As String
    Public strDateTimeFormat As String

    Public Pump1Mode As Byte             '--- Modif BA-17
    Public PumpWorkMode As Byte             '--- Modif BA-17

    Public PitotFactor As Double

    Public FuelIDOld As Integer             '--- Modif BA-8 w3
    ' parametry paliwa
    Public Fuel_B As Single
    Public Fuel_A1 As Single
    Public Fuel_HV As Single
    Public Fuel_TD As Single 'temp spalania dla gazu
    Public Fuel_Vss As Single
    Public Fuel_Vair As Single
    Public Fuel_Alpha As Single
    Public Fuel_CO2max As Single
    Public FuelType As Int32

    ' flaga zatrzymania pomiaru
    Public RecPause As Boolean

    Public DemoModeFromDB As Boolean

    Public flgPdifFromPVDrv As Boolean

    Public LanguageVersions() As Language

    Public bolLevel1Pswd As Boolean
    Public bolLevel2Pswd As Boolean


    ' Parametry programu
    Public WorkMode As Work_Mode

    Public ModePhase As Mode_Phase
    Public PrevModePhase As Mode_Phase
    Public TglNaviError As Byte             '---Modif BA-3  ' sygnalizacja bledu na rozmaitych ekranach

    ' Liczba sekund od polnocy
    Public SecondsCounter As Int32

    Public ContinousWarmingEnd As Int32
    Public ContinousMinWarmingEnd As Int32

    Public TimeToZeroingEnd As Int32
    Public TimeToStartBeforMeasurements As Int32

    ' Etap czasowy II sesji programu
    Public ContinousPhase As Continous
    Public ContinousTimeSinceZeroing As Int32

    Public ContinousTime As DateTime
    Public ContinousWarmingTimeEnd As DateTime
    Public ContinousMinWarmingTimeEnd As DateTime
    Public ContinousZeroingTimeEnd As DateTime
    Public ContinousBeforeMeasurementStart As DateTime
    Public ContinousMeasurementStart As DateTime
    Public ContinousMeasurementZeroing As DateTime

    ' Etap czasowy III sesji programu
    Public CyclicPhase As Cyclic
    Public CyclicTime As DateTime
    Public CyclicZeroingTimeEnd As DateTime
    Public CyclicBeforeMeasurementStart As DateTime
    Public CyclicMeasurementTimeEnd As DateTime
    Public CyclicBeforeStandbyTimeEnd As DateTime
    Public CyclicFullCycleTimeEnd As DateTime
    Public CyclicCycleNumber As Int32


    ' Etap czasowy Opoznionego pomiaru
    Public DelayedCyclicPhase As DelayedCyclic
    Public DelayedCyclicTime As DateTime
    Public DCyclicZeroingTimeEnd As DateTime
    Public DCyclicBeforeMeasurementStart As DateTime
    Public DCyclicMeasurmentTimeEnd As DateTime
    Public DCyclicBeforeStandbyTimeEnd As DateTime
    Public DCyclicFullCycleTimeEnd As DateTime
    Public DCyclicCycleNumber As Int32

    ' Etap czasowy swobodnego pomiaru
    Public XLPhase As XLMeasurement
    Public XLTime As DateTime
    Public XLCycleLength As Int32
    Public XLBeforeMeasurementStart As DateTime
    Public XLZeroingTimeEnd As DateTime
    Public XLMeasurementTimeEnd As DateTime

    Public _3XLPhase As _3XLMeasurement
    Public _3XLTime As DateTime
    Public _3XLCycleLength As Int32
    Public _3XLCounter As Byte
    Public _3XLBeforeMeasurementStart As DateTime
    Public _3XLZeroingTimeEnd As DateTime
    Public _3XLMeasurementTimeEnd As DateTime
    Public bol3XLZeroRequired As Boolean
    Public TimeTableCycleNumber As Int32

    ' Etap czasowy TimeTable
    Public TimeTablePhase As TimeTableMeasurements
    Public TimeTableTime As DateTime
    Public TimeTableZeroingTimeEnd As DateTime
    Public TimeTableMeasurementTimeEnd As DateTime
    Public TimeTableBeforeStandbyEnd As DateTime
    Public TimeTableBeforeMeasurementStart As DateTime
    Public TimeTableFullCycleTimeEnd As DateTime
    Public TimeTableNextCycleNumber As Int32

    ''' <summary>
    ''' Items in each Collection are numbered from 1, not 0.
    ''' </summary>
    Public TimeTable() As Collection
    Public TimeTableDB As Collection

    ' Czas przed standby-em dla pomiarow czasowych oraz pamiec dla ustawien dla opcji "Auto Reset"
    Public TimetableBeforeStandbyTime As Int32
    Public TTMemorySet As Int32

    Public nPointPhase As nPoint
    ' czasy ostatniego i nastepnego (opcjonalnie) zerowania automatycznego
    Public LastZeroingTime As DateTime
    Public NextZeroingTime As DateTime
    Public CriticalNextZeroingTime As DateTime

    ' Czasy pozostalych zerowan pomiedzy itd
    Public SecondsNextZeroing As Int32
    Public SecondsCriticalNextZeroing As Int32
    Public SecondsLastZeroing As Int32
    Public bolDryerRequired As Boolean

    Public IsPeltierDryer As Boolean
    Public IsNafionDryer As Boolean
    Public IsPVHModul As Boolean
    Public Zero2Measure As Int32
    Public Zero2ZeroTime As Int32

    Public ActualTime As DateTime

    ' tablica sygnalizacji innych bledow (czyt. tablica zmiennych bolean):
    ' 0 - overheating; 1 - powerLow; 2 - O2 Sensor error; 3 - O2 sensor life; 4 - SO2 Sensor error!
    Public OtherErrors() As Boolean

    Public DryerState As DRYER_STATE

    Public TermosStatus As Termos_Status

    Public AllErrors() As Colors_Scheme

    Public SourceTamb As Source_Tamb
    Public SourceTgas As Source_Tgas
    Public MainTgasSens As Main_Temp_Sens
    Public MainTambSens As Main_Temp_Sens
    Public AnalyserProbeType As Analyser_Probe_Type
    Public DryerProbeType As Dryer_Probe_Type
    Public AnalyserTambType As Analyser_Tamb_Type
    Public DryerTambType As Dryer_Tamb_Type

    Public bolWarmedUp As Boolean
    Public bolZeroing As Boolean

    ' Nr biegu
    Public RunNumber As Int32


    ' temp kotła, temp o.tocz
    Public WarmingTemp As Int32
    Public AmbientTemp As Int32

    ' parametry pomiaro
    Public PitotFlow As Int32 ' przeplyw na kratce Pitota
    Public GasFlow As Int32
    Public Pflow As Int32
    Public GasFlow2 As Int32
    Public Pflow2 As Int32
    Public Pabs As Int32
    Public GasPress As Int32

    ' parametry czasowe
    Public PartialWarmingTime As Int32
    Public WarmingTime As Int32

    ' Flaga udostepniana a la singleton; pozwala na sprawdzenie stanu modulu analitycznego 
    ' bez zagniezdzania instrukcji warunkowej w celu sprawdzenia czy modul analityczny 
    ' jest nieobecny w ustawieniach
    Public bolIsSO2 As Boolean
    ' ilosc sensorow
    Public intSensorsCount As Int32
    ''' <summary>
    ''' An ArrayList stores Object. With Option Strict On, each item needs an explicit CType or
    ''' DirectCast when read.
    ''' </summary>
    Public Sensors As ArrayList

    ' Lista flag umozliwiajaca decyzje co nalezy wyswietlic
    Public bolDispVariableInfo As Boolean    ' czy powinna zostac wyswietlona lista wybrabnych rodzajow pomiaru?
    Public DispVariable As Int32   ' lista rodzajów prezentowanych pomiarów

    ' typ modulow
    Public Modules() As ModulInfo

    Public LambdaEquationType As LambdaCompute

    ''' <summary>
    ''' Public constants are copied into the code that uses them at compile time. A changed value
    ''' reaches other assemblies only when they are rebuilt.
    ''' </summary>
    Public Const A_O2 As Double = 1.428# 'g:(III-3)-1
    Public Const A_CO As Double = 1.25# 'g:(III-11)-1
    Public Const A_CO2 As Double = 1.964# 'g:(III-12)-1
    Public Const A_CH4 As Double = 0.716# 'g:(III-15)-1
    Public Const A_NO As Double = 1.34# 'g:(III-17)-1
    Public Const A_NO2 As Double = 2.056# 'g:(III-18)-1
    Public Const A_N2O As Double = 2.056# 'g:(III-18a)-1
    ''' <summary>
    ''' This has the same 2.056 as A_NO2, so a mass computed with A_NOx equals one computed with
    ''' A_NO2 for the same concentration.
    ''' </summary>
    Public Const A_NOx As Double = 2.056
    Public Const A_SO2 As Double = 2.86# 'g:(III-20)-1
    Public Const A_H2S As Double = 1.521# 'g:(III-19)-1
    Public Const A_H2 As Double = 0.09# 'g:(III-14)-1
    Public Const A_NH3 As Double = 0.76# 'g:(III-16)-1
    Public Const A_Cl2 As Double = 3.164
    Public Const A_HCl As Double = 1.627

    Public strScreenName As String

    ' Btn cyklu pracy
    Public ResultsDisplayMode As DisplayMode
    Public UserDisplayMode As DisplayMode

    ' czy dane sa archiwizowane czy nie, jesli tak to po pomiarze
    ' inicjalizowana jest nowa sesja z danymi do obsluzenia przez uzytkownika
    ' oczywiscie w tym wypadku nie tworzy sie nowa sesja w bazie danych - nie ma takiej potrzeby
    Public bolArchiveSession As Boolean

    ' dane o sesji archiwalnej
    Public Session1Start As DateTime
    Public Session1Duration As TimeSpan

    ' wersja oprogramowania sterownika glownego
    Public CPU_FirmwareVersion As Int32

    'Numer ostatniego wydruku
    Public int_LastPrintoutNo As Int32

    ' sesja logu pracy
    Public LogWriter As IO.StreamWriter
    Public LogStream As IO.FileStream
    Public LogEventsCnt As Int32
    Public bolLogFileOpened As Boolean

    ' ostatni stan suszarki
    Public LastDryerStatus As Byte

    ' nowa obsluga modulu pomiarowego
    Public bolIsIxralor As Boolean
    Friend pIxralorCom As clsComIxralor
    Public intTempLevel_1 As Int32 '80C
    Public intTempLevel_2 As Int32 '120C
    Public intTempLevel_3 As Int32 '200C

    Public HeaterMode As clsCom.Heater_Mode

    '--- Modif BA-10
    Public enWarmingMode As WarmingMode
    Public intWarmingStarted As Int32
    Public intLastAmbientTemp As Int32
    Public intDeltaWarmingFactor As Int32
    '--- End Modif -------------------------------

    Public bolServiceSavings2CSV As Boolean

    Public EmergencyPhase As Emergency

    ' cykliczne uaktualnianie CRC
    Public CyclicUpdateCRCcntr As Int32

    ' temp przelaczenia went
    Public intCooler1ThresholdTemp As Int32
    Public intHoseThresholdTemp As Int32
    Public intHoseSO2ThresholdTemp As Int32
    Public intPitotCorr As Int32

    Public Serwerek As MyTcpListener
    Public SerwMODBUS As MODBUSTcpListener
    Public OffOnGapTime As Int32

    Public intForcedHeatTemp As Int32

    Public SerwerUDP As clsUDPserver


    ' obraz ekranu pomiarowego (snapshot stream) przechowywany w pamieci wskaznika parent-a
    Public snapShotStream As IO.MemoryStream
    Public snapShotStream2 As IO.MemoryStream
    Public bolSnapShotStream As Boolean
    Public cOccupiedPorts As Collection

    ' Zmienna przechowujaca ilosc wszystkich rekordow w bazie
    Public intTotalRecords As Int32
    Public AdvAnswer As Keyboard

    ' checksum
    Public bolUpdateCRC As Boolean
    Public arrCRCToUpdate() As FlashExclude
    Public bolCRCUpdatePending As Boolean
    Public bolShowCRCProgress As Boolean

    Public bolPullUpO2Result As Boolean     '--- Modif BA-3

    'Ustawienie poziomu CO2
    Public CO2ZeroLevel As Single
    Public SendCO2ZeroLevel As Boolean

    ' ilosc zajetych watkow w danym momencie
    Public intBusyThreads As UInt32
    ''' <summary>
    ''' These Int32 counters stop at 2147483647. One more increment throws OverflowException when
    ''' overflow checking is on.
    ''' </summary>
    Public intParityErrorsCnt As Int32
    Public intFrameErrorsCnt As Int32
    Public intOverrunErrorsCnt As Int32
    Public intTXFullErrorsCnt As Int32
    Public intRXOverErrorsCnt As Int32

    ' flaga oznaczajaca czy mozna przelaczyc sie na tryb nMain (gotowosc)
    Public Flag_PhotonReady As Boolean
    Public Flag_LeakageTestPassed As Boolean
    ' test pompy przez dout
    Public StopPumpByDIn As Boolean

    ' Zmienna potrzebna w przypadku podpiecia menu pod np. klawisz MENU
    Public frmMainMenu As frmMenu

    ' wspolczynnik korekcji rozciagliwosci przewodu pitota
    Public PitotCorr As Int32


    ' Leakage Test
    Public LeakageTestDelayTime As Int32
    Public LeakageTestDurationTime As Int32
    Public MaxLeakageTestPressDrop As Int32
    Public LeakageTestDrop As Int32

    Public LeakageTestDelayTimeEnd As Int32
    Public LeakageTestTimeEnd As Int32

    Public LeakageTestEnded As Boolean

    Public intTCPModbusPort As Int32
    Public intModbusAddr As Int32

    Public intCleanTime As Int32

End Module
