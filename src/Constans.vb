' Collects the program's shared settings in one module: numeric limits and codes, file and folder
' names, on-device paths, image base names for the screens, and enums for modules, sensors,
' measurement blocks, work modes, log events and errors. The path fields are ordinary Public
' fields, not constants. They are built by concatenation from strHardDisk when the module is
' initialised, in declaration order, so each one can only rely on fields declared above it. Many
' enums have no explicit values, so their numbers come from member order, and a member inserted in
' the middle renumbers every member after it. Some plain constants repeat enum numbers, such as
' the BLOK_NH3 group and PPumpOff to PKeepPump2, and have to change together with those enums.
Option Strict On
Option Explicit On

''' <summary>
''' As a VB Module, every member is Shared and can be used without qualification where the module's
''' namespace is visible; cMenu still writes Constans.NM_BAR_WIDTH in full.
''' </summary>
Public Module Constans

#Region "Tab.ATMEL_CONSTS"

    Public Const NO_CRC_FIRMWARE_SENSMULTI As Integer = 21
    Public Const NO_CRC_FIRMWARE_CPU As Integer = 122

    Public Const NO_CRC_FIRMWARE_SENSIR As Integer = 25
    ''' <summary>
    ''' CYCLIC_CRC_INTERVAL evaluates to 600 and is written as a product so the factor 60 stays
    ''' visible.
    ''' </summary>
    Public Const CYCLIC_CRC_INTERVAL As Integer = 10 * 60
    ''' <summary>
    ''' The backlight levels span 1 to 15, with 7 as the middle step; ico_menu_BackLight_min, _norm
    ''' and _max further down name one button image for each of the three.
    ''' </summary>
    Public Const BacklightMin As Integer = 1 ' Tab.CONSTS. 
    Public Const BacklightNorm As Integer = 7 ' Tab.CONSTS. 
    Public Const BacklightMax As Integer = 15 ' Tab.CONSTS. 

    ''' <summary>
    ''' The three pump values rise from 30 through 60 to 100, and ico_menu_pump_min, _norm and _max
    ''' further down are their button images.
    ''' </summary>
    Public Const PumpMin As Integer = 30 ' ca³kowita pêtla pompy zasysaj¹cej (ppm) 'tab.CONST
    Public Const PumpNorm As Integer = 60 ' ca³kowita pêtla pompy zasysaj¹cej (ppn) 'tab.CONST
    Public Const PumpMax As Integer = 100 ' ca³kowita pêtla pompy zasysaj¹cej (ppx) 'tab.CONST

    ''' <summary>
    ''' These hold 1 to 4, the same numbers that Pump_Mode gives to its members of the same names,
    ''' because Pump_Mode begins with PNoMaster at 0; for example CInt(Pump_Mode.PKeepPump1) is 3,
    ''' equal to PKeepPump1, and reordering Pump_Mode would break that match.
    ''' </summary>
    Public Const PPumpOff As Integer = 1 ' Off pumpa, tab.Pump_Mode 
    Public Const PKeepPump0 As Integer = 2 ' Keep pumpa 0 , tab.Pump_Mode 
    Public Const PKeepPump1 As Integer = 3 ' Keep pumpa 1 , tab.Pump_Mode
    Public Const PKeepPump2 As Integer = 4 ' Keep pumpa 2 , tab.Pump_Mode
#End Region

    ''' <summary>
    ''' 119 is the count of implicitly numbered BLOCK_NUMBER members, from O2 at 0 to NH3_u at 118,
    ''' so valid block indexes run 0 to 118; BLOCK_NUMBER.NONE at 255 lies outside that count.
    ''' </summary>
    Public Const MAX_MEASURE_BLOCK_NUMBER As Integer = 119
    ''' <summary>
    ''' These four repeat BLOCK_NUMBER.NH3, NH3_mas, NH3_rel and NH3_u (115 to 118) as Integers; a
    ''' BLOCK_NUMBER member added anywhere before NH3 shifts those enum values, and these constants
    ''' and MAX_MEASURE_BLOCK_NUMBER must then be raised by hand.
    ''' </summary>
    Public Const BLOK_NH3 As Integer = 115
    Public Const BLOK_NH3_MAS As Integer = 116
    Public Const BLOK_NH3_REL As Integer = 117
    Public Const BLOK_NH3_U As Integer = 118

    ''' <summary>
    ''' strHardDisk is a mutable field, and each path field built from it copies the text once
    ''' during module initialisation, so assigning a new root later leaves strPhoton_Path and all
    ''' the paths derived from it on the old root.
    ''' </summary>
    Public strHardDisk As String = "\Hard Disk\"
    Public Const strProgramName As String = "mPhoton_S"


    Public Const strPhoton_Dir As String = "mPhoton\"
    ''' <summary>
    ''' Every folder constant ends in a backslash, so parts join with no separator: "\Hard Disk\"
    ''' &amp; "mPhoton\" gives "\Hard Disk\mPhoton\", the base of most paths below.
    ''' </summary>
    Public strPhoton_Path As String = strHardDisk & strPhoton_Dir

    Public Const strPhoton_ExeFile As String = strProgramName & ".exe"
    ''' <summary>
    ''' Resolves to "\Hard Disk\mPhoton\mPhoton_S.exe".
    ''' </summary>
    Public strPhoton_ExePath As String = strPhoton_Path & strPhoton_ExeFile
    ''' <summary>
    ''' Unlike strPhoton_ExeFile, this is only a name prefix ending in an underscore and carrying no
    ''' extension.
    ''' </summary>
    Public Const strPhoton_bkpExeFile As String = strProgramName & "_bkp_"

    Public Const strDB_File As String = "mPhotonBase2.sdf"
    Public Const strDBold_File As String = "mPhotonBase.sdf"
    ''' <summary>
    ''' strDB_bkpFile and strDB_archFile are name stems without the .sdf extension, and
    ''' strDB_archFile ends in an underscore, while strDBAutoBackup_File below is a complete file
    ''' name.
    ''' </summary>
    Public Const strDB_bkpFile As String = "mPhotonBase2_bkp"
    Public Const strDB_archFile As String = "mPhotonBase2_archive_"
    Public Const strBackup_Dir As String = "backup\"
    ''' <summary>
    ''' Resolves to "\Hard Disk\mPhoton\backup\".
    ''' </summary>
    Public strBackup_Path As String = strPhoton_Path & strBackup_Dir
    Public Const strDB_Dir As String = "database\"
    Public strDB_Path As String = strPhoton_Path & strDB_Dir
    ''' <summary>
    ''' Traced: strDB_Path is "\Hard Disk\mPhoton\database\", so this is "\Hard
    ''' Disk\mPhoton\database\mPhotonBase2.sdf"; it depends on strDB_Path being declared, and so
    ''' initialised, above it.
    ''' </summary>
    Public strDB_FilePath As String = strDB_Path & strDB_File
    Public Const strDBmirror_File As String = "BaseMirror.sdf"
    ''' <summary>
    ''' The mirror file sits in the same folder as the main database: "\Hard
    ''' Disk\mPhoton\database\BaseMirror.sdf".
    ''' </summary>
    Public strDBmirror_FilePath As String = strDB_Path & strDBmirror_File
    Public Const strDBAutoBackup_File As String = "mPhotonBase2_bkp_Auto.sdf"
    ''' <summary>
    ''' The automatic backup goes to the backup folder, not the database folder: "\Hard
    ''' Disk\mPhoton\backup\mPhotonBase2_bkp_Auto.sdf".
    ''' </summary>
    Public strDBAutoBackup_FilePath As String = strBackup_Path & strDBAutoBackup_File


    Public Const strUpdate_Dir As String = "update\"
    Public strUpdate_Path As String = strPhoton_Path & strUpdate_Dir
    Public Const strUpdate_ExeFile As String = "mUpdate_S.exe"
    Public strUpdate_ExePath As String = strUpdate_Path & strUpdate_ExeFile

    Public Const strResults_Dir As String = "results\"  'WINCE
    ''' <summary>
    ''' The results and import folders sit directly under the program folder, beside data, backup
    ''' and database.
    ''' </summary>
    Public strResults_Path As String = strPhoton_Path & strResults_Dir
    Public Const strImport_Dir As String = "import\"    'WINCE
    Public strImport_Path As String = strPhoton_Path & strImport_Dir

    Public Const strData_Dir As String = "data\"        'WINCE
    ''' <summary>
    ''' "\Hard Disk\mPhoton\data\" is the base for every strData_ subfolder path that follows, so it
    ''' must stay declared above them.
    ''' </summary>
    Public strData_Path As String = strPhoton_Path & strData_Dir
    Public Const strData_Printscreen As String = "printscreen\"
    Public strData_Printscreen_Path As String = strData_Path & strData_Printscreen
    Public Const strData_Printouts As String = "printouts\" 'WINCE
    Public strData_Printouts_Path As String = strData_Path & strData_Printouts
    Public Const strData_Templates As String = "templates\" 'WINCE
    Public strData_Templates_Path As String = strData_Path & strData_Templates
    Public Const strData_Flash As String = "flash\"
    Public Const strData_Help As String = "help\"           'WINCE
    ''' <summary>
    ''' strData_Help_Path comes before strData_Flash_Path although their constants are in the other
    ''' order; this is harmless because both need only strData_Path, which is already initialised.
    ''' </summary>
    Public strData_Help_Path As String = strData_Path & strData_Help
    Public strData_Flash_Path As String = strData_Path & strData_Flash
    Public Const strData_Image As String = "image\"
    Public strData_Image_Path As String = strData_Path & strData_Image
    Public Const strData_Skins As String = "skins\"         'WINCE
    Public strData_Skins_Path As String = strData_Path & strData_Skins
    Public Const strData_Language As String = "language\"   'WINCE
    ''' <summary>
    ''' Resolves to "\Hard Disk\mPhoton\data\language\"; the language index file below sits
    ''' elsewhere, in the program folder itself.
    ''' </summary>
    Public strData_Language_Path As String = strData_Path & strData_Language


    Public Const strDrivers_Dir As String = "drivers\"
    Public strDrivers_Path As String = strPhoton_Path & strDrivers_Dir
    ''' <summary>
    ''' Built again from strPhoton_Path and strDrivers_Dir rather than from strDrivers_Path, and
    ''' gives the same folder plus the DLL name: "\Hard Disk\mPhoton\drivers\FTDI_SER.DLL".
    ''' </summary>
    Public strDrivers_FtdiDll As String = strPhoton_Path & strDrivers_Dir & "FTDI_SER.DLL"  'Definiotion of internal path on Compact Flash

    ''' <summary>
    ''' Resolves to "\Hard Disk\mPhoton\langIndex.lng", outside strData_Language_Path.
    ''' </summary>
    Public langIndexPath As String = strPhoton_Path & "langIndex.lng"

    Public Const strFactory_Dir As String = "factory\"
    ''' <summary>
    ''' Both factory paths are rooted at strHardDisk &amp; "Tools\" rather than under
    ''' strPhoton_Path, and neither uses strFactory_Dir; strFactoryFirmware_Path names a file with
    ''' the same name as strPhoton_ExeFile.
    ''' </summary>
    Public strFactory_Path As String = strHardDisk & "Tools\factory\"
    Public strFactoryFirmware_Path As String = strHardDisk & "Tools\Firmware\mPhoton_S.exe"

    ''' <summary>
    ''' These are bare file names; the folder field for this group is strIxralorTemplates_Path,
    ''' which resolves to "\Hard Disk\mPhoton\data\ixralor\".
    ''' </summary>
    Public Const strIxralorTmplFull_File As String = "IxralorTmplFull.tmp"
    Public Const strIxralorTmplShort_File As String = "IxralorTmplShort.tmp"
    Public Const strIxralorTmplUser_File As String = "IxralorTmplUser.tmp"
    Public Const strIxralorTmp_File As String = "Tmp.txt" '; plik tymczasowy
    Public Const strIxralorFonts_File As String = "IxralorFonts.mf"
    Public strIxralorTemplates_Path As String = strData_Path & "ixralor\"

    ''' <summary>
    ''' This folder path has no trailing backslash, unlike the other folder fields, so a separator
    ''' must be added before a file name is appended.
    ''' </summary>
    Public strDesktop_Path As String = "\Windows\Desktop"

    Public Const strFailureLog As String = "FailureLog.txt"
    ''' <summary>
    ''' Resolves to "\Hard Disk\mPhoton\FailureLog.txt"; strStatusLog just below has only a file
    ''' name and no path field in this module.
    ''' </summary>
    Public strFailurelogPath As String = strPhoton_Path & strFailureLog

    Public Const strStatusLog As String = "StatusLog.txt"

    Public Const strStartFactor As String = "startFactor.tmp"
    ''' <summary>
    ''' strStartFactorPath is the filesystem root "\", so strStartFactor joined to it points outside
    ''' strHardDisk.
    ''' </summary>
    Public strStartFactorPath As String = "\"

    Public Const strService_Dir As String = "service\"
    ''' <summary>
    ''' A Const built only from relative parts: "mPhoton\" &amp; "service\" gives
    ''' "mPhoton\service\", with no strHardDisk prefix and no leading backslash.
    ''' </summary>
    Public Const strService_Path As String = strPhoton_Dir & strService_Dir
    Public Const strService_File As String = "service.ini"
    Public Const strServiceSaves_File As String = "zapisy.ini"

    Public strLevel1Password As String = "<SERVICE_LEVEL1_PASSWORD>"
    Public strLevel2Password As String = "<SERVICE_LEVEL2_PASSWORD>"

    Public Const iServiceLevel1 As Integer = 10

    Public Const cMenuStaticItems As Integer = 116
    ''' <summary>
    ''' The level numbers run 15 to 29, with 27 unassigned; the cNavi values 50 to 67 and the cBar
    ''' values from 2000 lie in separate ranges, so no identifier in one group equals one in
    ''' another.
    ''' </summary>
    Public Const cFuelsDBLevelNumber As Integer = 15
    Public Const cUsersLevelNumber As Integer = 16
    Public Const cClientsLevelNumber As Integer = 17
    Public Const cObjectsLevelNumber As Integer = 18
    Public Const cCompanyLevelNumber As Integer = 19
    Public Const cSessionsLevelNumber As Integer = 20
    Public Const cImagesLevelNumber As Integer = 21
    Public Const cPrintoutsLevelNumber As Integer = 22
    Public Const cTemplatesLevelNumber As Integer = 23
    Public Const cPrintScrsLevelNumber As Integer = 24
    Public Const cGasListLevelNumber As Integer = 25
    Public Const cLangsLevelNumber As Integer = 26
    Public Const cArchiveDBLevelNumber As Integer = 28
    Public Const cFuelsLevelNumber As Integer = 29

    ''' <summary>
    ''' These identifiers run without gaps from 50 to 67; cResultsSelector, cDiscExplorer and
    ''' cFastNavigation belong to the same run although their names lack the cNavi prefix.
    ''' </summary>
    Public Const cNaviCalendar As Integer = 50
    Public Const cNaviStausBar As Integer = 51
    Public Const cNaviStringEditor As Integer = 52
    Public Const cNaviNumberEditor As Integer = 53
    Public Const cNaviClockEditor As Integer = 54
    Public Const cNaviFuelsList As Integer = 55
    Public Const cNaviFuelParam As Integer = 56
    Public Const cNaviInfoWindow As Integer = 57
    Public Const cNaviMainWindow As Integer = 58
    Public Const cNaviElchemCalibration As Integer = 59
    Public Const cNaviIRCalibration As Integer = 60
    Public Const cNaviResults1 As Integer = 61
    Public Const cNaviResults2 As Integer = 62
    Public Const cNaviResults3 As Integer = 63
    Public Const cResultsSelector As Integer = 64
    Public Const cDiscExplorer As Integer = 65
    Public Const cFastNavigation As Integer = 66
    Public Const cNaviDBFuelsList As Integer = 67

    Public Const cBarElchemCalibrations As Integer = 2000
    Public Const cBarIRCalibrations As Integer = 2001
    Public Const cBarDryerWindow As Integer = 2002

    ''' <summary>
    ''' These three warming times are mutable fields, so other code can change them at run time,
    ''' unlike the Const CutWarmingTime below; ContMinWarmingTime, 1800, is half of ContWarmingTime,
    ''' 3600.
    ''' </summary>
    Public ContMinWarmingTime As Integer = 1800
    Public ContWarmingTime As Integer = 3600
    Public SetWarmingTempTime As Integer = 120

    Public Const Opcja As Byte = 0

    ''' <summary>
    ''' YES_NO (0) and YES_NO_CANCEL (1) are Byte selectors separate from the Answer enum, whose
    ''' CANCEL, YES and NO are 0, 1 and 2, so the two must not be mixed.
    ''' </summary>
    Public Const YES_NO As Byte = 0
    Public Const YES_NO_CANCEL As Byte = 1


    Public Const MaxImageHeight As Integer = 768
    Public Const MaxImageWidth As Integer = 1024

    ''' <summary>
    ''' Both cut times are 300 and, unlike the warming fields above, are compile-time constants.
    ''' </summary>
    Public Const CutWarmingTime As Integer = 300
    Public Const CutPartialWarmingTime As Integer = 300  ' Zmiana z 900 na 300 wprowadzona 06.11.2009

    ''' <summary>
    ''' Each Min/Max pair bounds one setting: Zero2Zero 1 to 360, Zero2Measure 1 to 20, Zeroing 4 to
    ''' 120; MinRealZeroing, 3, is a separate bound that sits below MinZeroing.
    ''' </summary>
    Public Const MinZero2Zero As Integer = 1
    Public Const MaxZero2Zero As Integer = 360
    Public Const MinRealZeroing As Integer = 3

    Public Const MinZero2Measure As Integer = 1
    Public Const MaxZero2Measure As Integer = 20

    Public Const MinZeroing As Integer = 4
    Public Const MaxZeroing As Integer = 120

    Public Const PRESS_COMP_FACTOR_A As Single = 1.0
    Public Const PRESS_COMP_FACTOR_B As Single = 0.0

    ''' <summary>
    ''' Receiving and sending use different UDP ports, 11001 and 11000, and the TCP port 50505 is
    ''' separate from both.
    ''' </summary>
    Public Const UDP_RECEIVE_PORT As Integer = 11001
    Public Const UDP_SEND_PORT As Integer = 11000
    Public Const TCP_COM_PORT As Integer = 50505

    Public Const HDD_MIN_FREE_SPACE_PERCENT As Integer = 25

    ''' <summary>
    ''' Expanded, these are 43200, 21600 and 10800, each written as hours times 60 times 60; MIN
    ''' &lt; ALARM &lt; MAX, with ALARM half of MAX and MIN a quarter of it.
    ''' </summary>
    Public Const DB_RESULTS_MAX As Integer = 12 * 60 * 60
    Public Const DB_RESULTS_ALARM As Integer = 6 * 60 * 60
    Public Const DB_RESULTS_MIN As Integer = 3 * 60 * 60

    ''' <summary>
    ''' The error limits lie outside the gauge range on both sides: 150 is below 300 and 1900 is
    ''' above 1300.
    ''' </summary>
    Public Const MIN_FLOWGAUGE_RANGE As Integer = 300
    Public Const MAX_FLOWGAUGE_RANGE As Integer = 1300
    Public Const MIN_FLOW_TO_ERROR As Integer = 150
    Public Const MAX_FLOW_TO_ERROR As Integer = 1900 'DaneEksploatacyjneM.Flow_min not exist

    Public Const MAX_DIGIT_IOs As Integer = 7 '0-7 - 8 inputs and outputs

    Public Const C_VALVE_12V_PWM_SETTING As Integer = 155

    ''' <summary>
    ''' NM_LAST_BAR_TOP, 324, equals NM_BARS_PER_PAGE times NM_BAR_HEIGHT (6 * 54); cMenu reuses
    ''' NM_BAR_WIDTH for NAVIGATION_BAR_WIDTH and MENU_BAR_WIDTH, and NM_BAR_HEIGHT for
    ''' MENU_BAR_HEIGHT.
    ''' </summary>
    Public Const NM_BAR_WIDTH As Integer = 640
    Public Const NM_BAR_HEIGHT As Integer = 54
    Public Const NM_BARS_PER_PAGE As Integer = 6
    Public Const NM_LAST_BAR_TOP As Integer = 324

    ''' <summary>
    ''' Every key value here is below &amp;H80, while OK and NO take the two highest Byte values,
    ''' 255 and 254, so neither can equal a key code of this enum.
    ''' </summary>
    Public Enum Keyboard As Byte
        ESC = &H76
        ENTER = &H5A
        L_SHIFT = &H12
        CAPS = &H58
        BKSP = &H66
        DEL = &H71
        PLUS_EQU = &H55
        DOT = &H49
        SEP = &H4C
        APOS = &H52
        COMA = &H41
        MINUS = &H4E
        QUESTION = &H4A

        U_ARROW = &H75
        D_ARROW = &H72
        OK = 255
        NO = 254

        ''' <summary>
        ''' The digit codes are not consecutive (DIGIT_0 is &amp;H45, DIGIT_1 &amp;H16, DIGIT_2
        ''' &amp;H1E), so a digit cannot be reached by adding an offset to DIGIT_0, and each one
        ''' needs its own entry in any lookup.
        ''' </summary>
        DIGIT_0 = &H45
        DIGIT_1 = &H16
        DIGIT_2 = &H1E
        DIGIT_3 = &H26
        DIGIT_4 = &H25
        DIGIT_5 = &H2E
        DIGIT_6 = &H36
        DIGIT_7 = &H3D
        DIGIT_8 = &H3E
        DIGIT_9 = &H46
    End Enum

