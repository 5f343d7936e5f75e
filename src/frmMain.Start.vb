Imports System.Threading

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The job loop's thread (TimTick); a background thread, as the graph threads are.
    ''' </summary>
    Private thTimTick As Thread

    ''' <summary>
    ''' The start of the program, in the order its parts need each other: the disk, texts and
    ''' database first, then the global tables, the splash, the serial line, the status and
    ''' navigation bars, the measuring blocks (the result displays show their blocks), the result
    ''' displays, the menus, the message window and the job loop. Load and GotFocus finish it once
    ''' the form is shown.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        MainForm = Me
        StartBase()

        Modules = New ModulInfo(11) {}
        OtherErrors = New Boolean(Constans.TotalErrors) {}
        AllErrors = New Colors_Scheme(AllErr.Others) {}
        pMeasureBlocks = New measurementBlock(119) {}
        ' An hour of values at one per 2 s, as far back as the graphs' navigator goes.
        pBuffers = New clsBuffers(1800, pMeasureBlocks)
        mainCPUSettings = New Byte(19) {}
        mainCPUSettingsOrder = New Byte(19) {}
        arrCRCToUpdate = New FlashExclude(11) {}
        cOccupiedPorts = New Collection
        arrButtonNaviVisible = New Integer(9) {}
        Sensors = New ArrayList
        displaysScr1 = New clsResDisplay(7) {}
        displaysScr2 = New clsResDisplay(11) {}
        numKeybord = New frmKeybordNum
        ' No operator yet: GotFocus asks for one. The first zeroing takes the best method.
        ActiveUserID = -1
        bolFirstZeroing = True
        WriteToWorkLog = True

        Dim thSplash As New Thread(AddressOf showSplash)
        thSplash.Start()

        pCom = New clsCom
        Clock = New cClock
        StatusBar = New clsStatusBar
        NaviBar = New mNavigationBar(58)
        Controls.Add(StatusBar)
        Controls.Add(NaviBar)
        setDemoMode()
        initDisplays()

        PhotonMenu = New mMenuStructure
        MainMenu = New mMenu
        QuickMenu = New mFastNavigation
        LoadOperator(ActiveUserID)
        OperatorSelect = New frmOperatorSelect
        ' The network: the service server (TCP 50505), MODBUS-TCP and the UDP discovery.
        Serwerek = New MyTcpListener
        Serwerek.makeThreade(Nothing)
        Serwerek.startThreade()
        SerwMODBUS = New MODBUSTcpListener
        SerwMODBUS.makeThreade(Nothing)
        SerwMODBUS.startThreade()
        SerwerUDP = New clsUDPserver
        SerwerUDP.makeThreade(Nothing)
        SerwerUDP.startThreade()
        ' The Win32 device-change events the message window tells apart.
        MsgWin = New WinMessage With {.DBT_DEVICEARRIVAL = New IntPtr(&H8000), .DBT_DEVICEREMOVECOMPLETE = New IntPtr(&H8004)}
        ' A USB stick already in; later ones come with the message window's device messages.
        checkUSBDevice(Nothing)
        CheckFirmwareVersion()

        ' arrTW(n) is the job of cycle n; cycle 0 never comes.
        arrTW = New WaitCallback() {Nothing, AddressOf TimCycle_01, AddressOf TimCycle_02, AddressOf TimCycle_03, AddressOf TimCycle_04, _
            AddressOf TimCycle_05, AddressOf TimCycle_06, AddressOf TimCycle_07, AddressOf TimCycle_08, AddressOf TimCycle_09, _
            AddressOf TimCycle_10, AddressOf TimCycle_11, AddressOf TimCycle_12, AddressOf TimCycle_13, AddressOf TimCycle_14, _
            AddressOf TimCycle_15, AddressOf TimCycle_16}
        thTimTick = New Thread(AddressOf TimTick)
        thTimTick.IsBackground = True
        thTimTick.Start()

        KeyPreview = True
        AddHandler Load, AddressOf frmMain_Load
        ' The panel raised GotFocus when the form came to the front; here that is Activated, which
        ' only a window manager brings, and Shown for the first time.
        AddHandler Activated, AddressOf MainForm_GotFocus
        AddHandler Shown, AddressOf MainForm_GotFocus
        AddHandler KeyDown, AddressOf frmMain_KeyDown
        AddHandler StatusBar.Click, AddressOf StatusBarClick
        AddHandler Clock.MouseDown, AddressOf StatusClock_MouseDown
        AddHandler Clock.MouseUp, AddressOf StatusClock_MouseUp
        ' The main navigation bar: buttons 0..4 are the left button's faces, then save (recording),
        ' help, snapshot and the result screens up and down.
        For i As Integer = 0 To 4
            AddHandler NaviBar.BtnTable(i).Click, AddressOf ServeLeftButton
        Next
        AddHandler NaviBar.BtnTable(5).Click, AddressOf ToggleRecording
        AddHandler NaviBar.BtnTable(6).Click, AddressOf HelpClick
        AddHandler NaviBar.BtnTable(7).Click, AddressOf SnapShotClick
        AddHandler NaviBar.BtnTable(8).Click, AddressOf switchResultsUp
        AddHandler NaviBar.BtnTable(9).Click, AddressOf switchResultsDown
    End Sub

    ''' <summary>
    ''' The first steps of the start, which need no form: the device disk and skin, fonts, texts,
    ''' the database with its default records, and the settings.
    ''' </summary>
    Friend Shared Sub StartBase()
        clsResources.InitFolders()
        mStructureDataCheck()
        clsResources.Init()
        clsLang.FontCreate()
        arrLang = New Hashtable
        clsLang.Language_LoadActive()
        clsDataBase.InitBase()
        clsDataBase.CheckDefaultRecords()
        LoadSettings()
    End Sub

    ''' <summary>
    ''' Jobs 1 and 9: the clock's blink and the status bar, on the form's thread (none once the
    ''' shutdown has closed the form; a job queued before it may still come).
    ''' </summary>
    Private Sub refreshClock(ByVal state As Object)
        If Not MainForm.IsHandleCreated Then Exit Sub
        MainForm.Invoke(New Dlg_NoArgs(Sub()
                                           Clock.RefreshTime()
                                           StatusBar.RefreshStatusBar()
                                       End Sub))
    End Sub

    ''' <summary>
    ''' Jobs 6 and 14: one step of the work mode's phases, on the form's thread (none once it is closed).
    ''' </summary>
    Private Sub refreshMeasurements(ByVal state As Object)
        If Not MainForm.IsHandleCreated Then Exit Sub
        MainForm.Invoke(New Dlg_NoArgs(AddressOf DoMeasurments))
    End Sub

End Class