#Region "--- Diagnostyka ---"
    ''' <summary>
    ''' Equals Error_.RestartLimited, the highest error code, so a table indexed 0 To TotalErrors
    ''' has one slot per Error_ member including NoErrors. It has to grow when a member is appended
    ''' to Error_.
    ''' </summary>
    Public Const TotalErrors As Integer = 22

    ' Status sond temperaturowych
    ' ---------------------------
    Public Const TempSensTypesNumber As Byte = 4
    ''' <summary>
    ''' These two are mutable fields with the same value 4 as the TempSensTypesNumber constant; 4
    ''' matches the thermocouple members 0 to 3 of Analyser_Probe_Type and Dryer_Probe_Type and
    ''' leaves out Analyser_Probe_Type.none at 255.
    ''' </summary>
    Public AnalyserProbeTypesNumber As Byte = 4
    Public DryerProbeTypesNumber As Byte = 4
#End Region

    ''' <summary>
    ''' A 50 by 50 icon placed at offset 10, 10, with SPACE 5 as the gap value.
    ''' </summary>
    Public Enum cGraphicButton
        ICO_HEIGHT = 50
        ICO_WIDTH = 50
        ICO_TOP = 10
        ICO_LEFT = 10
        SPACE = 5
    End Enum

    ''' <summary>
    ''' VB lets an enum member refer to members declared after it if there is no cycle, so
    ''' NAVIGATION_BAR_TOP can use HEIGHT.
    ''' </summary>
    Public Enum cMenu
        'Status_Bar
        STATUS_BAR_HEIGHT = 50
        NAVIGATION_BAR_HEIGHT = 50
        NAVIGATION_BAR_WIDTH = Constans.NM_BAR_WIDTH
        ''' <summary>
        ''' Traced: HEIGHT is 480 - 50 = 430, so NAVIGATION_BAR_TOP is 430 - 50 = 380.
        ''' </summary>
        NAVIGATION_BAR_TOP = cMenu.HEIGHT - cMenu.NAVIGATION_BAR_HEIGHT
        NAVIGATION_BAR_LEFT = 0
        'VERTICAL
        NAVI_BTN_COUNT = 7
        SCREENS_COUNT = 3
        HEIGHT = 480 - cMenu.STATUS_BAR_HEIGHT
        WIDTH = 640
        ITEMS_ON_SCREEN = 7
        MENU_BAR_HEIGHT = Constans.NM_BAR_HEIGHT
        MENU_BAR_WIDTH = Constans.NM_BAR_WIDTH
        'HORIZONTAL
        NAVI_BTN_WIDTH = cMenu.WIDTH \ cMenu.NAVI_BTN_COUNT
        NAVI_BTN_HEIGHT = cMenu.NAVIGATION_BAR_HEIGHT
        NAVI_BTN_TOP = cMenu.HEIGHT - cMenu.NAVIGATION_BAR_HEIGHT
    End Enum

#Region "Tab.CODES"

#Region "Tab.CODES - Typ modu¹u"

    ''' <summary>
    ''' The values group by their upper four bits: SensIR0 to SensIR4 are &amp;H10 to &amp;H14,
    ''' SensMulti0 and SensMulti1 are &amp;H70 and &amp;H71, and CPU and CPU_IR are &amp;H4 and
    ''' &amp;H5, with the low four bits numbering instances inside a group.
    ''' </summary>
    Public Enum Module_Type As Byte
        CPU = &H4
        CPU_IR = &H5
        SensIR0 = &H10
        SensIR1 = &H11
        SensIR2 = &H12
        SensIR3 = &H13
        SensIR4 = &H14
        SensElch0 = &H20
        SensTemp0 = &H30
        SensPress0 = &H40
        SensFlow0 = &H50
        AnaOut0 = &H60
        SensMulti0 = &H70
        SensMulti1 = &H71
        SensI2C_TCD = &HA8
    End Enum

    ''' <summary>
    ''' Implicit values: Elchem 0 through I2C 7.
    ''' </summary>
    Public Enum Sensor_Type As Byte
        Elchem
        IR
        MOX
        PMag
        Other
        Multi
        CPU
        I2C
    End Enum

    ''' <summary>
    ''' Members are listed out of numeric order (N2O_IR 32 comes after SO2_IR 8, CO_ELCH 9 after TCD
    ''' 44), so every value is fixed explicitly, and moving a member's line changes nothing.
    ''' </summary>
    Public Enum SENSOR_CODE As Byte
        OFF = 0
        O2_ELCH = 1
        O2_MOX = 2
        O2_PMAG = 3
        CO_IR = 4
        CO2_IR = 5
        CH4_IR = 6
        NO_IR = 7
        SO2_IR = 8
        N2O_IR = 32
        NO2_IR = 33
        VOC = 43
        TCD = 44
        CO_ELCH = 9
        NO_ELCH = 10
        NO2_ELCH = 11
        SO2_ELCH = 12
        H2S_ELCH = 13
        H2_ELCH = 14
        NH3_ELCH = 15
        Pdif = 18
        Pabs = 19
        TambPhoton = 20
        TgasPhoton = 21
        T1 = 22
        T2 = 23
        T3 = 24
        T4 = 25
        T5 = 26
        T6 = 27
        Flow = 28
        Hum = 255
        ''' <summary>
        ''' Ubat to PFlow occupy 128 to 132, a block set apart above the gas and temperature codes.
        ''' </summary>
        Ubat = 128
        TcompPhoton = 129
        Tair = 130
        Tint = 131
        PFlow = 132
        NONE = 255
        CmHn_IR = 45
        CO2_IR_Ext = 46
        Sens2EC_AUX = 47
        CH4_CAT = 48
        CO2_EC = 49
    End Enum

    ''' <summary>
    ''' All numbers come from position: O2 is 0, Pdif 14, Ubat 39, and NONE alone is fixed at 255,
    ''' so a member inserted anywhere shifts every later block number.
    ''' </summary>
    Public Enum BLOCK_NUMBER As Byte
        O2
        CO2_Photon
        CH4
        CO_high
        H2high
        CO
        NO
        SO2
        H2S
        H2
        NO2
        N2O
        CO2low
        CH4low
        Pdif
        Pabs
        Tamb
        Tgas
        T1
        T2
        T3
        T4
        T5
        T6
        Tint
        Tair
        TcompPhoton
        TcompDryer
        TambPhoton
        TambDryer
        TgasPhoton
        TgasDryer
        Pflow
        PumpFlowPhoton
        PumpFlowDryer
        THoseDryer
        TFilterDryer
        TCooler1Dryer
        TCooler2Dryer
        Ubat
        ''' <summary>
        ''' Iout1 to Iout8 take 40 to 47, and Uout1 to Uout8 take 48 to 55.
        ''' </summary>
        Iout1
        Iout2
        Iout3
        Iout4
        Iout5
        Iout6
        Iout7
        Iout8
        Uout1
        Uout2
        Uout3
        Uout4
        Uout5
        Uout6
        Uout7
        Uout8
        CxHy
        NOx
        COmas
        COrel
        COu
        NOmas
        NOrel
        NOu
        NO2mas
        NO2rel
        NO2u
        SO2mas
        SO2rel
        SO2u
        H2Smas
        H2Srel
        H2Su
        H2mas
        H2rel
        H2u
        N2Omas
        N2Orel
        N2Ou
        CO2low_mas
        CO2low_rel
        CO2low_u
        CH4low_mas
        CH4low_rel
        CH4low_u
        NOx_mas
        NOx_rel
        NOx_u
        Flow
        SL
        SCO
        ETA
        ETA1
        Lambda
        EAF
        ToxicIndex
        DewPoint
        GasDensity
        CO2
        ''' <summary>
        ''' AnaIn_1 to AnaIn_8 take 99 to 106, and AIn_1 to AIn_8 take 107 to 114.
        ''' </summary>
        AnaIn_1
        AnaIn_2
        AnaIn_3
        AnaIn_4
        AnaIn_5
        AnaIn_6
        AnaIn_7
        AnaIn_8
        AIn_1
        AIn_2
        AIn_3
        AIn_4
        AIn_5
        AIn_6
        AIn_7
        AIn_8
        ''' <summary>
        ''' NH3 at 115 begins the last group, ending with NH3_u at 118, and these are the values the
        ''' BLOK_NH3 constants copy.
        ''' </summary>
        NH3
        NH3_mas
        NH3_rel
        NH3_u
        NONE = 255
    End Enum

    ''' <summary>
    ''' Implicit values 0 to 35: NONE sits mid-list at 15, and g_m3 through inch continue from 16 to
    ''' 35, so a new unit belongs at the end.
    ''' </summary>
    Public Enum UnitSS As Byte
        ppm
        Procent
        stC
        stF
        mg_m3
        g_GJ
        hPa
        Pa
        mmH2O
        inH2O
        m_s
        mV
        V
        mA
        A
        NONE
        g_m3
        l_h
        mmHg
        inHg
        PSI
        K
        kPa
        MJ_kg
        s
        m3
        litres
        MJ_m3
        kg
        m
        min
        mg
        mg_Nm3
        h
        mm
        inch
    End Enum

    ''' <summary>
    ''' The first eight members are single bits, so the sum in the comment below equals Or-ing them;
    ''' for example FULL_ZEROING + PDIF_ZEROING is &amp;H5, and ALL_EXCLUDES &amp;HFF is
    ''' 1+2+4+8+16+32+64+128.
    ''' </summary>
    Public Enum FlashExclude As Byte
        ' zapis do tablic zerowañ przy zapisywaniu do Flash wyliczamy jako
        ' FlashExclude=FULL_ZEROING+PDIF_ZEROING+TOX0_CALIB+TOX1_CALIB+THERMOCOUPLE_CHANGE+PDIF_CALIBRATION+GAS_FLOW_CALIBRATION
        FULL_ZEROING = &H1
        O2_ZEROING = &H2
        PDIF_ZEROING = &H4
        TOX0_CALIB = &H8
        TOX1_CALIB = &H10
        THERMOCOUPLE_CHANGE = &H20
        PDIF_CALIBRATION = &H40
        GAS_FLOW_CALIBRATION = &H80
        ALL_EXCLUDES = &HFF

        ''' <summary>
        ''' The IR_ members reuse bits &amp;H1 to &amp;H8 of FULL_ZEROING to TOX1_CALIB, so a byte
        ''' means different things depending on which set it belongs to, and Enum.ToString on such a
        ''' value may return either name.
        ''' </summary>
        IR_FULL_ZEROING = &H1
        IR_ONE_POINT_CALIB = &H2
        IR_CO2_ZERO_CONT_CHANGE = &H4
        IR_RANGE_CHANGE = &H8


    End Enum

#End Region

#Region "Tab.WORKMODES"

    ''' <summary>
    ''' Implicit values: Idle 0, Continous 1, and so on up to PLC 9.
    ''' </summary>
    Public Enum Work_Mode As Byte 'Tab.WORK_MODES
        Idle
        Continous
        Cyclic
        DelayedCyclic
        TimeTable
        XL
        _3XL
        nPoint
        Emergency
        PLC
    End Enum

    ''' <summary>
    ''' The common phases take 0 to 4, and the PLC phases start at &amp;H90 and continue implicitly:
    ''' PLC_Standby 145, PLC_Washing 146, PLC_PressTest 147.
    ''' </summary>
    Public Enum Mode_Phase As Byte    'Tab.WORK_MODES
        Iddle
        Warming
        Zeroing
        BeforMeasurements
        Measurements

        PLC_Startup = 144   '0x90
        PLC_Standby
        PLC_Washing
        PLC_PressTest
    End Enum

    ''' <summary>
    ''' The same phase name has different numbers in each per-mode enum: Zeroing is 2 here, 1 in
    ''' Cyclic, 0 in DelayedCyclic and 1 in TimeTableMeasurements, and Standby is 4, 3 and 0, so a
    ''' phase number is meaningful only alongside its work mode.
    ''' </summary>
    Public Enum Continous As Byte 'CodesM.CODES_WM_NO
        Idle
        Warming
        Zeroing
        Measurements
    End Enum

#Region "Tab.WORK_MODES"
    Public Enum Cyclic As Byte 'Tab.WORK_MODES 
        WaitForStart
        Zeroing
        Measurements
        BeforeStandby
        Standby
    End Enum
#End Region

    Public Enum DelayedCyclic As Byte 'Tab.WORK_MODES 
        Zeroing
        Measurements
        BeforeStandby
        Standby
    End Enum

    Public Enum TimeTableMeasurements As Byte 'Tab.WORK_MODES 
        Standby
        Zeroing
        Measurements
        BeforeStandby
    End Enum

    ''' <summary>
    ''' The member XLMeasurement shares the enum's name and equals 2.
    ''' </summary>
    Public Enum XLMeasurement As Byte 'CodesM.CODES_WM_NO 
        WaitForStart
        Zeroing
        XLMeasurement
        WaitForEnd
    End Enum

    ''' <summary>
    ''' The leading underscore is needed because a VB identifier cannot start with a digit; Zeroing
    ''' here is 2.
    ''' </summary>
    Public Enum _3XLMeasurement As Byte 'CodesM.CODES_WM_NO 
        Defining
        WaitForStart
        Zeroing
        Measurement
        WaitForEnd
    End Enum


    ''' <summary>
    ''' Zeroing (1) and Zeroings (3) are separate phases, with WaitForStart at 2 between them.
    ''' </summary>
    Public Enum nPoint As Byte 'CodesM.CODES_WM_NO 
        DefiningSettings_WaitForStart
        Zeroing
        WaitForStart
        Zeroings
        Measurements
        WaitForEnd
    End Enum

#End Region

#Region "Tab.WARMING_MODES"
    Public Enum WarmingMode As Byte
        CPU
        Auto
        DeltaWarming
    End Enum
#End Region

#Region "Tab.WARMING_STATUS"
    ''' <summary>
    ''' Error_ carries an underscore because Error is a VB keyword; implicit values run NotReady 0
    ''' to Error_ 3.
    ''' </summary>
    Public Enum Warming_Status As Byte 'CodesM.CODES_WSTS_NO
        NotReady
        PartiallyReady
        Ready
        Error_
    End Enum
#End Region

#End Region

#Region "Tab.DEVICES_DB"

#Region "Tab.DRYER"

    ''' <summary>
    ''' Implicit values: NoTermos 0, Error_ 1, NotReady 2, Good 3, Best 4.
    ''' </summary>
    Public Enum Termos_Status As Byte 'Tab.DB_DRYER    
        NoTermos
        Error_
        NotReady
        Good
        Best
    End Enum

    ''' <summary>
    ''' Numbering starts at &amp;HF0, so NotReady is 240, Good 241 and Best 242, far from
    ''' Termos_Status's 0 to 4.
    ''' </summary>
    Public Enum DRYER_STATE As Byte    ' zmienne do nowych sterowników i grzania
        NotReady = &HF0 ' 240

        Good  'gotowa do grzania
        Best  'gotowa do u¿ycia
    End Enum

    ''' <summary>
    ''' StartUp, Manual and StandBy are the small values 0 to 2, while PumpOnbis, PWRONbis and OKBit
    ''' are the single bits &amp;H20, &amp;H40 and &amp;H80 above them.
    ''' </summary>
    Public Enum NAFION_DRYER_STATUS As UInteger
        StartUp = &H0
        Manual = &H1
        StandBy = &H2
        PumpOnbis = &H20
        PWRONbis = &H40
        OKBit = &H80
    End Enum

    ''' <summary>
    ''' Each error is a distinct bit from &amp;H1 to &amp;H100, so several combine with Or, and
    ''' NoError 0 means no bit is set; &amp;H100 is 256, which does not fit a Byte but fits the
    ''' UInteger base.
    ''' </summary>
    Public Enum PELTIER_DRYER_ERROR As UInteger
        NoError = &H0
        OrientationError = &H1
        PeltierError = &H2
        FanError = &H4
        OverheatingError = &H8
        TNTC0Error = &H10
        TNTC1Error = &H20
        TNTC2Error = &H40
        TNTC3Error = &H80
        IsMMA7455 = &H100
    End Enum

    ''' <summary>
    ''' This one is a Byte: values 0 to 2, then the single bits &amp;H10 to &amp;H80.
    ''' </summary>
    Public Enum PELTIER_DRYER_STATUS As Byte
        StartUp = &H0
        Manual = &H1
        Standby = &H2
        LedBluebis = &H10
        PWRONbis = &H20
        CoolerError = &H40
        OKBit = &H80
    End Enum
#End Region

#Region "Tab.Pump_Mode"
    ''' <summary>
    ''' With no As clause the base type is Integer; implicit values run PNoMaster 0 to PKeepFlowX 9.
    ''' </summary>
    Public Enum Pump_Mode
        PNoMaster
        PPumpOff
        PKeepPump0
        PKeepPump1
        PKeepPump2
        PKeepPumpX
        PKeepFlow0
        PKeepFlow1
        PKeepFlow2
        PKeepFlowX
    End Enum
#End Region

#Region "Tab.Valves"
    ''' <summary>
    ''' Gas is 0 and Air is 1.
    ''' </summary>
    Public Enum VENTILATION_VALVE_STATE As Byte
        Gas 'zwarcie przez k3 0 - Gna cylindry
        Air 'dmuchawa na przedmuch' 1
    End Enum

    ''' <summary>
    ''' V1 to V6 and VentilationValve are single bits from &amp;H1 to &amp;H20, and Pitot_I_Sonda,
    ''' &amp;H30, is &amp;H10 Or &amp;H20, two bits set together.
    ''' </summary>
    Public Enum PVH_VALVES As Byte
        V1 = &H1
        V2 = &H2
        V3 = &H4
        VentilationValve = &H8
        V5 = &H10
        V6 = &H20
        PitotValve = &H20
        Pitot_I_Sonda = &H30
    End Enum

    ''' <summary>
    ''' Off_ is 0 and On_ is 1.
    ''' </summary>
    Public Enum PVH_VALVE_STATE As Byte
        Off_
        On_
    End Enum

    ''' <summary>
    ''' Each error is a single bit from &amp;H2 to &amp;H80, and &amp;H1 is not assigned to any
    ''' member.
    ''' </summary>
    Public Enum PVH_MODULE_ERRORS As UInteger
        NoError = &H0
        FanError = &H2
        PdifError = &H4
        TgasError = &H8
        THoseError = &H10
        TCompError = &H20
        TAirError = &H40
        TFilterError = &H80
    End Enum

    ''' <summary>
    ''' The values 0 to 2 are states, and PumpOnbis to OKHose are the single bits &amp;H10 to
    ''' &amp;H80.
    ''' </summary>
    Public Enum PVH_MODULE_STATUS As UInteger
        StartUp = &H0
        Manual = &H1
        StandBy = &H2
        PumpOnbis = &H10
        PWRONbis = &H20
        OKFilter = &H40
        OKHose = &H80
    End Enum
#End Region

#End Region

#Region "Tab.LANGUAGE"
    Public Enum Language As Byte ' Nazwy maja prefix Language Form prefixen pozostalych typow jest: LngInd_.
        English
        Polish
        Germany
        Italian
        French
        Spain
        Slovak
    End Enum
#End Region

#Region "Tab.ParamsAn"
    ''' <summary>
    ''' All numbers here come from position: Results 0, MeasurementParameters 1, and so on to
    ''' ServiceSettings 15 and FuelChoice 16; the LngParams comments beside members do not affect
    ''' the values.
    ''' </summary>
    Public Enum Opt As Integer
        'PomiaroweWynikowe
        Results                     'LngParams.Status
        'Zerowania
        MeasurementParameters       'LngParams.DzialanieZerowania
        Zeroing                     'LngParams.NastawySerwisowe
        'Programy grzania
        AnalyserSettings
        DryersSettings
        WorkModes
        Database
        Printouts
        Archive
        OperatorsSettings            'LngParams.MenuBelka_Main_Firma
        'Wyjscia Analogowe - prady i napiecia
        AnalogOutputs_I
        AnalogOutputs_U
        'analogowe i cyfrowe - trzy kanaly
        AnalogInputs
        DigitIOs
        'Do naprawy
        ManageRecoveryOptions
        'Nastawy Serwisowe
        ServiceSettings

        ''' <summary>
        ''' FuelChoice starts the measurement-parameter options at 16 and runs through
        ''' RestartTheMeasurementCycle.
        ''' </summary>
        FuelChoice
        AveragingTime
        NOinNOx
        ReferenceO2
        TemperatureUnit
        AmbientPressureUnit
        DifferentialPressureUnit
        GasList
        ZeroTheGasSensors
        ZeroTheGasSensorsWithoutVentil
        ZeroThePdifPressureSensor
        ZeroThePflowPressureSensor
        RestartTheMeasurementCycle

        'LngParams.Status
        Status
        'LngParams.Opt_TempPomiarT_4
        TemperatureMeasurement
        'LngParams.Opt_Pump
        PumpSettings
        'LngParams.Opt_Backlight
        BacklightSettings
        'LngParams.ParamsGlowneMenuTemplate_Language
        Language
        'LngParams.Opt_TimeDay
        ClockSettings
        'LngParams.Opt_Internet
        InternetSettings

        'LngParams.MenuBelka_Main_Factory_object
        IndustrialSites
        'LngParams.Param_Klienci
        Customers
        'LngParams.T_Pomiar
        Fuels
        'LngParams.Param_Operators
        Users
        'LngParams.MenuBelka_File
        RegisteredFiles 'LngParams.T_Pliki
        'LngParams.MenuBelka_MainCompany
        Companies


        'LngParams.T_Pomiar
        ContinuousMeasurements
        'LngParams.Param_CyclicPomiar
        CyclicMeasurements
        'LngParams.TerminarzPomiarow
        ScheduledMeasurements
        'LngParams.XL
        XLmeasurement
        '3XL
        _3XLmeasurements
        'LngParams.ClientList_Points_Push_XL_add_name
        nPointMeasurement


        'LngParams.Clibr_EkranuDotykoweg
        TouchscreenCalibration
        'LngParams.Kalibr_Pdif
        PdifSensorCalibration
        'LngParams.Kalibr_ElectroChemical
        ElchemSensorsCalibration
        'LngParams.Kalibr_IR
        IRsensorsCalibration
        'LngParams.KalibrIRZ
        O2Zeroing
        'LngParams.KalibrIRZCO2
        CO2Zeroing
        'LngParams.KalibrIRZLambdaFormula
        LambdaFormula
        'LngParams.Tryb_Pracy_Nastawy_Serwisowe
        OptionAvailableOnlyForService
        ''' <summary>
        ''' These six gas calibration options are consecutive, so a new gas placed among them
        ''' renumbers every later option.
        ''' </summary>
        CalibratingUsingCOgas
        CalibratingUsingNOgas
        CalibratingUsingNO2gas
        CalibratingUsingSO2gas
        CalibratingUsingH2Sgas
        CalibratingUsingNH3gas
        ' LngParams.Kalibr_IR_CO2
        CO2_IR_Calib
        ' LngParams.Kalibr_IR_CO2low
        CO2low_IR_Calib
        'LngParams.Kalibr_IR_CH4
        CH4_IR_Calib
        'LngParams.Kalibr_IR_CH4low
        CH4low_IR_Calib
        'LngParams.Kalibr_IR_CO
        CO_IR_Calib
        'LngParams.Kalibr_IR_COhigh
        COhigh_IR_Calib
        'LngParams.Kalibr_IR_NO
        NO_IR_Calib
        'LngParams.Kalibr_IR_SO2
        SO2_IR_Calib
        'LngParams.Kalibr_IR_NO2
        NO2_IR_Calib
        'LngParams.Kalibr_IR_N2O
        N2O_IR_Calib
        'LngParams.T_Czas_zerowania
        ZeroingTime
        'LngParams.Param_Odstęp_między_zerowaniami
        MaximalIntervalBetweenZeroings
        'LngParams.Czas_opuznienia_testu_szczelnosci
        LeakageTestDelayTime
        'LngParams.Czas_trwania_testu_szczelnosci
        LeakageTestDurationTime
        'LngParams.Dopuszczalny_spadek_cal_testu_szczelnosci
        LeakageTestMaxPressDrop
        'LngParams.MaxTemp_Cooler1
        Cooler1MaxTemp
        'LngParams.MaxTemp_Cooler2
        Cooler2MaxTemp
        'LngParams.MinTemp_Hose
        HoseMinTemp
        'LngParams.MinTemp_Hose_SO2
        HoseSO2MinTemp
        'LngParams.Param_Oszcedzanie_CSV
        ServiceSavingsCSV
        'LngParams.Param_Dmuchawa_d_S
        DemandDryerForWork
        'LngParams.Czas_przed_pomiarowy_all
        BeforeMeasurementTime
        'LngParams.RS232transparent
        RS232TransparentMode
        'LngParams.preserwisowe_power_operation
        POWERbuttonOperation
        'LngParams.preserwisowe_demo_mode
        DEMOmode
        'LngParams.preserwisowe_pitots_corr
        PitotCorr
        'LngParams.flow_calib
        FlowCalibration
        'LngParams.mn_save_sens_factory
        SaveSensFactory
        'LngParams.mn_warming_regulation_on_off
        WarmingRegulationOnOff
        'LngParams.preserwisowe_delta
        DeltaWarming
        'LngParams.Param_Odstep_miedzy_Off_a_On
        OffOnGapTime
        'LngParams.Param_Tgas_sensor
        GasTemperatureMainSensor
        'LngParams.Param_Termopara
        TypeOfAnalysersPROBEsensor
        'LngParams.Param_Termopara
        TypeOfDryersPROBEsensor
        'LngParams.Param_Tamb
        AmbientTemperatureMainSensor
        'LngParams.Param_Alalyser_TEMP_AMB_sensor
        AnalysersTEMP_AMB_sensor
        'LngParams.Param_Dryer_TEMP_AMB_sensor
        DryersTEMP_AMB_sensor
        ' ---------------------------- Menu Wydruków Start
        'LngParams.MenuBelka_PrintoutFromPrintout
        PrintoutFromPrintoutFile
        'LngParams.MenuBelka_PrintoutFromPrintscreen
        PrintoutFromPrintscreen
        'LngParams.MenuBelka_PrintoutFromResults
        PrintoutFromResults
        'LngParams.Menu_Pliki_Obrazka
        ImageFiles
        'LngParams.MenuBelka_File_Print
        PrintoutFiles
        'LngParams.Menu_Pliki_Szablonu
        TemplateFiles
        'LngParams.Menu_Pliki_PrintScrn
        PrintscreenFiles
        'LngParams.Menu_Pliki_Archiwum_DB
        ArchiveDBFiles
        ' ---------------------------- Menu Wydruków Stop

        'LngParams.Param_Operator
        Operator_
        'LngParams.MenuBelka_Main_company
        HomeCompany
        'LngParams.MenuBelka_Main_factory
        ClientCompany
        'LngParams.ClientList_Factory_object
        IndustrialSite

        'LngParams.MenuBelka_Main_recovery
        FirmwareRecovery
        'LngParams.Restart_BazyDanych
        DataBaseRecovery
        'LngParams.MenuBelka_DataBase_backupDB
        DataBaseBackup
        'LngParams.MenuBelka_DataBase_AutobackupDB
        AutomaticDataBaseBackup
        'LngParams.CopyDBToTemp
        CopyCurrentDatabase
    End Enum
#End Region


#Region "Tab.Counter"
    ''' <summary>
    ''' AVRTime is 0 and SessionTime is 1.
    ''' </summary>
    Public Enum DisplayMode As Byte
        AVRTime
        SessionTime
    End Enum

    Public Enum Time_Format As Byte 'Tab.Counter
        Format24H
        Format12H
    End Enum

    ''' <summary>
    ''' Implicit values: YYYYMMDD 0, MMDDYYYY 1, DDMMYYYY 2.
    ''' </summary>
    Public Enum Date_Format As Byte 'Tab.Counter
        YYYYMMDD
        MMDDYYYY
        DDMMYYYY
    End Enum
#End Region

#Region "Tab.OTHERS"
    Public Enum Emergency As Byte
        Idle
        Active
    End Enum

    ''' <summary>
    ''' CANCEL is 0, YES 1 and NO 2, unlike Keyboard.OK and Keyboard.NO, which are 255 and 254.
    ''' </summary>
    Public Enum Answer As Byte
        CANCEL
        YES
        NO
    End Enum

    ''' <summary>
    ''' Implicit numbering continues from the previous member, not from the first: after User = 0,
    ''' Customer is 1 and Contact is 2, while Admin stays 255.
    ''' </summary>
    Public Enum UserType As Byte
        Admin = 255
        User = 0
        Customer
        Contact
    End Enum

    ''' <summary>
    ''' BY_CO2 is 0 and BY_O2 is 1.
    ''' </summary>
    Public Enum LambdaCompute As Byte
        BY_CO2
        BY_O2
    End Enum

    Public Enum AllErr As Byte
        Phase
        Dryer
        Termos
        Others
    End Enum

    ''' <summary>
    ''' With no As clause this is an Integer enum; TAVR is 0, and the F_ and O_ groups follow in
    ''' order up to DryerPump at 23.
    ''' </summary>
    Public Enum ValueType
        TAVR
        NOinNOx
        O2Level
        Temp
        PressAtm
        PressDiff
        F_CO2_MAX
        F_HV
        F_A1
        F_B
        F_ALPHA
        F_FUEL_O2_REAL
        F_VSS
        F_VAIR
        F_TYPE
        F_DT
        O_X
        O_Y
        O_D
        O_NX
        O_NY
        HoseTemp
        CoolerTemp
        DryerPump
    End Enum

    ''' <summary>
    ''' The member names spell the same strings as ico_belka_1_4, ico_belka_2_4, ico_belka_1_5 and
    ''' ico_belka_2_5 further down; bg_naviBar_0_0, 638, has no such constant in this module.
    ''' </summary>
    Public Enum NaviBarTextWidth
        bg_naviBar_0_0 = 638
        bg_naviBar_1_4 = 382
        bg_naviBar_2_4 = 332
        bg_naviBar_1_5 = 322
        bg_naviBar_2_5 = 282
    End Enum

#End Region

#Region "Tab.Sessions"

    ''' <summary>
    ''' Plain file types run from 0 to 6. Templates start at 100 (Tmpl_Results) and run to
    ''' Tmpl_Printout at 108, with Tmpl_Schema at 199 and Tmpl_Ixralor at 210 fixed apart, so a new
    ''' template type can go after Tmpl_Printout without shifting those two.
    ''' </summary>
    Public Enum FileType As Byte 'Tab.Sessions
        Image
        Printout
        PrintScreen
        DataBaseBackup
        FirmwareBackup
        LangFile
        FlashBackup

        Tmpl_Results = 100
        Tmpl_Fuel
        Tmpl_Person
        Tmpl_Firm
        Tmpl_Object
        Tmpl_Printscreen
        Tmpl_Other
        Tmpl_Image
        Tmpl_Printout
        Tmpl_Schema = 199
        Tmpl_Ixralor = 210
    End Enum

    ''' <summary>
    ''' Implicit values: START 0 to SAVING_RESULTS 4.
    ''' </summary>
    Public Enum Work_Log_Type As Byte 'Tab.Sessions
        START
        FINISH
        WORK
        RESTART
        SAVING_RESULTS
    End Enum

    Public Enum LogEvent As Integer 'Tab.Sessions
        ''' <summary>
        ''' DeviceOn 0, DeviceOff 1 and mPhotonProgramOff 2 are numbered implicitly before the first
        ''' explicit value.
        ''' </summary>
        DeviceOn
        DeviceOff

        mPhotonProgramOff

        ''' <summary>
        ''' WarmingBroken = 9 leaves 3 to 8 unused, and ManualZeroing = 14 restarts the count:
        ''' ManualZeroingNoPurge 15 up to ElchemCalibrated 18, which is why RecoveredFactoryIR lands
        ''' on 19.
        ''' </summary>
        WarmingBroken = 9

        ManualZeroing = 14
        ManualZeroingNoPurge
        PasswordAccepted
        IRCalibrated
        ElchemCalibrated
        ' ---------------------- Mantis  0002852 Start  ----------------------
        RecoveredFactoryIR ' 19
        RecoveredFactoryElchem  ' 20
        ' ----------------------  Mantis  0002852 Stop ----------------------
        DatabaseBackup
        ''' <summary>
        ''' From here the numbers run on implicitly: DatabaseBackup 21, RecoveredDataBase 22, and so
        ''' on to PenDriveInitialized 62, so a member inserted in this stretch shifts all of them.
        ''' </summary>
        RecoveredDataBase
        RecoveredFirmware
        DataBaseDeleted
        AnaOutCalibrated
        ' ---------------------- Mantis  0002852 Start  ----------------------
        PdifCalibrated
        PflowCalibrated
        RecoveredFactoryPdif
        RecoveredFactoryPflow
        ' ----------------------  Mantis  0002852 Stop ----------------------
        TouchScreenCalibrated
        ' -------------------------------------------------------------------------------
        ZeroingTimeChanged
        Zero2MeasureTimeChanged
        OperatorLoggedIn
        ' ---------------------- Mantis  0002568 Start  ----------------------
        ZeroingPdif
        ZeroingPflow
        ' ----------------------  Mantis  0002568 Stop ----------------------
        RestartCycle

        LanguageChanged
        SensorSetAccepted
        DataBaseObjectDeleted
        DataBaseObjectAdded
        DataBaseObjectModified
        FileAdded
        PrintoutGenerated
        PrintoutSaved

        RS232Transparent
        WorkModeChange

        FileDeleted
        DemoMode

        F12Reaction
        PrintStarted
        PrintFinished
        RecordingStarted
        RecordingPause
        RecordnigStopped

        ''' <summary>
        ''' ErrorSet is 55 and ErrorClear 56.
        ''' </summary>
        ErrorSet
        ErrorClear


        SnapShot
        PasswordDenied

        HardwareKeyAccepted
        SensorSetChanged
        PenDriveDiscovered
        PenDriveInitialized

        ''' <summary>
        ''' The explicit 64 leaves 63 unused after PenDriveInitialized, and the members after it run
        ''' on to RecoveredPdif at 74; CloseLog is fixed at 255.
        ''' </summary>
        PumpModeChanged = 64
        BackLightChanged
        AutomaticWarmingBroken
        TimetableStarted
        nPointStarted

        Empty

        FormOpen
        FormClosed

        DryerStatus

        ' ---------------------- Mantis  0002852 Start  ----------------------
        RecoveredPflow
        RecoveredPdif
        ' ----------------------  Mantis  0002852 Stop ----------------------
        CloseLog = 255

    End Enum

#End Region

#Region "Tab.DEVICES_BY_RS_PORTS - NUMERY PORTÓW - stale ku pamiêci"
    Public Enum COMPortErrors
        NO_ERRORS
        TIMEOUT_ERROR
        PORT_NOT_OPENED
        Dryer_COM = 2

        ''' <summary>
        ''' The ERRST_ codes count down from &amp;HFF: NORES 255, TMPNORES 254, SPIERROR 253,
        ''' OUTOFRANGE 252.
        ''' </summary>
        ERRST_NORES = &HFF 'ERROR STATUS: NO RESPONSE 
        ERRST_TMPNORES = &HFE 'ERROR STATUS: TEMPORARY NO RESPONSE 
        ERRST_SPIERROR = &HFD
        ERRST_OUTOFRANGE = &HFC
    End Enum

    ''' <summary>
    ''' Integer enum: PC_COM 0, CPU_COM 1, Dryer_COM 2.
    ''' </summary>
    Public Enum DeviceType
        PC_COM
        CPU_COM
        Dryer_COM
    End Enum
#End Region

#Region "Tab.CFG_FIELDS - Hase³ od datki"
    ' ---------------------- Mantis  0002852 Start  ----------------------
    Public Enum FailureInfo As Byte
        ''' <summary>
        ''' Every value is explicit and consecutive from &amp;H0 to &amp;H9.
        ''' </summary>
        SensorLost = &H0
        SensorAdd = &H1
        MultipleSensor = &H2
        NoSensMulti = &H3
        SensorsSetChanged = &H4
        FlashCRC16error = &H5
        FlashRestored = &H6
        BackupFileUpdate = &H7
        FactoryBackup = &H8
        WorkBackup = &H9
    End Enum
    ' ----------------------  Mantis  0002852 Stop ----------------------

#End Region

#Region "Tab.ADD_BTNS"
    ''' <summary>
    ''' Select_ carries an underscore because Select is a VB keyword; implicit values run View 0 to
    ''' ExportAsUser 9.
    ''' </summary>
    Public Enum AddbtnCode
        View
        Delete
        Edit
        Select_
        DeSelect
        Print
        FollowObject
        Progress
        Export
        ExportAsUser
    End Enum
#End Region

#Region "Tab.TOTAL_ERRORS"
    ''' <summary>
    ''' NoErrors is 0 and the static items 1 to 10 match the numbers in their comments. The dynamic
    ''' items continue from CPUError 11 to RestartLimited 22, which is the value of TotalErrors.
    ''' </summary>
    Public Enum Error_ As Byte
        'Static Items:
        NoErrors
        WarmBroken ' 1 NO grzania inne StartWarmingError()
        SensSetChng ' 2 Zale¿noœci od rodzaju modu³ów
        PhotonTgasErr ' 3 : Tgas dla pomiarów oraz Pumpowanie w fazie Idle
        DryerTgasErr ' 4 : Tgas w fazie grzania sondy Dryer
        PhotonTambErr ' 5 : Tamb dla pomiarów oraz Pumpowanie w fazie Idle
        DryerTambErr ' 6 : Tamb w fazie grzania sondy Dryer
        FlowErr ' 7 : Przep³yw mniej ni¿ 300 ppm / 1300 
        NoZeroing ' 8 : Nierozerowany sensor podczas : Grzania, Ustabilizowany
        CryticalNoZeroing ' 9 : Nierozerowany sensor podczas : Bez prze³¹czania zaworów, Pomiarów
        SensZeroingFailure ' 10 : B³¹d podczas wyliczania zerowañ sensora

        'Dynamic Items:
        CPUError
        ''' <summary>
        ''' FlowErr2 and FlowErr3 are 12 and 13, apart from FlowErr at 7, because the dynamic items
        ''' start after SensZeroingFailure.
        ''' </summary>
        FlowErr2
        FlowErr3
        PS2Error

        NoSensMulti
        MultipleSensMulti
        SensorLost
        ModuleCRCErr
        NoExcludesFile
        Continous_Failure
        RTC_Failure
        RestartLimited
    End Enum

#End Region

#Region "Tab.ALLMEASVARS"

    ''' <summary>
    ''' Main_Temp_Sens, Source_Tgas and Source_Tamb have the same four names in the same order, so
    ''' the same name has the same number, 0 to 3, in each of them.
    ''' </summary>
    Public Enum Main_Temp_Sens As Byte
        Dryer
        Analyser
        DryerFirst
        AnalyserFirst
    End Enum

    ''' <summary>
    ''' Thermocouple types take 0 to 3, and none is fixed at 255; Dryer_Probe_Type has the same four
    ''' without none.
    ''' </summary>
    Public Enum Analyser_Probe_Type As Byte
        K__Ni_CrNi
        E__NiCr_Ni
        S__PtRh_Pt
        J__Fe_CuNi
        none = 255
    End Enum

    ''' <summary>
    ''' The only member, Pt500, is 0; Dryer_Tamb_Type is the same.
    ''' </summary>
    Public Enum Analyser_Tamb_Type As Byte
        Pt500
    End Enum

    Public Enum Dryer_Probe_Type As Byte
        K__Ni_CrNi
        E__NiCr_Ni
        S__PtRh_Pt
        J__Fe_CuNi
    End Enum

    Public Enum Dryer_Tamb_Type As Byte
        Pt500
    End Enum

#End Region

#Region "Tab.TgasDlaPomiarow"

    Public Enum Source_Tgas As Byte
        Dryer
        Analyser
        DryerFirst
        AnalyserFirst
    End Enum

#End Region

#Region "Tab.TambDlaPomiarow"
    Public Enum Source_Tamb As Byte
        Dryer
        Analyser
        DryerFirst
        AnalyserFirst
    End Enum

#End Region

    Public Const FlashTimerInterval As Integer = 200

#Region "Obrazki na belce naviagcyjnej i nowej belce stausowej"

    ''' <summary>
    ''' Std.width: 640 pix
    ''' </summary>
    ''' <remarks></remarks>
    Public Const ico_belka_2_5 As String = "bg_naviBar_2_5"
    ''' <summary>
    ''' These values carry no file extension; their strings match the NaviBarTextWidth member names,
    ''' which give a width for each background.
    ''' </summary>
    Public Const ico_belka_1_5 As String = "bg_naviBar_1_5"
    Public Const ico_belka_1_4 As String = "bg_naviBar_1_4"
    Public Const ico_belka_2_4 As String = "bg_naviBar_2_4"

    ''' <summary>
    ''' navigation bar - paths string constances
    ''' These elements are taken from directory: mPhoton\data\skins
    ''' </summary>
    ''' <remarks></remarks>
    Public Const ico_belka As String = "bg_menuBar"

    ''' <summary>
    ''' ico_belka_left_x2 holds the same string as ico_exit further down.
    ''' </summary>
    Public Const ico_belka_left As String = "ico_46x46_left"
    Public Const ico_belka_left_x2 As String = "btn_46x46_left_x2"
    Public Const ico_belka_right As String = "ico_46x46_right"
    Public Const ico_belka_right_x2 As String = "btn_prawo_x2"
    Public Const ico_belka_up As String = "ico_46x46_up"
    Public Const ico_belka_down As String = "ico_46x46_down"
    Public Const ico_belka_greyed_up As String = "ico_46x46_up_OFF"
    Public Const ico_belka_greyed_down As String = "ico_46x46_down_OFF"
    Public Const ico_belka_help As String = "ico_46x46_help"
    Public Const ico_belka_cancel As String = "btn_46x46_cancel"
    Public Const ico_belka_snapshot As String = "ico_46x46_snapshot"

    '''<summary>
    ''' Obrazki na belce naviagcyjnej w trybie WyboruPomiarów
    ''' navigation bar - paths string constances - for XL, 3XL, nPoint, cyclic
    '''</summary>
    Public Const ico_belka_wide_start As String = "btn_start"
    ''' <summary>
    ''' The wide buttons use the same five strings as ico_status_start, ico_status_continue,
    ''' ico_status_break, ico_status_break_off and ico_status_finish in the status bar group.
    ''' </summary>
    Public Const ico_belka_wide_continue As String = "btn_95x45_continue"
    Public Const ico_belka_wide_break As String = "btn_Break_On"
    Public Const ico_belka_wide_break_off As String = "btn_Break_Off"
    Public Const ico_belka_wide_finish As String = "btn_95x45_Finish"
    Public Const ico_belka_wide_X As String = "btn_95x45_klawiszx2_x"

#End Region

#Region "Obrazki na belce nawigacyjnej w trybie WyboruPomiarów"

    'navigation bar - paths string constances
    Public Const ico_cancel As String = "btn_46x46_cancel"
    ''' <summary>
    ''' These repeat the values of ico_belka_cancel, ico_belka_right and ico_belka_left.
    ''' </summary>
    Public Const ico_right As String = "ico_46x46_right"
    Public Const ico_left As String = "ico_46x46_left"
    Public Const ico_save As String = "btn_Save"
    Public Const ico_save_off As String = "ico_46x46_save_OFF"

#End Region

#Region "w oknie wyboru trybu pracy"
    Public Const form_switch_on As String = "field_311x38_switch_Down"
    Public Const form_switch_off As String = "field_311x38_switch_Down"
    Public Const form_switch_press As String = "field_311x38_switch_press"

#End Region

#Region "Form: Comments"
    Public Const form_image As String = "field_167x185_image"
    Public Const form_comment As String = "field_167x164_comment"

#End Region

#Region "Form: Main"
    ''' <summary>
    ''' Each constant name repeats the size part of its image name; the _2 variants keep the same
    ''' size with a different image.
    ''' </summary>
    Public Const form_shape As String = "field_346x327_shape"
    Public Const form_label_457x38 As String = "field_457x38"
    Public Const form_label_457x68 As String = "field_457x68"
    Public Const form_label_630x38 As String = "field_630x38"
    Public Const form_label_630x38_2 As String = "field_630x38_2"
    Public Const form_label_140x38 As String = "field_140x38"
    Public Const form_label_279x38 As String = "field_279x38"
    Public Const form_label_216x130 As String = "field_216x130_image"
    Public Const form_label_279x38_2 As String = "field_279x38_2"
    Public Const form_label_252x50 As String = "field_252x50"
    Public Const form_label_439x50 As String = "field_439x50"
    Public Const form_label_629x50 As String = "field_629x50"
    Public Const form_label_225x50 As String = "field_225x50"
    Public Const form_label_335x50 As String = "field_335x50"
    Public Const form_label_335x50_2 As String = "field_335x50_2"
    Public Const form_label_448x50 As String = "field_448x50"
    Public Const form_label_448x50_2 As String = "field_448x50_2"
    ''' <summary>
    ''' The constant suffix and the image suffix differ: _on maps to "_Down", _off to "_Up" and
    ''' _disabled to "_Disabled".
    ''' </summary>
    Public Const form_btn_170x50_up_on As String = "btn_170x50_up_Down"
    Public Const form_btn_170x50_up_off As String = "btn_170x50_up_Up"
    Public Const form_btn_170x50_up_disabled As String = "btn_170x50_up_Disabled"
    Public Const form_btn_170x50_down_on As String = "btn_170x50_down_Down"
    Public Const form_btn_170x50_down_off As String = "btn_170x50_down_Up"
    Public Const form_btn_170x50_down_disabled As String = "btn_170x50_down_Disabled"

    ''' <summary>
    ''' In the 50x50 set, _on maps to "_Down" and _press to "_press".
    ''' </summary>
    Public Const form_btn_50x50_up_on As String = "btn_50x50_up_Down"
    Public Const form_btn_50x50_up_press As String = "btn_50x50_up_press"
    Public Const form_btn_50x50_up_disabled As String = "btn_50x50_up_Disabled"
    Public Const form_btn_50x50_down_on As String = "btn_50x50_down_Down"
    Public Const form_btn_50x50_down_press As String = "btn_50x50_down_press"
    Public Const form_btn_50x50_down_disabled As String = "btn_50x50_down_Disabled"

#End Region

#Region "Form: DateTimeValue"

    ''' <summary>
    ''' Here _Off maps to "_Disabled", _On to "_Up" and _Press to "_Down"; the reset button below
    ''' has no disabled image.
    ''' </summary>
    Public Const frmDateTime_btnDown_Off As String = "frm_DateTime_btnDown_Disabled"
    Public Const frmDateTime_btnDown_On As String = "frm_DateTime_btnDown_Up"
    Public Const frmDateTime_btnDown_Press As String = "frm_DateTime_btnDown_Down"

    Public Const frmDateTime_btnUp_Off As String = "frm_DateTime_btnUp_Disabled"
    Public Const frmDateTime_btnUp_On As String = "frm_DateTime_btnUp_Up"
    Public Const frmDateTime_btnUp_Press As String = "frm_DateTime_btnUp_Down"

    Public Const frmDateTime_lblDay As String = "frm_DateTime_lblDay"
    Public Const frmDateTime_lblDayCaption As String = "frm_DateTime_lblDayCaption"
    Public Const frmDateTime_lblFormat As String = "frm_DateTime_lblFormat"
    Public Const frmDateTime_lblWeek As String = "frm_DateTime_lblWeek"

    Public Const frmDateTime_btnReset_Press As String = "frm_DateTime_btnReset_Down"
    Public Const frmDateTime_btnReset_On As String = "frm_DateTime_btnReset_Up"

    Public Const frmDateTime_Dot As String = "frm_DateTime_Dot"

#End Region


    ''' <summary>
    ''' Form: NetworkSettings
    ''' </summary>
    ''' <remarks>NIE UZYWANE</remarks>
    Public Const frmNetworkSettings_btn_110x50_Down As String = "btn_110x50_Down"
    Public Const frmNetworkSettings_btn_110x50_Up As String = "btn_110x50_Up"
    Public Const frmNetworkSettings_btn_110x50_Disabled As String = "btn_110x50_Disabled"

#Region "Big Buttons with 100x70 pix"

    ''' <summary>
    ''' All fourteen names share the btn_106x77_ prefix.
    ''' </summary>
    Public Const ico_big_archiwum As String = "btn_106x77_Archiwum2"
    Public Const ico_big_pomiary As String = "btn_106x77_Wyniki"
    Public Const ico_big_DB As String = "btn_106x77_BazaDanych"
    Public Const ico_big_menu As String = "btn_106x77_Menu"
    Public Const ico_big_settings As String = "btn_106x77_Nastawy_analizatora"
    Public Const ico_big_object As String = "btn_106x77_Obiekt"
    Public Const ico_big_operator As String = "btn_106x77_Operator"
    Public Const ico_big_parameters As String = "btn_106x77_Parametry"
    Public Const ico_big_cycles As String = "btn_106x77_TrybyPracy"
    Public Const ico_big_zeroing As String = "btn_106x77_Zerowania"
    Public Const ico_big_empty As String = "btn_106x77_pusty"
    Public Const ico_big_status As String = "btn_106x77_Status"
    Public Const ico_big_dryer As String = "btn_106x77_Suszarka"
    Public Const ico_big_printer As String = "btn_106x77_Wydruk"

#End Region

#Region "obrazy ustawiane jako dane"

    ''' <summary>
    ''' Holds the same string as ico_belka, "bg_menuBar".
    ''' </summary>
    Public Const frmDolnaBelka As String = "bg_menuBar"

    'Lista form.
    ''' <summary>
    ''' Form: user dialog
    ''' </summary>
    ''' <remarks></remarks>
    Public Const frmParametryPaliwa_ON As String = "frm_Paliwa_bg"
    Public Const frmParametryPaliwa_OFF As String = "frm_Paliwa_bg"

    Public Const frmDialog As String = "frm_Dialog_message_box"


    ''' <summary>
    ''' The dialog window, its title bar and its scroll, cancel, OK and exit buttons, with narrow
    ''' and 138x46 wide variants.
    ''' </summary>
    Public Const frmWyborOperatora_piasek As String = "frm_Dialog_logowanie"
    Public Const frmBelkaTytulu_piasek As String = "frm_Dialog_belka"
    Public Const btnScrollUp_piasek As String = "btn_up"
    Public Const btnScrollUp_piasek_disabled As String = "btn_up_OFF"
    Public Const btnScrollDown_piasek As String = "btn_down"
    Public Const btnScrollDown_piasek_disabled As String = "btn_down_OFF"
    Public Const btnCancel_piasek As String = "btn_cancel_piasek"
    Public Const btnCancel_wide_piasek As String = "btn_138x46_KlawiszCancel"
    Public Const btnOk_piasek As String = "btn_OK_piasek"
    Public Const btnOk_wide_piasek As String = "btn_138x46_KlawiszPotrojnyOK"
    Public Const btnExit_piasek As String = "btn_Cancel"
    Public Const btnExit2_piasek As String = "btn_Cancel2"
    Public Const btnExit2_wide_piasek As String = "btn_138x46_KlawiszPotrojnyCancel"

#End Region

#Region "Kolejnosc hardcodowa tyczaa"

    Public Const no_image As String = "no_image"

#End Region

#Region "Dialog form: obrazki do komunikatów - belka gorna"

    Public Const ico_dialog_snapshot As String = "frm_Dialog_ikona_snap"
    Public Const ico_dialog_info As String = "frm_Dialog_ikona_info"
    Public Const ico_dialog_uwaga As String = "frm_Dialog_ikona_uwaga"
    Public Const ico_dialog_pytanie As String = "frm_Dialog_ikona_pytanie"
    Public Const ico_dialog_recycle As String = "frm_Dialog_ikona_Kosz"
    Public Const ico_dialog_sandglass As String = "frm_Dialog_ikona_klepsydra"

#End Region

#Region "Images used by app design"

    Public Const no_image_disabled As String = "no_image_zakaz"

    ''' <summary>
    ''' Four zeroing menu images: gas, Pdif, Pflow and restart.
    ''' </summary>
    Public Const ico_menu_zeroing_gas As String = "btn_m_Zerowania_ZeroGas"
    Public Const ico_menu_zeroing_Pdif As String = "btn_m_Zerowania_ZeroPdif"
    Public Const ico_menu_zeroing_Pflow As String = "btn_m_Zerowania_ZeroPflow"
    Public Const ico_menu_zeroing_restart As String = "btn_m_Zerowania_Restart"

    ''Main Menu
    'Ustawienia Analizatora
    Public Const ico_menu_analyzer_settings_temp_measurments As String = "btn_m_glowne_PomiaryTemp"
    ''' <summary>
    ''' This holds the same string as ico_menu_pump_max, "btn_m_glowne_pump_1".
    ''' </summary>
    Public Const ico_menu_analyzer_settings_pump As String = "btn_m_glowne_pump_1"
    Public Const ico_menu_analyzer_settings_light_up As String = "btn_m_glowne_Podswietl"
    Public Const ico_menu_analyzer_settings_operator As String = "btn_m_glowne_Operator"
    Public Const ico_menu_analyzer_settings_service_settings As String = "btn_m_glowne_NastawySerwisowe"

    'Pomiary  modes buttons 
    Public Const ico_menu_work_modes_XL As String = "btn_XL"
    Public Const ico_menu_work_modes_continous As String = "btn_praca_ciagla"
    Public Const ico_menu_work_modes_3XL As String = "btn_rowne_tlo_3xl"
    Public Const ico_menu_work_modes_nPoint As String = "btn_nPoint"
    Public Const ico_menu_work_modes_cycles As String = "btn_pomiar_cykliczny"
    Public Const ico_menu_work_modes_TimeTable As String = "btn_pomiar_Terminarz"

    'nazwy obrazków butonów w menu Bazy Danych
    Public Const ico_menu_DB_fuels As String = "btn_m_BazaDanych_Paliwa"
    Public Const ico_menu_DB_saved_files As String = "btn_m_BazaDanych_zapisanePliki"

    ''' <summary>
    ''' Holds the same strings as ico_menu_clients and ico_menu_operators further down.
    ''' </summary>
    Public Const ico_menu_DB_clients As String = "btn_m_Klienci"
    Public Const ico_menu_DB_operators As String = "btn_m_Operatorzy"

    Public Const ico_menu_DB_factory_objects As String = "btn_m_glowne_ObiektyPrzemys"

    Public Const ico_menu_DB_factory_object As String = "btn_m_glowne_ObiektyPrzemys1"
    Public Const ico_menu_DB_company As String = "btn_m_firma_baza"

    Public Const ico_menu_mesurments_parameters_Patm_unit As String = "btn_down_Jedn_Downtm"
    Public Const ico_menu_mesurments_parameters_Pdiff_unit As String = "btn_down_Jedn_rozn"
    Public Const ico_menu_mesurments_parameters_Temp_unit As String = "btn_down_Jedn_Temp"
    Public Const ico_menu_mesurments_parameters_NOinNOx As String = "btn_down_NOwNOx"
    Public Const ico_menu_mesurments_parameters_O2ref As String = "btn_down_O2ref"
    Public Const ico_menu_mesurments_parameters_fuel_select As String = "btn_down_WyborPaliwa"
    Public Const ico_menu_mesurments_parameters_Tavr As String = "btn_t_usred"
    'Zaworki.
    Public Const ico_menu_valve As String = "btn_m_glowne_valve"
    'Ikonka "Klienci.
    Public Const ico_menu_clients As String = "btn_m_Klienci"
    Public Const ico_menu_operators As String = "btn_m_Operatorzy"
    'Strzałka do Prawej.
    Public Const ico_menu_right As String = "ico_46x46_right_plaski"
    Public Const ico_menu_edit As String = "btn_Edit"
    Public Const ico_menu_OK As String = "btn_OK"
    Public Const ico_menu_X As String = "btn_46x46_X"

    Public Const ico_menu_language As String = "btn_jezyk"
    Public Const ico_menu_status As String = "btn_Status"
    Public Const ico_menu_empty As String = "btn_pusty"

    Public Const ico_menu_main_factory_objects As String = "btn_m_glowne_ObiektyPrzemys"

    Public Const ico_menu_fuel As String = "btn_paliwo"
    'Podglad okna.
    Public Const ico_menu_preview1 As String = "ico_46x46_prewiew1"

    'Set view on and off in form of files
    Public Const frmImageSelect_view_on As String = "frm_ImageSelect_view_on"
    Public Const frmImageSelect_view_off As String = "frm_ImageSelect_view_off"

    'Add button
    Public Const ico_menu_language_add As String = "rowne-tlo-jezyk-add"

    Public Const ico_menu_greyed_right As String = "ico_46x46_m_right_OFF"

    Public Const ico_menu_selected_user As String = "btn_userWybrany"

    Public Const ico_menu_in_progress As String = "btn_tryb_pracy_w_toku"
    Public Const ico_menu_in_progress_off As String = "btn_tryb_pracy_w_toku_Off"

    Public Const ico_menu_recycle As String = "btn_46x46_kosz6"
    Public Const ico_menu_recycle_off As String = "btn_46x46_Kosz_Disabled"

    Public Const ico_exit As String = "btn_46x46_left_x2"

    Public Const ico_menu_user As String = "ico_46x46_user"
    ''' <summary>
    ''' The light images rise from Light1 to Light3 as the level goes from min to max.
    ''' </summary>
    Public Const ico_menu_BackLight_min As String = "btn_46x46_Light1"
    Public Const ico_menu_BackLight_norm As String = "btn_46x46_Light2"
    Public Const ico_menu_BackLight_max As String = "btn_46x46_Light3"

    'Zamek do wpisania Hasla.
    Public Const ico_menu_right_password As String = "ico_password1"

    ''' <summary>
    ''' The pump image numbers run opposite to the level: min uses pump_3, norm pump_2 and max
    ''' pump_1.
    ''' </summary>
    Public Const ico_menu_pump_min As String = "btn_m_glowne_pump_3"
    'Dublikaty dla desktopa. Tak aby nie sprawdzac co rano co wybrano (buttony powinny juz miec wstrawionego "selected") i zastapic button przycisniety, jesli przycisniety.
    Public Const ico_menu_pump_norm As String = "btn_m_glowne_pump_2"
    Public Const ico_menu_pump_max As String = "btn_m_glowne_pump_1"
    Public Const ico_menu_pump_off As String = "btn_m_glowne_pump_off"

    'Zdjecie do ikonki firmy.
    Public Const ico_menu_company As String = "btn_m_firma"

    Public Const ico_menu_view_session As String = "btn_view"
    Public Const ico_menu_CSV As String = "ico_46x46_CSVSave"

    ''' <summary>
    ''' Variants used for records that cannot be edited, one for each kind of record.
    ''' </summary>
    Public Const ico_menu_fuel_no_edit As String = "btn_paliwo_UpotEdit"
    Public Const ico_menu_file_no_edit As String = "ico_plik_Zakaz"
    Public Const ico_menu_factory_objects_no_edit As String = "btn_m_glowne_ObiektyPrzemys_Zakaz"
    Public Const ico_menu_operator_no_edit As String = "btn_m_Operatorzy_Zakaz"
    Public Const ico_menu_client_no_edit As String = "btn_m_Klient_Zakaz"
    Public Const ico_menu_company_no_edit As String = "btn_m_firma_zakaz"

    'Zdjecie do ADD 
    Public Const ico_menu_add_DB_factory_objects As String = "btn_m_glowne_ObiektyPrzemys_ADD"
    ''' <summary>
    ''' The "add" variants for the same kinds of database records as the images above.
    ''' </summary>
    Public Const ico_menu_add_DB_fuels As String = "btn_m_BazaDanych_Paliwa_Add"
    Public Const ico_menu_add_DB_clients As String = "btn_m_Klienci_Add"
    Public Const ico_menu_add_DB_operators As String = "btn_m_Operatorzy_Add"
    Public Const ico_menu_add_DB_company As String = "btn_m_firma_baza_add"

#Region "Obrazki na belce stausowej z placówek"

    'Status Bar
    Public Const ico_status_start As String = "btn_start"   'ICON size : 95x45
    ''' <summary>
    ''' Same strings as the ico_belka_wide_ constants.
    ''' </summary>
    Public Const ico_status_finish As String = "btn_95x45_Finish"
    Public Const ico_status_break_off As String = "btn_Break_Off"
    Public Const ico_status_break As String = "btn_Break_On"
    Public Const ico_status_continue As String = "btn_95x45_continue"
    'belka górna ikonki
    Public Const ico_status_3XL As String = "ico_statusBar_3XL"
    Public Const ico_status_XL As String = "ico_statusBar_XL"
    Public Const ico_status_nPoint As String = "ico_statusBar_pusty" '"ico_status_nPoint" - nie ma w biblictece obrazów

    Public Const ico_status_quick_menu As String = "ico_nakladkaQuickMenu"
    Public Const ico_status_rec As String = "ico_statusBar_REC_On"   'ICON size : 50x50

    Public Const ico_status_rec_off As String = "ico_statusBar_REC_Off"

    'Belka górna
    Public Const ico_belka_gorna As String = "bg_statusBar"

    ''' <summary>
    ''' Status bar icons for the work modes, alongside ico_status_3XL, ico_status_XL and
    ''' ico_status_nPoint above.
    ''' </summary>
    Public Const ico_status_continous As String = "ico_statusBar_ciagle"
    Public Const ico_status_empty As String = "ico_statusBar_pusta"
    Public Const ico_status_cyclic As String = "ico_statusBar_cyklicz"
    Public Const ico_status_timetable As String = "ico_statusBar_terminarz"

#End Region 'Obrazki na belce stausowej z placówek'

    'Kalibracja ekranu dotykowego.
    Public Const ico_menu_service_Touch2 As String = "btn_m_glowne_KalibEkranu2"

    Public Const ico_menu_service_kalib_Pdif As String = "btn_46x46_KalibrPdif"
    Public Const ico_menu_service_switch_off As String = "btn_Switchoff"
    Public Const ico_menu_service_kalib_IR As String = "btn_46x46_KalibIR"
    Public Const ico_menu_service_kalib_Elchem As String = "btn_46x46_KalibElch"

    Public Const ico_menu_service_kalib_flow As String = "btn_46x46_KalibrPflow"

    Public Const ico_menu_service_ONLY As String = "btn_Password"
    Public Const ico_menu_service_need_dryer As String = "ico_statusBar_pusty"

    Public Const ico_menu_service_zeroing_gap As String = "ico_46x46_czasMiedzyZerowaniami"
    Public Const ico_menu_service_DEMO As String = "ico_46x46_Demo"
    Public Const ico_menu_service_save_sens_set As String = "btn_SaveSensSet"
    Public Const ico_menu_service_zeroing_time As String = "btn_czas_zerowania"

    'For Calibration
    Public Const ico_menu_service_CO As String = "btn_46x46_KalibCO"
    Public Const ico_menu_service_CO2 As String = "btn_46x46_KalibCO2"
    Public Const ico_menu_service_H2S As String = "btn_46x46_KalibH2S"
    Public Const ico_menu_service_NO As String = "btn_46x46_KalibNO"
    Public Const ico_menu_service_NO2 As String = "btn_46x46_KalibNO2"
    Public Const ico_menu_service_SO2 As String = "btn_46x46_KalibSO2"
    Public Const ico_menu_service_CH4 As String = "btn_46x46_KalibCH4"
    Public Const ico_menu_service_N2O As String = "btn_46x46_KalibN2O"
    Public Const ico_menu_service_NH3 As String = "btn_46x46_KalibNH3"

    'Temp.
    Public Const ico_menu_tgas_sens As String = "btn_46x46_czujnik_temp_gazu"
    Public Const ico_menu_tamb_sens As String = "btn_46x46_czujnik_temp_otoczenia"

    'Tewmo.
    Public Const ico_menu_dryer_probe As String = "btn_46x46_Termopary"
    ''' <summary>
    ''' The analyser and dryer images share the same strings: both probes use btn_46x46_Termopary,
    ''' and both ambient sensors use btn_46x46_Termistora.
    ''' </summary>
    Public Const ico_menu_analyser_probe As String = "btn_46x46_Termopary"
    Public Const ico_menu_tamb_analyser As String = "btn_46x46_Termistora"
    Public Const ico_menu_tamb_dryer As String = "btn_46x46_Termistora"

#Region "Nowy form dialog message box - Dzialajacy "
    Public Const Ico_DispConfigInfo As String = "field_490x55"
#End Region

#Region "pliki i ich powiazane obrazy"
    ''' <summary>
    ''' Menu images for image, printout and template files; the Add variants follow below.
    ''' </summary>
    Public Const ico_menu_image_files As String = "btn_m_glowne_plikiObrazka"
    Public Const ico_menu_print_files As String = "btn_m_glowne_plikiWydruku"
    Public Const ico_menu_template_fles As String = "btn_m_glowne_plikiSzablonu"

    Public Const ico_menu_all_files As String = "btn_m_glowne_plikiWszystkieZarejestrow"

    Public Const ico_menu_template_fles_add As String = "btn_m_glowne_plikiSzablonuAdd"
    Public Const ico_menu_image_files_add As String = "btn_m_glowne_plikiObrazkaAdd"

#End Region

    Public Const ico_menu_ArchiveDB_files As String = "btn_m_glowne_plikiArchiwumDB"

#End Region 'Obrazy do Menu'

#Region "Grafiki z pliku DeviceTypes.vb"

#Region "Dolna belka navigacji"

    'przyciski i ikonki na dolnej belce nawigacji
    Public Const ico_menu_print_file As String = "btn_m_glowne_WydrukPlikuWydruku"
    ''' <summary>
    ''' Bottom bar images for the print options and for deleting a printout file.
    ''' </summary>
    Public Const ico_menu_print_snapshop As String = "btn_m_glowne_WydrukZrzutuEkranu"
    Public Const ico_menu_print_results As String = "btn_m_glowne_WydrukWynikow"
    Public Const ico_menu_print_any As String = "btn_m_glowne_Wydruki"
    Public Const ico_menu_print_delete_file As String = "btn_m_glowne_WydrukiKasuj"

#End Region

#End Region

    ''' <summary>
    ''' Images for data recovery, database restore, backup, deletion, automatic backup, analog
    ''' outputs and firmware recovery.
    ''' </summary>
    Public Const ico_menu_restore As String = "btn_46x46_Odzyskiwanie_danych"
    Public Const ico_menu_restore_DataBase As String = "btn_46x46_Odzyskiwanie_bazy_danych"
    Public Const ico_menu_backup_DataBase As String = "btn_46x46_Backup_bazy_danych"
    Public Const ico_menu_delete_DataBase As String = "btn_46x46_Usuń_Downktualna_baze_danych"
    Public Const ico_menu_automiatic_backup_DataBase As String = "btn_46x46_Auto_BAckup_bazy_danych"
    Public Const ico_menu_anaouts As String = "btn_46x46_Wyjścia_Downnalogowe"
    Public Const ico_menu_restore_firmware As String = "btn_46x46_Odzyskiwanie_firmware"

    ''' <summary>
    ''' Explicit values 0 to 3.
    ''' </summary>
    Public Enum ANAOUTS_BEHAVIOUR As Byte
        Goto_Min = &H0
        Goto_Max = &H1
        Keep_Last = &H2
        Continue_Mesaure = &H3
    End Enum

    ''' <summary>
    ''' Explicit values 0 to 3, with FAULT as the last.
    ''' </summary>
    Public Enum ANAOUTS_VALUE_UNIT As Byte
        Promile = &H0
        uA_mV = &H1
        digs = &H2
        FAULT = &H3
    End Enum

End Module
