''' <summary>
''' Touch-screen menu form that turns the level loaded in the shared GlobalVariables.PhotonMenu into
''' a column of mMenuBar controls and an mNavigationBar, and routes each bar's Click or MouseUp to
''' the handler for that option. PhotonMenu holds the navigation state (LevelNumber, LevelOptions,
''' Position, LevelStart and the option lists). Each level change here calls PhotonMenu first and
''' then CreateBars and ShowBars, which rebuild the controls and show one page of them. On the
''' editable levels 1, 9 and 10, pending values live in the bars' ValueData. ShowHideSaveButton
''' marks changed bars red and shows the save button, and the values reach the database only on save
''' or when a leave prompt is answered Yes. Other handlers open modal dialogs, ask yes/no questions
''' before zeroing or restarting, or copy data to a USB drive on worker threads.
''' </summary>
Public Class mMenu
    ''' <summary>
    ''' ShowCompanyForm reads the "C_ID" item of this collection after the firm dialog closes and,
    ''' when the collection is not Nothing, makes that company the home company.
    ''' </summary>
    Public DataCollection As Collection
    ''' <summary>
    ''' One bar per option of the current level, indexed by option position; CreateBars disposes and
    ''' refills it on every level change, so a reference kept across a rebuild points at a disposed
    ''' control.
    ''' </summary>
    Private BarsTable() As mMenuBar
    ''' <summary>
    ''' Module slot handed from RestoreSensorsMemory to RestoreSensorsMemory_th, because the worker
    ''' thread is started without an argument.
    ''' </summary>
    Private int_Slot As Integer
    ''' <summary>
    ''' Replaced on every CreateBars through CreateNavigationBar; ShowBars uses its last two buttons
    ''' as page up and page down.
    ''' </summary>
    Public NavigationBar As mNavigationBar = Nothing
    ''' <summary>
    ''' Index of the bar whose additional controls are open; DeselectLastBar closes that bar when
    ''' another is clicked, and CreateBars resets it to 0 so it always points into the new array.
    ''' </summary>
    Public LastClickedBar As Integer
    ''' <summary>
    ''' LoadLevel copies the code, ValueData and ValueText of the bar that opened a level into these
    ''' public fields before the bars are rebuilt, so they stay readable after that bar is disposed.
    ''' </summary>
    Public LastClickedBarCode As Integer
    Public LastClickedBarValueData As Integer
    Public LastClickedBarValueText As String
    ''' <summary>
    ''' Filled by Odp with the answer to the pressure-difference zeroing question.
    ''' </summary>
    Public AnswP As Constans.Answer
    ''' <summary>
    ''' True while CopyCurrentDB_th runs; CopyCurrentDataBase polls it in a message-pumping loop and
    ''' CopyCurrentDB_th clears it in its Finally block.
    ''' </summary>
    Private bolCopying As Boolean
    ''' <summary>
    ''' Result of the last database copy, set only after File.Copy returns without an exception.
    ''' </summary>
    Private bolSuccess As Boolean

#Region " CONSTRUCTORS/DESTRUCTORS "
    ''' <summary>
    ''' The shared menu state is reset here, before any bars exist, so the first CreateBars called
    ''' from OnLoad builds from that reset state.
    ''' </summary>
    Public Sub New()
        '
        ' This call is required by the Windows Form Designer.
        '
        InitializeComponent()
        '
        GlobalVariables.PhotonMenu.ResetMenu()
        LastClickedBar = 0
    End Sub
#End Region

#Region " ON FORM ACTIVE, ON LOAD FUNCTIONS "
    ''' <summary>
    ''' Hide clears or replaces the status bar text, so the level name is written back each time the
    ''' form is activated again.
    ''' </summary>
    Protected Overloads Overrides Sub OnActivated(ByVal e As System.EventArgs)
        GlobalVariables.StatusBar.Text = GlobalVariables.PhotonMenu.LevelName
        MyBase.OnActivated(e)
    End Sub

    ''' <summary>
    ''' Bars are created and paged before the base OnLoad raises Load, so Load handlers already see
    ''' a complete BarsTable and navigation bar.
    ''' </summary>
    Protected Overloads Overrides Sub OnLoad(ByVal e As System.EventArgs)
        Call CreateBars()
        Call ShowBars()
        MyBase.OnLoad(e)
    End Sub

#End Region

#Region " BARS, NAVIGATION BAR CREATING AND SHOWING "
    ''' <summary>
    ''' Rebuilds every control for the current PhotonMenu level in four steps: it disposes the old
    ''' bars, creates one hidden bar per option, wires each bar to its handler by LevelNumber, and
    ''' then builds the navigation bar and attaches help on MouseDown. Handlers attached to MouseUp
    ''' open the bar's additional controls through ShowAddControls. Handlers attached to Click act
    ''' at once or move to another level. Which bars are visible is left to ShowBars.
    ''' </summary>
    Public Sub CreateBars()
        '=======================================================================
        Dim i As Integer
        Dim iLevelNumber As Integer
        '=======================================================================
        '
        Me.SuspendLayout()
        '    
        LastClickedBar = 0
        '
        If GlobalVariables.PhotonMenu.PrevLevelOptions > 0 Then 'Jezeli przed chwila obowiazywal jakis innny level
            For i = 0 To Me.BarsTable.Length - 1
                ' Each old bar is taken off the form and disposed before the array is dropped, so
                ' bars of the previous level cannot stay on screen with their old handlers.
                Me.Controls.Remove(Me.BarsTable(i))
                If Not Me.BarsTable(i) Is Nothing Then
                    Me.BarsTable(i).Dispose()
                    Me.BarsTable(i) = Nothing
                End If
            Next
        End If
        Me.BarsTable = Nothing
        ' The array is sized to LevelOptions. A level with 0 options gives ReDim of -1, which is
        ' an empty array, so none of the loops below run.
        ReDim Me.BarsTable(GlobalVariables.PhotonMenu.LevelOptions - 1)
        '
        For iLevelNumber = 0 To GlobalVariables.PhotonMenu.LevelOptions - 1
            ' The constructor gets the option's code from OptionsNumbers. That code, not the
            ' index, is what ShowNaviHelp uses to pick a help text.
            Me.BarsTable(iLevelNumber) = New mMenuBar(GlobalVariables.PhotonMenu.OptionsNumbers(iLevelNumber))
            ' This Top is only provisional, because ShowBars sets it again relative to Position.
            ' For example, index 9 starts at 486 pixels here.
            Me.BarsTable(iLevelNumber).Top = iLevelNumber * 54
            ' Number is the bar's index within this level. DeselectLastBar and LoadLevel use it,
            ' and handlers shared by several bars use it to tell them apart (ChangeLeakageTimes
            ' tests Number 2). CByte limits it to 0..255.
            Me.BarsTable(iLevelNumber).Number = CByte(iLevelNumber)
            Me.BarsTable(iLevelNumber).Text = GlobalVariables.PhotonMenu.OptionsNames(iLevelNumber)
            Me.BarsTable(iLevelNumber).Visible = False 'ukrycie
            Me.Controls.Add(Me.BarsTable(iLevelNumber))
        Next
        '
        '
        Select Case GlobalVariables.PhotonMenu.LevelNumber
            Case 0 '"MENU.PHOTON"
                ' On the root level, bar 0 closes the menu instead of moving to another level.
                AddHandler Me.BarsTable(0).Click, AddressOf Me.CloseMenu
                AddHandler Me.BarsTable(1).Click, AddressOf Me.NextLevel
                AddHandler Me.BarsTable(2).Click, AddressOf Me.NextLevel
                AddHandler Me.BarsTable(3).Click, AddressOf Me.NextLevel
                AddHandler Me.BarsTable(4).Click, AddressOf Me.ShowDryerForm 'dosuszarka
                AddHandler Me.BarsTable(5).Click, AddressOf Me.NextLevel
                AddHandler Me.BarsTable(6).Click, AddressOf Me.NextLevel
                AddHandler Me.BarsTable(7).Click, AddressOf Me.NextLevel
                ' Sessions go through NextLevelSessions, which stays on this level when the
                ' session table is empty.
                AddHandler Me.BarsTable(8).Click, AddressOf Me.NextLevelSessions
                AddHandler Me.BarsTable(9).Click, AddressOf Me.NextLevel
                AddHandler Me.BarsTable(10).Click, AddressOf Me.ShowAnaOutsFormI 'wyjscia analogowe
                AddHandler Me.BarsTable(11).Click, AddressOf Me.ShowAnaOutsFormU 'wyjscia analogowe
                AddHandler Me.BarsTable(12).Click, AddressOf Me.ShowAnaInList 'wejscia analogowe
                AddHandler Me.BarsTable(13).Click, AddressOf Me.ShowDigitIO 'wejscia i wyjscia cyfrowe
                AddHandler Me.BarsTable(14).Click, AddressOf Me.NextLevel
                AddHandler Me.BarsTable(15).Click, AddressOf Me.NextLevel
            Case 1 '"SETTINGS"
                AddHandler Me.BarsTable(0).Click, AddressOf Me.NextLevelWithSave
                ' Settings bars 1 to 6 react on MouseUp and open their own extra controls instead
                ' of navigating. SaveSettings later reads their ValueData: bar 1 as the averaging
                ' time and bars 2 to 6 as the operator's display settings.
                AddHandler Me.BarsTable(1).MouseUp, AddressOf Me.ShowAddControls
                AddHandler Me.BarsTable(2).MouseUp, AddressOf Me.ShowAddControls
                AddHandler Me.BarsTable(3).MouseUp, AddressOf Me.ShowAddControls
                AddHandler Me.BarsTable(4).MouseUp, AddressOf Me.ShowAddControls
                AddHandler Me.BarsTable(5).MouseUp, AddressOf Me.ShowAddControls
                AddHandler Me.BarsTable(6).MouseUp, AddressOf Me.ShowAddControls
                ' Bar 7 leads to the gas list through NextLevelGasList, which does nothing when no
                ' sensors are counted.
                AddHandler Me.BarsTable(7).Click, AddressOf Me.NextLevelGasList
            Case 2 '"ZEROING"
                ' The zeroing level: each bar either asks for confirmation and zeroes, shows a
                ' message, or restarts the measurement cycle.
                AddHandler Me.BarsTable(0).Click, AddressOf Me.ZeroGasSensors
                AddHandler Me.BarsTable(1).Click, AddressOf Me.ZeroGasSensorsNoPurge
                AddHandler Me.BarsTable(2).Click, AddressOf Me.ZeroPdiffSensor
                AddHandler Me.BarsTable(3).Click, AddressOf Me.ShowTempForm
                AddHandler Me.BarsTable(4).Click, AddressOf Me.RestartCycle
            Case 3 '"DEVICE SETTINGS"
                AddHandler Me.BarsTable(0).Click, AddressOf Me.ShowStatus
                AddHandler Me.BarsTable(1).Click, AddressOf Me.NextLevelSensorTemp
                ' Bars 2 and 3 of device settings edit values in place on MouseUp; the other bars
                ' open a dialog or go one level deeper.
                AddHandler Me.BarsTable(2).MouseUp, AddressOf Me.ShowAddControls
                AddHandler Me.BarsTable(3).MouseUp, AddressOf Me.ShowAddControls
                AddHandler Me.BarsTable(4).Click, AddressOf Me.NextLevelLangs
                AddHandler Me.BarsTable(5).Click, AddressOf Me.ShowClockForm
                AddHandler Me.BarsTable(6).Click, AddressOf Me.ShowNetworkForm
            Case 4 '"CALIBRATION"
                AddHandler Me.BarsTable(0).Click, AddressOf Me.NextLevel
                AddHandler Me.BarsTable(1).Click, AddressOf Me.NextLevel
                AddHandler Me.BarsTable(2).Click, AddressOf Me.NextLevel
                AddHandler Me.BarsTable(3).Click, AddressOf Me.NextLevel
                AddHandler Me.BarsTable(4).Click, AddressOf Me.NextLevel
                AddHandler Me.BarsTable(5).Click, AddressOf Me.NextLevel
            Case 5 '"SERVICE"
                AddHandler Me.BarsTable(0).MouseUp, AddressOf Me.ShowAddControls
                AddHandler Me.BarsTable(1).MouseUp, AddressOf Me.ShowAddControls
                AddHandler Me.BarsTable(2).MouseUp, AddressOf Me.ShowAddControls
                AddHandler Me.BarsTable(3).MouseUp, AddressOf Me.ShowAddControls
                AddHandler Me.BarsTable(4).MouseUp, AddressOf Me.ShowAddControls
                AddHandler Me.BarsTable(5).MouseUp, AddressOf Me.ShowAddControls
            Case 6 '"MAINTENANCE"
                ' Maintenance mixes immediate actions (touch calibration, O2 zeroing, lambda
                ' formula toggle) with deeper levels; bar 7 leads to advanced settings only after
                ' the password check in NextLevelWithPassword.
                AddHandler Me.BarsTable(0).Click, AddressOf Me.TouchScreenCalibration
                AddHandler Me.BarsTable(1).Click, AddressOf Me.ShowPdif
                AddHandler Me.BarsTable(2).Click, AddressOf Me.NextLevel
                AddHandler Me.BarsTable(3).Click, AddressOf Me.NextLevel
                AddHandler Me.BarsTable(4).Click, AddressOf Me.O2Zeroing
                AddHandler Me.BarsTable(5).MouseUp, AddressOf Me.ShowAddControls
                AddHandler Me.BarsTable(6).Click, AddressOf Me.ChangeLambdaEquation
                AddHandler Me.BarsTable(7).Click, AddressOf Me.NextLevelWithPassword
            Case 7 '"ELCHEM CALIBRATION"
                ' All six bars share ShowElchemCalib, which tells them apart only by their
                ' ValueData and passes it as the block number.
                AddHandler Me.BarsTable(0).Click, AddressOf Me.ShowElchemCalib
                AddHandler Me.BarsTable(1).Click, AddressOf Me.ShowElchemCalib
                AddHandler Me.BarsTable(2).Click, AddressOf Me.ShowElchemCalib
                AddHandler Me.BarsTable(3).Click, AddressOf Me.ShowElchemCalib
                AddHandler Me.BarsTable(4).Click, AddressOf Me.ShowElchemCalib
                AddHandler Me.BarsTable(5).Click, AddressOf Me.ShowElchemCalib
            Case 8 '"IR CALIBRATION"
                ' All ten bars share ShowIRCalib, which passes each bar's ValueData to
                ' frmCalibrationIR.
                AddHandler Me.BarsTable(0).Click, AddressOf Me.ShowIRCalib
                AddHandler Me.BarsTable(1).Click, AddressOf Me.ShowIRCalib
                AddHandler Me.BarsTable(2).Click, AddressOf Me.ShowIRCalib
                AddHandler Me.BarsTable(3).Click, AddressOf Me.ShowIRCalib
                AddHandler Me.BarsTable(4).Click, AddressOf Me.ShowIRCalib
                AddHandler Me.BarsTable(5).Click, AddressOf Me.ShowIRCalib
                AddHandler Me.BarsTable(6).Click, AddressOf Me.ShowIRCalib
                AddHandler Me.BarsTable(7).Click, AddressOf Me.ShowIRCalib
                AddHandler Me.BarsTable(8).Click, AddressOf Me.ShowIRCalib
                AddHandler Me.BarsTable(9).Click, AddressOf Me.ShowIRCalib
            Case 9 '"ADVANCED SETTINGS"
                ' Pairs of bars share one editor and are told apart by Number: 2 and 3 are the
                ' leakage delay and duration, 5 and 6 the two cooler descriptions, and 7 and 8 the
                ' hose and SO2 hose temperatures.
                AddHandler Me.BarsTable(0).Click, AddressOf Me.ChangeZeroingTime
                AddHandler Me.BarsTable(1).Click, AddressOf Me.ChangeZero2Zero
                AddHandler Me.BarsTable(2).Click, AddressOf Me.ChangeLeakageTimes
                AddHandler Me.BarsTable(3).Click, AddressOf Me.ChangeLeakageTimes
                AddHandler Me.BarsTable(4).Click, AddressOf Me.ChangeLeakagePressDrop
                AddHandler Me.BarsTable(5).Click, AddressOf Me.ChangeCooler1MaxTemp
                AddHandler Me.BarsTable(6).Click, AddressOf Me.ChangeCooler1MaxTemp
                AddHandler Me.BarsTable(7).Click, AddressOf Me.ChangeHoseMinTemp
                AddHandler Me.BarsTable(8).Click, AddressOf Me.ChangeHoseMinTemp
                AddHandler Me.BarsTable(9).MouseUp, AddressOf Me.ShowAddControls
                ' Bars 10 to 20 get click handlers only with level 2 rights and without level 1
                ' rights. Otherwise they only have the MouseDown help. ShowHideSaveButton and
                ' SaveServiceSettings test bolLevel2Pswd alone before they read these bars.
                If ((bolLevel1Pswd = False) And (bolLevel2Pswd = True)) Then 'Poziom 3 lub 4 (users)
                    AddHandler Me.BarsTable(10).Click, AddressOf ChangeDryerMode 'ogrzewanie dosuszarki (tymczasowo)
                    AddHandler Me.BarsTable(11).Click, AddressOf ChangeBeforeMeasurementTime 'ogrzewanie z zerowaniem 
                    AddHandler Me.BarsTable(12).Click, AddressOf Me.OnOffRS232Transparent
                    AddHandler Me.BarsTable(13).Click, AddressOf Me.ChangeOffMode
                    AddHandler Me.BarsTable(14).Click, AddressOf Me.ChangeDemoMode
                    AddHandler Me.BarsTable(15).Click, AddressOf Me.ChangePitotCorr
                    AddHandler Me.BarsTable(16).Click, AddressOf Me.FlowCalibration
                    AddHandler Me.BarsTable(17).Click, AddressOf Me.SaveSensorsMemory
                    AddHandler Me.BarsTable(18).Click, AddressOf Me.ChangeWarmingRegulation
                    AddHandler Me.BarsTable(19).Click, AddressOf Me.ChangeDeltaWarmingFactor
                    AddHandler Me.BarsTable(20).Click, AddressOf Me.ChangeOffOnGapTime
                End If
            Case 10 '"TEMP SENSORS SETTINGS"
                ' Bars 0 to 3 cycle through sensor and probe types in place; SaveTempSensorsTypes
                ' writes them in this same order.
                AddHandler Me.BarsTable(0).Click, AddressOf Me.ChangeMainTgasSens
                AddHandler Me.BarsTable(1).Click, AddressOf Me.ChangeAnalyserProbeType
                AddHandler Me.BarsTable(2).Click, AddressOf Me.ChangeDryerProbeType
                AddHandler Me.BarsTable(3).Click, AddressOf Me.ChangeMainTambSens
                ' Bars 4 and 5 only clear their selection and refresh all bars, so the values
                ' shown stay current.
                AddHandler Me.BarsTable(4).Click, AddressOf Me.DummySub
                AddHandler Me.BarsTable(5).Click, AddressOf Me.DummySub
            Case 11 '"EXPORT DOCUMENTS"
                ' Bar 1 of export documents opens the same print-screen list as bar 3 of the USB
                ' copy level.
                AddHandler Me.BarsTable(0).Click, AddressOf Me.PrintFromFile
                AddHandler Me.BarsTable(1).Click, AddressOf Me.NextLevelPrintScrFiles
                AddHandler Me.BarsTable(2).Click, AddressOf Me.PrintResults
                '
            Case 12 '"COPY DOC.FILES TO USB"
                AddHandler Me.BarsTable(0).Click, AddressOf Me.NextLevelImageFiles
                AddHandler Me.BarsTable(1).Click, AddressOf Me.NextLevelPrintoutFiles
                AddHandler Me.BarsTable(2).Click, AddressOf Me.NextLevelTemplateFiles
                AddHandler Me.BarsTable(3).Click, AddressOf Me.NextLevelPrintScrFiles
                AddHandler Me.BarsTable(4).Click, AddressOf Me.NextLevelArchiveDBFiles
                '
            Case 13 '"OPERATOR/COMPANY/OBJECT SELECT"
                ' Selecting an operator, company or object takes effect at once through its own
                ' dialog; bar 2 edits in place.
                AddHandler Me.BarsTable(0).Click, AddressOf Me.SelectOperatorClick
                AddHandler Me.BarsTable(1).Click, AddressOf Me.ShowCompanyForm
                AddHandler Me.BarsTable(2).MouseUp, AddressOf Me.ShowAddControls
                AddHandler Me.BarsTable(3).Click, AddressOf Me.ShowObjectForm
                '
            Case 14 '"DATA RECOVERY"
                ' Recovery bars open frmRestore for firmware or database backups, make a backup,
                ' or copy the live database to USB.
                AddHandler Me.BarsTable(0).Click, AddressOf Me.FirmwareRecovery
                AddHandler Me.BarsTable(1).Click, AddressOf Me.DataBaseRecovery
                AddHandler Me.BarsTable(2).Click, AddressOf Me.BackupDataBase
                AddHandler Me.BarsTable(3).MouseUp, AddressOf Me.ShowAddControls
                AddHandler Me.BarsTable(4).Click, AddressOf Me.CopyCurrentDataBase
                '
            Case 29 '"ACTIVE FUEL PARAMETERS EDITOR"
                ' Every bar of this level is a fuel row whose ValueData is the F_ID from
                ' ActiveFuelsTable at the same index; unlike level 15 there is no trailing "add"
                ' bar.
                For iLevelNumber = 0 To GlobalVariables.PhotonMenu.LevelOptions - 1
                    AddHandler Me.BarsTable(iLevelNumber).MouseUp, AddressOf Me.ShowAddControls
                    Me.BarsTable(iLevelNumber).ValueData = GlobalVariables.PhotonMenu.ActiveFuelsTable(iLevelNumber).Item("F_ID")
                Next
                '
            Case 15 '"FUELS EDITOR"
                ' All bars but the last are fuel rows. The last one is the "add" entry, with
                ' ValueData 0 and a Click to ShowFuelEditor. With LevelOptions 5, rows 0 to 3 come
                ' from ActiveFuelsTable(0 to 3) and bar 4 adds, so the table needs at least
                ' LevelOptions − 1 rows.
                For iLevelNumber = 0 To GlobalVariables.PhotonMenu.LevelOptions - 2
                    AddHandler Me.BarsTable(iLevelNumber).MouseUp, AddressOf Me.ShowAddControls
                    Me.BarsTable(iLevelNumber).ValueData = GlobalVariables.PhotonMenu.ActiveFuelsTable(iLevelNumber).Item("F_ID")
                Next
                Me.BarsTable(GlobalVariables.PhotonMenu.LevelOptions - 1).ValueData = 0
                AddHandler Me.BarsTable(GlobalVariables.PhotonMenu.LevelOptions - 1).Click, AddressOf Me.ShowFuelEditor
                '
            Case 17 '"CUSTOMERS EDITOR"
                ' Same layout as the fuels editor: rows carry the P_ID from ClientsList and the
                ' last bar, with ValueData 0, adds a customer.
                For iLevelNumber = 0 To GlobalVariables.PhotonMenu.LevelOptions - 2
                    AddHandler Me.BarsTable(iLevelNumber).MouseUp, AddressOf Me.ShowAddControls
                    Me.BarsTable(iLevelNumber).ValueData = GlobalVariables.PhotonMenu.ClientsList(iLevelNumber).Item("P_ID")
                Next
                Me.BarsTable(GlobalVariables.PhotonMenu.LevelOptions - 1).ValueData = 0
                AddHandler Me.BarsTable(GlobalVariables.PhotonMenu.LevelOptions - 1).Click, AddressOf Me.AddNewCustomer
                '
            Case 16 '"USERS EDITOR"
                ' Rows carry the P_ID from UsersList; the last bar, with ValueData 0, adds a user,
                ' after which AddNewUser rebuilds this level.
                For iLevelNumber = 0 To GlobalVariables.PhotonMenu.LevelOptions - 2
                    AddHandler Me.BarsTable(iLevelNumber).MouseUp, AddressOf Me.ShowAddControls
                    Me.BarsTable(iLevelNumber).ValueData = GlobalVariables.PhotonMenu.UsersList(iLevelNumber).Item("P_ID")
                Next
                Me.BarsTable(GlobalVariables.PhotonMenu.LevelOptions - 1).ValueData = 0
                AddHandler Me.BarsTable(GlobalVariables.PhotonMenu.LevelOptions - 1).Click, AddressOf Me.AddNewUser
                '
            Case 18 '"OBJECTS EDITOR"
                ' Rows carry the O_ID from ObjectsList; the last bar adds an object.
                For iLevelNumber = 0 To GlobalVariables.PhotonMenu.LevelOptions - 2
                    AddHandler Me.BarsTable(iLevelNumber).MouseUp, AddressOf Me.ShowAddControls
                    Me.BarsTable(iLevelNumber).ValueData = GlobalVariables.PhotonMenu.ObjectsList(iLevelNumber).Item("O_ID")
                Next
                Me.BarsTable(GlobalVariables.PhotonMenu.LevelOptions - 1).ValueData = 0
                AddHandler Me.BarsTable(GlobalVariables.PhotonMenu.LevelOptions - 1).Click, AddressOf Me.AddNewObject
                '
            Case 19 '"FIRMS EDITOR"
                ' Rows carry the C_ID from CompanyList; the last bar adds a firm.
                For iLevelNumber = 0 To GlobalVariables.PhotonMenu.LevelOptions - 2
                    AddHandler Me.BarsTable(iLevelNumber).MouseUp, AddressOf Me.ShowAddControls
                    Me.BarsTable(iLevelNumber).ValueData = GlobalVariables.PhotonMenu.CompanyList(iLevelNumber).Item("C_ID")
                Next
                Me.BarsTable(GlobalVariables.PhotonMenu.LevelOptions - 1).ValueData = 0
                AddHandler Me.BarsTable(GlobalVariables.PhotonMenu.LevelOptions - 1).Click, AddressOf Me.AddNewFirm
                '
            Case 21 '"IMAGE NAME LIST"
                ' Image rows carry the I_ID; the last bar adds an image file. Its ValueData is not
                ' set here, unlike the editors above.
                For iLevelNumber = 0 To GlobalVariables.PhotonMenu.LevelOptions - 2
                    AddHandler Me.BarsTable(iLevelNumber).MouseUp, AddressOf Me.ShowAddControls
                    Me.BarsTable(iLevelNumber).ValueData = GlobalVariables.PhotonMenu.ImageFilesList(iLevelNumber).Item("I_ID")
                Next
                AddHandler Me.BarsTable(GlobalVariables.PhotonMenu.LevelOptions - 1).Click, AddressOf Me.AddNewImageFile
                '
            Case 22 '"PRINTOUT FILES LIST"
                ' Printout files have no add bar, so every bar, the last included, is a row with
                ' an I_ID.
                For iLevelNumber = 0 To GlobalVariables.PhotonMenu.LevelOptions - 1
                    AddHandler Me.BarsTable(iLevelNumber).MouseUp, AddressOf Me.ShowAddControls
                    Me.BarsTable(iLevelNumber).ValueData = GlobalVariables.PhotonMenu.PrintoutFilesList(iLevelNumber).Item("I_ID")
                Next
                '
            Case 23 '"TEMPLATE FILES LIST"
                For iLevelNumber = 0 To GlobalVariables.PhotonMenu.LevelOptions - 2
                    AddHandler Me.BarsTable(iLevelNumber).MouseUp, AddressOf Me.ShowAddControls
                    Me.BarsTable(iLevelNumber).ValueData = GlobalVariables.PhotonMenu.TemplateFilesList(iLevelNumber).Item("I_ID")
                Next
                AddHandler Me.BarsTable(GlobalVariables.PhotonMenu.LevelOptions - 1).Click, AddressOf Me.AddNewTemplateFile
                '
            Case 24 '"P-PROTOCOL FILES LIST"
                ' Print-screen files, like printouts, are rows only, each with its I_ID.
                For iLevelNumber = 0 To GlobalVariables.PhotonMenu.LevelOptions - 1
                    AddHandler Me.BarsTable(iLevelNumber).MouseUp, AddressOf Me.ShowAddControls
                    Me.BarsTable(iLevelNumber).ValueData = GlobalVariables.PhotonMenu.PrintScrFilesList(iLevelNumber).Item("I_ID")
                Next
                '
            Case 20 '"SESSIONS LIST"
                ' Every bar is a session row with its S_ID; NextLevelSessions only enters this
                ' level when the session table has rows.
                For iLevelNumber = 0 To GlobalVariables.PhotonMenu.LevelOptions - 1
                    AddHandler Me.BarsTable(iLevelNumber).MouseUp, AddressOf Me.ShowAddControls
                    Me.BarsTable(iLevelNumber).ValueData = GlobalVariables.PhotonMenu.SessionsList(iLevelNumber).Item("S_ID")
                Next
                '
            Case 25 '"GAS LIST"
                For iLevelNumber = 0 To GlobalVariables.PhotonMenu.LevelOptions - 1
                    AddHandler Me.BarsTable(iLevelNumber).MouseUp, AddressOf Me.ShowAddControls
                    ' The gas list takes ValueData from the block number of the sensor at the same
                    ' index in GlobalVariables.Sensors. A block number of 1 is stored as 98, so no
                    ' gas row carries ValueData 1.
                    Me.BarsTable(iLevelNumber).ValueData = CType(GlobalVariables.Sensors(iLevelNumber), Sensor).BlockNo
                    If Me.BarsTable(iLevelNumber).ValueData = 1 Then Me.BarsTable(iLevelNumber).ValueData = 98
                Next
                '
            Case 26 '"LANGUAGE LIST"
                For iLevelNumber = 0 To GlobalVariables.PhotonMenu.LevelOptions - 2
                    AddHandler Me.BarsTable(iLevelNumber).MouseUp, AddressOf Me.ShowAddControls
                    ' Language rows carry the language marker in ValueText rather than a number in
                    ' ValueData; the last bar adds a language file.
                    Me.BarsTable(iLevelNumber).ValueText = clsLang.arrLangAvailable(iLevelNumber).marker
                Next
                AddHandler Me.BarsTable(GlobalVariables.PhotonMenu.LevelOptions - 1).Click, AddressOf Me.AddNewLang
                '
            Case 28 '"DATABASE FILES LIST"
                ' Database backup rows carry the I_ID of each archive entry and have no add bar.
                For iLevelNumber = 0 To GlobalVariables.PhotonMenu.LevelOptions - 1
                    AddHandler Me.BarsTable(iLevelNumber).MouseUp, AddressOf Me.ShowAddControls
                    Me.BarsTable(iLevelNumber).ValueData = GlobalVariables.PhotonMenu.ArchiveDBFilesList(iLevelNumber).Item("I_ID")
                Next
        End Select
        '
        GlobalVariables.StatusBar.Text = GlobalVariables.PhotonMenu.LevelName
        ' The navigation bar is built after the bars, so it is added to Controls last and can be
        ' brought in front of them.
        Call CreateNavigationBar()
        '
        'Navi Help
        For iLevelNumber = 0 To GlobalVariables.PhotonMenu.LevelOptions - 1
            AddHandler Me.BarsTable(iLevelNumber).MouseDown, AddressOf Me.ShowNaviHelp
        Next
        Me.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Hides every bar, then shows a page of at most 7 bars starting at Position, stacked 54 pixels
    ''' apart from the top. It then enables page up and down from Position. With 12 options and
    ''' Position 3, bars 3 to 9 appear at Top 0 to 324, page up is on (3 &gt; 0) and page down is on
    ''' (3 + 7 = 10 &lt; 12).
    ''' </summary>
    Public Sub ShowBars()
        Dim BarNumber As Integer
        Me.SuspendLayout()
        For BarNumber = 0 To GlobalVariables.PhotonMenu.LevelOptions - 1
            If Me.BarsTable(BarNumber).Visible = True Then
                Me.BarsTable(BarNumber).Visible = False 'ukrycie
            End If
        Next

        If GlobalVariables.PhotonMenu.LevelOptions >= 7 Then
            ' With 7 or more options, Position + 6 must be a valid index. For 12 options, Position
            ' can range from 0 to 5.
            For BarNumber = GlobalVariables.PhotonMenu.Position To GlobalVariables.PhotonMenu.Position + 7 - 1
                Me.BarsTable(BarNumber).Visible = True
                Me.BarsTable(BarNumber).Top = (BarNumber - GlobalVariables.PhotonMenu.Position) * 54
                Me.BarsTable(BarNumber).BarRefresh()
            Next
        Else
            ' With fewer than 7 options, the loop covers LevelOptions bars from Position, so it
            ' needs Position to be 0 to stay inside the array.
            For BarNumber = GlobalVariables.PhotonMenu.Position To GlobalVariables.PhotonMenu.Position + GlobalVariables.PhotonMenu.LevelOptions - 1
                Me.BarsTable(BarNumber).Visible = True
                Me.BarsTable(BarNumber).Top = (BarNumber - GlobalVariables.PhotonMenu.Position) * 54
                Me.BarsTable(BarNumber).BarRefresh()
            Next
        End If

        ' The last two navigation buttons act as page up and page down; with 7 buttons they are
        ' BtnTable(5) and BtnTable(6), which CreateNavigationBar wires to PageUp and PageDown.
        ' Exactly 7 options fit one page, so both stay disabled.
        If GlobalVariables.PhotonMenu.LevelOptions <= 7 Then
            Me.NavigationBar.BtnTable(Me.NavigationBar.ControlsCount - 2).Enabled = False
            Me.NavigationBar.BtnTable(Me.NavigationBar.ControlsCount - 1).Enabled = False
        Else
            Me.NavigationBar.BtnTable(Me.NavigationBar.ControlsCount - 2).Enabled = True
            Me.NavigationBar.BtnTable(Me.NavigationBar.ControlsCount - 1).Enabled = True
            ' Page up is on only when the page does not start at the first option.
            If GlobalVariables.PhotonMenu.Position > 0 Then
                Me.NavigationBar.BtnTable(Me.NavigationBar.ControlsCount - 2).Enabled = True
            Else
                Me.NavigationBar.BtnTable(Me.NavigationBar.ControlsCount - 2).Enabled = False
            End If
            ' Page down goes off once the page reaches the last option. For example, with 12
            ' options and Position 5, 5 + 7 = 12 is not below 12, so there is nothing further
            ' down.
            If Not GlobalVariables.PhotonMenu.Position + 7 < GlobalVariables.PhotonMenu.LevelOptions Then
                Me.NavigationBar.BtnTable(Me.NavigationBar.ControlsCount - 1).Enabled = False
            Else
                Me.NavigationBar.BtnTable(Me.NavigationBar.ControlsCount - 1).Enabled = True
            End If
        End If
        Me.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Builds the bottom bar of the current level as mNavigationBar lays it out for that level
    ''' number: back to the root (on the root: out of the menu), one level back, save (levels 1, 9
    ''' and 10, whose back buttons ask about unsaved values), help, snapshot and page up/down.
    ''' </summary>
    Private Sub CreateNavigationBar()
        ' The previous navigation bar is removed and disposed first, because its buttons still
        ' hold handlers for the old level.
        If Not Me.NavigationBar Is Nothing Then
            Me.Controls.Remove(Me.NavigationBar)
            Me.NavigationBar.Dispose()
        End If
        Me.NavigationBar = New mNavigationBar(GlobalVariables.PhotonMenu.LevelNumber)
        With Me.NavigationBar
            Select Case GlobalVariables.PhotonMenu.LevelNumber
                ' On the root, button 0 closes the menu and button 1 gets no handler.
                Case 0
                    AddHandler .BtnTable(0).Click, AddressOf Me.CloseMenu
                ' On the editable levels, both back buttons go through the WithSave variants.
                ' These ask AskBeforeChangeLevel whenever the save button (BtnTable(2)) is
                ' enabled.
                Case 1, 9, 10
                    AddHandler .BtnTable(0).Click, AddressOf Me.MainMenuWithSave
                    AddHandler .BtnTable(1).Click, AddressOf Me.PreviousLevelWithSave
                Case Else
                    AddHandler .BtnTable(0).Click, AddressOf Me.MainMenu
                    AddHandler .BtnTable(1).Click, AddressOf Me.PreviousLevel
            End Select
            ' Only levels 1, 9 and 10 wire the save button; ShowHideSaveButton shows or hides it
            ' there as bars are edited.
            Select Case GlobalVariables.PhotonMenu.LevelNumber
                Case 1
                    AddHandler .BtnTable(2).Click, AddressOf Me.SaveSettingsToDataBase
                Case 9
                    AddHandler .BtnTable(2).Click, AddressOf Me.SaveServiceSettingsToDB
                Case 10
                    AddHandler .BtnTable(2).Click, AddressOf Me.SaveTempSensorsToDB
            End Select
            AddHandler .BtnTable(3).Click, AddressOf ShowScreenHelp
            AddHandler .BtnTable(4).Click, AddressOf Me.SnapShotClick
            ' Page buttons call PhotonMenu directly, without a CreateBars or ShowBars call here.
            AddHandler .BtnTable(5).Click, AddressOf GlobalVariables.PhotonMenu.PageUp
            AddHandler .BtnTable(6).Click, AddressOf GlobalVariables.PhotonMenu.PageDown
        End With
        Me.Controls.Add(Me.NavigationBar)
        Me.NavigationBar.BringToFront()
    End Sub

#End Region

#Region " HIDE, SHOW "
    ''' <summary>
    ''' Shadows Form.Hide, so only calls through an mMenu reference come here; a call through a Form
    ''' reference skips these status bar updates. bolMenuVisible turns False, which makes MainMenu
    ''' ignore clicks while the menu is hidden.
    ''' </summary>
    Public Shadows Sub Hide()
        GlobalVariables.bolMenuVisible = False
        GlobalVariables.StatusBar.ShowQuickMenuIco()
        ' In Emergency mode the status bar keeps a fixed emergency text after the menu closes; in
        ' every other mode it is cleared.
        If GlobalVariables.WorkMode = Constans.Work_Mode.Emergency Then
            GlobalVariables.StatusBar.Text = "      " & GlobalVariables.arrLang("mMenuStr_142")
        Else
            GlobalVariables.StatusBar.Text = ""
        End If
        MyBase.Hide()
    End Sub

    ''' <summary>
    ''' Shadows Form.Show. It sets bolMenuVisible and swaps the quick-menu icon off, then refreshes
    ''' the bars after showing, so values changed while hidden are drawn current.
    ''' </summary>
    Public Shadows Sub Show()
        GlobalVariables.bolMenuVisible = True
        GlobalVariables.StatusBar.Text = "Menu"
        GlobalVariables.StatusBar.HideQuickMenuIco()
        MyBase.Show()
        ' Shown again, the form keeps its place under the main screen unless raised after showing.
        Me.BringToFront()
        Call BarsRefresh()
    End Sub

#End Region

#Region " EVENT HANDLERS "
    Private Sub MainMenu(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' A stale click arriving after Hide is ignored instead of rebuilding the root behind a
        ' hidden form.
        If GlobalVariables.bolMenuVisible = False Then Exit Sub
        Call SetMenuOnPosition(0)
    End Sub

#End Region

#Region " Change menu levels handlers "
    ''' <summary>
    ''' A negative iLevelNumber reloads the whole menu. Any other value rebuilds only that level,
    ''' and bolForceRebuilt is passed through. ShowProgress, ProgressTitle and ProgressInfo go to
    ''' PhotonMenu for its progress display. The page then moves to the level's start and the bars
    ''' are rebuilt. Callers such as NextLevelGasList pass a level number and a title and text for
    ''' the progress window.
    ''' </summary>
    Public Sub ReloadMenu(ByVal iLevelNumber As Integer, ByVal bolForceRebuilt As Boolean, Optional ByVal ProgressTitle As String = "", Optional ByVal ProgressInfo As String = "", Optional ByVal ShowProgress As Boolean = True)
        If iLevelNumber < 0 Then
            GlobalVariables.PhotonMenu.LoadMenu(ShowProgress, ProgressTitle, ProgressInfo)
        Else
            GlobalVariables.PhotonMenu.RebuiltMenuLevel(iLevelNumber, bolForceRebuilt, ShowProgress, ProgressTitle, ProgressInfo)
        End If
        ' A level that came back with no options is not shown. The menu steps back one sublevel
        ' instead, so CreateBars never builds an empty level.
        If GlobalVariables.PhotonMenu.LevelOptions = 0 Then
            GlobalVariables.PhotonMenu.PreviousSubLevel()
        End If
        GlobalVariables.PhotonMenu.ChangePosition(GlobalVariables.PhotonMenu.LevelStart)
        Call CreateBars()
        Call ShowBars()
    End Sub
    '
    '
    Public Sub SetMenuOnPosition(ByVal BarNumber_ As Integer)
        ' Every caller in this class passes 0 (MainMenu, MainMenuWithSave, CloseMenuWithSave,
        ' ResetAndCloseMenu), so this always returns to the root. MenuRefresh then rewrites names
        ' and the level name.
        GlobalVariables.PhotonMenu.ChangePosition(BarNumber_)
        Call CreateBars()
        Call ShowBars()
        Call MenuRefresh()
    End Sub

#End Region

#Region " Requested operations "
    ''' <summary>
    ''' Bars are refreshed only while level 2 or 5 is on screen; on other levels this call changes
    ''' nothing.
    ''' </summary>
    Public Sub RefreshZeroing()
        Select Case GlobalVariables.PhotonMenu.LevelNumber
            Case 2, 5
                Call BarsRefresh()
        End Select
    End Sub
    ''' <summary>
    ''' Acts only in Continous mode; the other modes are listed with empty branches, so the click
    ''' does nothing there. The question shows ZeroingTime in minutes, for example 300 s gives 5.
    ''' </summary>
    Public Sub ZeroGasSensors(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim cRet As Constans.Answer
        Select Case GlobalVariables.WorkMode
            Case Constans.Work_Mode.Continous
                cRet = QuestionBoxYN(GlobalVariables.arrLang("mDecision_023"), GlobalVariables.arrLang("mDecision_042") & vbCrLf & GlobalVariables.arrLang("mDecision_043") & (GlobalVariables.ZeroingTime / 60).ToString & NazwaJednostki(Constans.UnitSS.min)) 'Do you really want purging, zeroing and autocalibration?
                If cRet = Constans.Answer.YES Then
                    Call BeepLong()
                    ' Zeroing is started on the main form and the menu then closes, returning to
                    ' the root.
                    My.Forms.frmMain.DoZeroing()
                    Call CloseMenu(sender, e)
                End If
            Case Constans.Work_Mode.Cyclic
            Case Constans.Work_Mode.DelayedCyclic
            Case Constans.Work_Mode.nPoint
            Case Constans.Work_Mode.TimeTable
            Case Constans.Work_Mode.XL
        End Select
    End Sub
    ''' <summary>
    ''' On Yes the menu closes whatever ZerujO2 returns. The beep and the CRC update request, with
    ''' the O2_ZEROING exclusion, happen only when ZerujO2 returns True.
    ''' </summary>
    Public Sub O2Zeroing(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If QuestionBoxYN(GlobalVariables.arrLang("mDecision_117"), GlobalVariables.arrLang("mDecision_116")) = Constans.Answer.YES Then
            If GlobalVariables.pCom.ZerujO2 = True Then
                Call BeepLong()
                Call RequestUpdateCRC(adrSMulti, Constans.FlashExclude.O2_ZEROING)
            End If
            Call CloseMenu(sender, e)
        End If
    End Sub
    ''' <summary>
    ''' Same as ZeroGasSensors but starts zeroing without purging; only Continous mode acts.
    ''' </summary>
    Public Sub ZeroGasSensorsNoPurge(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim cRet As Constans.Answer
        Select Case GlobalVariables.WorkMode
            Case Constans.Work_Mode.Continous
                cRet = QuestionBoxYN(GlobalVariables.arrLang("mDecision_023"), GlobalVariables.arrLang("mDecision_024")) 'Do you really want zeroing and autocalibration without purging?
                If cRet = Constans.Answer.YES Then
                    Call BeepLong()
                    My.Forms.frmMain.DoZeroingNoPurging()
                    Call CloseMenu(sender, e)
                End If
            Case Constans.Work_Mode.Cyclic
            Case Constans.Work_Mode.DelayedCyclic
            Case Constans.Work_Mode.nPoint
            Case Constans.Work_Mode.TimeTable
            Case Constans.Work_Mode.XL
        End Select
    End Sub
    ''' <summary>
    ''' Asks the same question as ZeroPdiffSensor and leaves the answer in the public AnswP instead
    ''' of returning it.
    ''' </summary>
    Private Sub Odp()
        AnswP = QuestionBoxYN(GlobalVariables.arrLang("mDecision_025"), GlobalVariables.arrLang("mDecision_026")) 'Do you really want zeroing pressure difference sensor?
    End Sub

    Public Sub ZeroPdiffSensor(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim cRet As Constans.Answer = Constans.Answer.NO
        ' Ask for decision
        cRet = QuestionBoxYN(GlobalVariables.arrLang("mDecision_025"), GlobalVariables.arrLang("mDecision_026")) 'Do you really want zeroing pressure difference sensor?
        If cRet = Constans.Answer.YES Then
            ' Is PVN ?
            If GlobalVariables.IsPVHModul Then
                ' With the PVH module, ZeroPVHPdiff runs whatever the work mode.
                Call ZeroPVHPdiff()
            Else
                ' Without the PVH module, the zeroing command is sent only in the phases listed
                ' per work mode. In any other phase nothing is sent, there is no beep, and the
                ' menu stays open.
                Select Case GlobalVariables.WorkMode
                    Case Constans.Work_Mode.Continous
                        ' In Continous mode, zeroing is allowed only during the measurement phase.
                        If GlobalVariables.ContinousPhase = Constans.Continous.Measurements Then
                            GlobalVariables.pCom.makeZeroing(clsCom.ZeroingCodes.Pdif, True, Nothing)
                            Call BeepLong()
                            Call CloseMenu(sender, e)
                        End If

                    Case Constans.Work_Mode.Cyclic
                        If GlobalVariables.CyclicPhase = Constans.Cyclic.Measurements Then
                            GlobalVariables.pCom.makeZeroing(clsCom.ZeroingCodes.Pdif, True, Nothing)
                            Call BeepLong()
                            Call CloseMenu(sender, e)
                        End If
                    Case Constans.Work_Mode.DelayedCyclic
                        If GlobalVariables.DelayedCyclicPhase = Constans.DelayedCyclic.Measurements Then
                            GlobalVariables.pCom.makeZeroing(clsCom.ZeroingCodes.Pdif, True, Nothing)
                            Call BeepLong()
                            Call CloseMenu(sender, e)
                        End If
                    Case Constans.Work_Mode.XL
                        ' XL mode allows the command both while waiting for start and during
                        ' zeroing.
                        If GlobalVariables.XLPhase = Constans.XLMeasurement.WaitForStart Then
                            GlobalVariables.pCom.makeZeroing(clsCom.ZeroingCodes.Pdif, True, Nothing)
                            Call BeepLong()
                            Call CloseMenu(sender, e)
                        ElseIf GlobalVariables.XLPhase = Constans.XLMeasurement.Zeroing Then
                            GlobalVariables.pCom.makeZeroing(clsCom.ZeroingCodes.Pdif, True, Nothing)
                            Call BeepLong()
                            Call CloseMenu(sender, e)
                        End If
                    Case Constans.Work_Mode._3XL
                        ' 3XL mode allows it while defining and during zeroing.
                        If GlobalVariables._3XLPhase = Constans._3XLMeasurement.Defining Then
                            GlobalVariables.pCom.makeZeroing(clsCom.ZeroingCodes.Pdif, True, Nothing)
                            Call BeepLong()
                            Call CloseMenu(sender, e)
                        ElseIf GlobalVariables._3XLPhase = Constans._3XLMeasurement.Zeroing Then
                            GlobalVariables.pCom.makeZeroing(clsCom.ZeroingCodes.Pdif, True, Nothing)
                            Call BeepLong()
                            Call CloseMenu(sender, e)
                        End If
                    Case Constans.Work_Mode.nPoint
                        ' nPoint mode allows it in both waiting-for-start phases and during
                        ' zeroing.
                        If GlobalVariables.nPointPhase = Constans.nPoint.DefiningSettings_WaitForStart Or GlobalVariables.nPointPhase = Constans.nPoint.WaitForStart Then
                            GlobalVariables.pCom.makeZeroing(clsCom.ZeroingCodes.Pdif, True, Nothing)
                            Call BeepLong()
                            Call CloseMenu(sender, e)
                        ElseIf GlobalVariables.nPointPhase = Constans.nPoint.Zeroing Then
                            GlobalVariables.pCom.makeZeroing(clsCom.ZeroingCodes.Pdif, True, Nothing)
                            Call BeepLong()
                            Call CloseMenu(sender, e)
                        End If
                        '
                End Select
            End If
            'Update CRC (Tylko jesli jest modul podlaczony)
            Call RequestUpdateCRCAfterPdiffZeroing()
        End If
    End Sub
    ''' <summary>
    ''' Click adapter so the same restart logic can also be called without event arguments.
    ''' </summary>
    Public Sub RestartCycle(ByVal sender As Object, ByVal e As System.EventArgs)
        RestartMeasurementCycle()
    End Sub

    ''' <summary>
    ''' Only Continous, DelayedCyclic and Cyclic react; other modes return without asking. Every
    ''' branch asks first and ends with ResetAndCloseMenu on Yes.
    ''' </summary>
    Public Sub RestartMeasurementCycle()
        Dim Question As String
        Select Case GlobalVariables.WorkMode
            Case Constans.Work_Mode.Continous
                ' The question text depends on whether session_1ID is nonzero.
                If GlobalVariables.session_1ID <> 0 Then
                    Question = GlobalVariables.arrLang("mDecision_070") 'Do you want restart measurement?
                Else
                    Question = GlobalVariables.arrLang("mDecision_075")
                End If
                If QuestionBoxYN(GlobalVariables.arrLang("mMenuStr_033"), Question) = Constans.Answer.YES Then
                    ' StopRecording's result goes straight into StoreSessionToDB, so recording
                    ' stops before the session is stored. The buffers are reset only after that.
                    Call My.Forms.frmMain.StoreSessionToDB(My.Forms.frmMain.StopRecording())
                    Call GlobalVariables.pBuffers.resetBuffers()
                    Call ResetAndCloseMenu()
                End If
            Case Constans.Work_Mode.DelayedCyclic
                If QuestionBoxYN(GlobalVariables.arrLang("mMenuStr_033"), GlobalVariables.arrLang("mDecision_071")) = Constans.Answer.YES Then 'Questions :Do you want restart cycle according actual settings?
                    ' The delayed cyclic phases are recalculated from the current settings before
                    ' the menu closes.
                    Call My.Forms.frmMain.CalculateDelayedCyclicPhases()
                    Call ResetAndCloseMenu()
                End If
            Case Constans.Work_Mode.Cyclic
                If QuestionBoxYN(GlobalVariables.arrLang("mMenuStr_033"), GlobalVariables.arrLang("mDecision_071")) = Constans.Answer.YES Then 'Questions :Do you want restart cycle according actual settings?
                    Call My.Forms.frmMain.CalculateCyclicPhases()
                    Call ResetAndCloseMenu()
                End If
                '
        End Select
    End Sub

#End Region

#Region " Navigation help "
    Public Sub ShowNaviHelp(ByVal sender As System.Object, ByVal e As MouseEventArgs)
        ' Help is chosen by the bar's Code, not by its position on the page.
        Call SelectNaviText((CType(sender, mMenuBar)).Code)
    End Sub
    ''' <summary>
    ''' Codes 0 to 115 are matched first, so they always use the fixed FindNaviHelp table, even
    ''' inside a list range. Image, template, printout and gas list codes use the key "mNaviHelp_"
    ''' plus the code. Any other code leaves the help text as it was. For example, code 12 gives
    ''' "mNaviHelp_102".
    ''' </summary>
    Public Sub SelectNaviText(ByVal BarCode As Integer)
        With GlobalVariables.PhotonMenu
            Select Case BarCode
                Case 0 To 115
                    NavigationBar.Text = FindNaviHelp(BarCode)
                Case .FuelListStart To .FuelListStart + .FuelListLength - 1
                    '
                Case .FuelDBListStart To .FuelDBListStart + .FuelListLength - 1 - 1
                    '
                Case .FuelDBListStart + .FuelDBListStart - 1
                    '
                Case .ObjectsLevelStart To .ObjectsLevelStart + .ObjectsLevelLength - 1 - 1
                    '
                Case .ObjectsLevelStart + .ObjectsLevelLength - 1
                    '
                Case .ClientsLevelStart To .ClientsLevelStart + .ObjectsLevelLength - 1 - 1
                    '
                Case .ClientsLevelStart + .ObjectsLevelLength - 1
                    '
                Case .ImageFilesLevelStart To .ImageFilesLevelStart + .ImageFilesLevelLength - 1 - 1
                    ' The image range stops one short of its length, so the last bar of that
                    ' level, the "add" bar, keeps the previous help text.
                    NavigationBar.Text = GlobalVariables.arrLang("mNaviHelp_" & BarCode.ToString)
                Case .TemplateFilesLevelStart To .TemplateFilesLevelStart + .TemplateFilesLevelLength - 1 - 1
                    NavigationBar.Text = GlobalVariables.arrLang("mNaviHelp_" & BarCode.ToString)
                Case .PrintoutFilesLevelStart To .PrintoutFilesLevelStart + .PrintoutFilesLevelLength - 1
                    NavigationBar.Text = GlobalVariables.arrLang("mNaviHelp_" & BarCode.ToString)
                Case .PrintScrFilesLevelStart To .PrintScrFilesLevelStart + .PrintScrFilesLevelLength - 1
                    '
                Case .GasListLevelStart To .GasListLevelStart + .GasListLevelLength - 1
                    NavigationBar.Text = GlobalVariables.arrLang("mNaviHelp_" & BarCode.ToString)
                Case Else
            End Select
        End With
    End Sub
    ''' <summary>
    ''' Codes and keys are not numbered alike. From code 14 the key numbers run behind the codes (14
    ''' gives 012, 36 gives 033). Codes 13, 35, 63, 65, 67, 74 to 76, 89 to 92 and 106 fall to Case
    ''' Else and return an empty string. Code 61 also returns an empty string, and codes 86 and 87
    ''' share one key.
    ''' </summary>
    Private Function FindNaviHelp(ByVal BarNumber As Integer) As String
        Select Case BarNumber
            Case 0 'Go back
                Return GlobalVariables.arrLang("mNaviHelp_000")
            Case 1 'SETTINGS 
                Return GlobalVariables.arrLang("mNaviHelp_001")
            Case 2 'ZEROING 
                Return GlobalVariables.arrLang("mNaviHelp_002")
            Case 3 'CALIBRATION 
                Return GlobalVariables.arrLang("mNaviHelp_003")
            Case 4 'DEVICE SETTINGS 
                Return GlobalVariables.arrLang("mNaviHelp_004")
            Case 5 'SERVICE
                Return GlobalVariables.arrLang("mNaviHelp_005")
            Case 6 'MAINTENANCE
                Return GlobalVariables.arrLang("mNaviHelp_006")
            Case 7 'USERS 
                Return GlobalVariables.arrLang("mNaviHelp_007")
            Case 8 'SECONDARY SETTINGS 
                Return GlobalVariables.arrLang("mNaviHelp_008")
            Case 9 'DATA RECOVERY 
                Return GlobalVariables.arrLang("mNaviHelp_009")
            Case 10 'F5 - Next value units
                Return GlobalVariables.arrLang("mNaviHelp_010")
            Case 11
                Return GlobalVariables.arrLang("mNaviHelp_011")
            Case 12 'F3 - cange excess air coefficient formula
                Return GlobalVariables.arrLang("mNaviHelp_102")
            Case 14 'Show Pdif
                Return GlobalVariables.arrLang("mNaviHelp_012")
            Case 15 'Tm regulation
                Return GlobalVariables.arrLang("mNaviHelp_013")
            Case 16 'Heating with zeroing time
                Return GlobalVariables.arrLang("mNaviHelp_014")
            Case 17 'Zero 2 zero time
                Return GlobalVariables.arrLang("mNaviHelp_015")
            Case 18 'Leakage delay time
                Return GlobalVariables.arrLang("mNaviHelp_016")
            Case 19 'Leakage test time
                Return GlobalVariables.arrLang("mNaviHelp_017")
            Case 20 'Leakage test Pdrop
                Return GlobalVariables.arrLang("mNaviHelp_018")
            Case 21 'Cooler 1 max. temp.
                Return GlobalVariables.arrLang("mNaviHelp_019")
            Case 22
                Return GlobalVariables.arrLang("mNaviHelp_020")
            Case 23
                Return GlobalVariables.arrLang("mNaviHelp_021")
            Case 24
                Return GlobalVariables.arrLang("mNaviHelp_022")
            Case 25 'F6 - Save parameters to Data Base
                Return GlobalVariables.arrLang("mNaviHelp_023")
            Case 26
                Return GlobalVariables.arrLang("mNaviHelp_024")
            Case 27 'Off mode
                Return GlobalVariables.arrLang("mNaviHelp_025")
            Case 28 'Heating enable/disable
                Return GlobalVariables.arrLang("mNaviHelp_026")
            Case 29 'Heating after
                Return GlobalVariables.arrLang("mNaviHelp_027")
            Case 30
                Return GlobalVariables.arrLang("mNaviHelp_028")
            Case 31
                Return GlobalVariables.arrLang("mNaviHelp_029")
            Case 32
                Return GlobalVariables.arrLang("mNaviHelp_030")
            Case 33
                Return GlobalVariables.arrLang("mNaviHelp_031")
            Case 34 'O2 zeroing
                Return GlobalVariables.arrLang("mNaviHelp_032")
            Case 36
                Return GlobalVariables.arrLang("mNaviHelp_033")
            Case 37
                Return GlobalVariables.arrLang("mNaviHelp_034")
            Case 38
                Return GlobalVariables.arrLang("mNaviHelp_035")
            Case 39
                Return GlobalVariables.arrLang("mNaviHelp_036")
            Case 40   'Gas list helps
                Return GlobalVariables.arrLang("mNaviHelp_037")
            Case 41   'gas list helps
                Return GlobalVariables.arrLang("mNaviHelp_038")
            Case 42   'gas list helps
                Return GlobalVariables.arrLang("mNaviHelp_039")
            Case 43   'gas list helps
                Return GlobalVariables.arrLang("mNaviHelp_040")
            Case 44
                Return GlobalVariables.arrLang("mNaviHelp_041")
            Case 45
                Return GlobalVariables.arrLang("mNaviHelp_042")
            Case 46
                Return GlobalVariables.arrLang("mNaviHelp_043")
            Case 47
                Return GlobalVariables.arrLang("mNaviHelp_044")
            Case 48  'Operator helps
                Return GlobalVariables.arrLang("mNaviHelp_045") 'F2
            Case 49 'Export documents
                Return GlobalVariables.arrLang("mNaviHelp_046")
            Case 50 'Export documents
                Return GlobalVariables.arrLang("mNaviHelp_047") 'F9
            Case 51 'Export documents
                Return GlobalVariables.arrLang("mNaviHelp_048")
            Case 52 'Export documents
                Return GlobalVariables.arrLang("mNaviHelp_049")
            Case 53 'Export documents
                Return GlobalVariables.arrLang("mNaviHelp_100") 'F5
            Case 54 'Copy Data Base
                Return GlobalVariables.arrLang("mNaviHelp_050")
            Case 55 'Operators list
                Return GlobalVariables.arrLang("mNaviHelp_051")
            Case 56 'Operators list
                Return GlobalVariables.arrLang("mNaviHelp_052")
            Case 57 'Operators list
                Return GlobalVariables.arrLang("mNaviHelp_053")
            Case 58 'Operators list
                Return GlobalVariables.arrLang("mNaviHelp_054")
            Case 59 'Operators list
                Return GlobalVariables.arrLang("mNaviHelp_055")
            Case 60 'Operators list
                Return GlobalVariables.arrLang("mNaviHelp_056")
            Case 61 'Bitmap select
                Return ""
            Case 62  'Bitmap select
                Return GlobalVariables.arrLang("mNaviHelp_057")
            Case 64   'User parameters help
                Return GlobalVariables.arrLang("mNaviHelp_058")
            Case 66   'Firm parameters help
                Return GlobalVariables.arrLang("mNaviHelp_059")
            Case 68 'Print out Files
                Return GlobalVariables.arrLang("mNaviHelp_060")
            Case 69 'Print out Files
                Return GlobalVariables.arrLang("mNaviHelp_061")
            Case 70 'Print out Files
                Return GlobalVariables.arrLang("mNaviHelp_062")
            Case 71 'Print out Files
                Return GlobalVariables.arrLang("mNaviHelp_063")
            Case 88
                Return GlobalVariables.arrLang("mNaviHelp_064")
            Case 85
                Return GlobalVariables.arrLang("mNaviHelp_065")
            Case 82
                Return GlobalVariables.arrLang("mNaviHelp_066")
            Case 73
                Return GlobalVariables.arrLang("mNaviHelp_067")
            Case 86
                Return GlobalVariables.arrLang("mNaviHelp_068")
            Case 87
                Return GlobalVariables.arrLang("mNaviHelp_068")
            Case 72
                Return GlobalVariables.arrLang("mNaviHelp_070")
            Case 83
                Return GlobalVariables.arrLang("mNaviHelp_071")
            Case 84
                Return GlobalVariables.arrLang("mNaviHelp_072")
            Case 93 'selecting template
                Return GlobalVariables.arrLang("mNaviHelp_073")
            Case 94 'add template name
                Return GlobalVariables.arrLang("mNaviHelp_074")
            Case 95 'add template file
                Return GlobalVariables.arrLang("mNaviHelp_075")
            Case 96 'delete template
                Return GlobalVariables.arrLang("mNaviHelp_076")
            Case 97 'select printscreen
                Return GlobalVariables.arrLang("mNaviHelp_077")
            Case 98
                Return GlobalVariables.arrLang("mNaviHelp_078")
            Case 99
                Return GlobalVariables.arrLang("mNaviHelp_079")
            Case 100
                Return GlobalVariables.arrLang("mNaviHelp_080")
            Case 101 'add printscreen
                Return GlobalVariables.arrLang("mNaviHelp_081")
            Case 102 'delete printscreen
                Return GlobalVariables.arrLang("mNaviHelp_082")
            Case 103
                Return GlobalVariables.arrLang("mNaviHelp_083")
            Case 104
                Return GlobalVariables.arrLang("mNaviHelp_084")
            Case 105
                Return GlobalVariables.arrLang("mNaviHelp_085")
            Case 107 'add image file
                Return GlobalVariables.arrLang("mNaviHelp_086")
            Case 108 'delete image file
                Return GlobalVariables.arrLang("mNaviHelp_087")
            Case 109
                Return GlobalVariables.arrLang("mNaviHelp_088")
            Case 110
                Return GlobalVariables.arrLang("mNaviHelp_089")
            Case 111
                Return GlobalVariables.arrLang("mNaviHelp_090")
            Case 112
                Return GlobalVariables.arrLang("mNaviHelp_091")
            Case 113
                Return GlobalVariables.arrLang("mNaviHelp_092")
            Case 114
                Return GlobalVariables.arrLang("mNaviHelp_093")
            Case 115
                Return GlobalVariables.arrLang("mNaviHelp_094")
            Case 81
                Return GlobalVariables.arrLang("mNaviHelp_095")
            Case 77
                Return GlobalVariables.arrLang("mNaviHelp_096")
            Case 78
                Return GlobalVariables.arrLang("mNaviHelp_097")
            Case 79
                Return GlobalVariables.arrLang("mNaviHelp_098")
            Case 80
                Return GlobalVariables.arrLang("mNaviHelp_099")
            Case Else
                Return ""
        End Select
    End Function
#End Region

#Region "Load menu level handlers"
    Public Sub NextLevelGasList(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' With no sensors counted, the click is ignored and the current level stays.
        If GlobalVariables.intSensorsCount = 0 Then Exit Sub
        ' ReloadMenu prepares level 25 with a progress title and text before LoadLevel moves into
        ' it from the clicked bar.
        ReloadMenu(25, False, GlobalVariables.arrLang("mDecision_065"), GlobalVariables.arrLang("mDecision_146")) 'scan for sensors
        LoadLevel(sender)
    End Sub

    Public Sub NextLevelLangs(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The language level is rebuilt from the available language files each time, without
        ' forcing.
        ReloadMenu(26, False, GlobalVariables.arrLang("mDecision_065"), GlobalVariables.arrLang("mDecision_113")) ' Searching for additional language files
        LoadLevel(sender)
    End Sub

    Public Sub NextLevelSessions(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Sessions are counted in the database first; an empty table leaves the menu where it is.
        If clsDataBase.mCount(clsDataBase.TableName.Session, "", Nothing) = 0 Then Exit Sub
        ' Sessions are the only list here rebuilt with bolForceRebuilt True on entry, so new
        ' sessions always appear.
        ReloadMenu(20, True, GlobalVariables.arrLang("mDecision_065"), GlobalVariables.arrLang("mDecision_063")) 'Reading sessions list
        LoadLevel(sender)
    End Sub

    Public Sub NextLevelImageFiles(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ReloadMenu(21, False, GlobalVariables.arrLang("mDecision_065"), GlobalVariables.arrLang("mDecision_078")) 'Searching for images
        LoadLevel(sender)
    End Sub

    Public Sub NextLevelPrintoutFiles(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Printout files are index-file rows with I_TYPE 1; none means no navigation.
        If clsDataBase.mCount(clsDataBase.TableName.IndexFile, "I_TYPE = 1", Nothing) = 0 Then Exit Sub
        ReloadMenu(22, False, GlobalVariables.arrLang("mDecision_065"), GlobalVariables.arrLang("mDecision_078")) 'Searching for printouts
        LoadLevel(sender)
    End Sub

    Public Sub NextLevelPrintScrFiles(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Print-screen files are index-file rows with I_TYPE 2.
        If clsDataBase.mCount(clsDataBase.TableName.IndexFile, "I_TYPE = 2", Nothing) = 0 Then Exit Sub
        ReloadMenu(24, False, GlobalVariables.arrLang("mDecision_065"), GlobalVariables.arrLang("mDecision_078")) 'Searching for printscrs
        LoadLevel(sender)
    End Sub

    Public Sub NextLevelArchiveDBFiles(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The filter uses the byte value of DataBaseBackup as the I_TYPE.
        If clsDataBase.mCount(clsDataBase.TableName.IndexFile, "I_TYPE = " & CByte(Constans.FileType.DataBaseBackup).ToString, Nothing) = 0 Then Exit Sub
        ReloadMenu(28, False, GlobalVariables.arrLang("mDecision_065"), GlobalVariables.arrLang("mDecision_078")) 'Searching for database backups
        LoadLevel(sender)
    End Sub

    Public Sub NextLevelTemplateFiles(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Templates, like images, are entered without a prior count, so the level may hold only
        ' its add bar.
        ReloadMenu(23, False, GlobalVariables.arrLang("mDecision_065"), GlobalVariables.arrLang("mDecision_078")) 'Searching for Templates
        LoadLevel(sender)
    End Sub

    ''' <summary>
    ''' Refuses ActiveUserID 1. With level 2 rights it enters at once. Otherwise it asks for a
    ''' password. The level 2 password is checked before the level 1 password, so if both were
    ''' equal, level 2 would win. The flags set here also decide whether CreateBars wires bars 10 to
    ''' 20 of level 9.
    ''' </summary>
    Public Sub NextLevelWithPassword(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim InputPswd As String
        Dim BarClicked As mMenuBar
        Dim PreviousStatusText As String
        BarClicked = CType(sender, mMenuBar)
        If GlobalVariables.ActiveUserID = 1 Then
            MyMsgBox(cDecisionIco.EXCLAMATION, GlobalVariables.arrLang("mDecision_030"), GlobalVariables.arrLang("mDecision_029")) 'Warning, Operation not allowed, Customer is not allowed to change service settings!
            Exit Sub
        End If
        '
        'Wprowadzenie hasla dla poziomu 2
        PreviousStatusText = GlobalVariables.StatusBar.Text
        ' The status bar shows the password prompt. On the direct path CreateBars overwrites it
        ' with the level name; on the keyboard path it is restored right after input.
        GlobalVariables.StatusBar.Text = GlobalVariables.arrLang("mDecision_019") 'Enter password
        '
        If bolLevel2Pswd = True Then
            'Menu z poziomu 1
            LoadLevel(sender)
        Else
            '------------------  START ---------------------------
            'Zapytanie o haslo do poziomu 2 dziala to jak w oprogramowaniu na komputerze.
            'Jesli przejscie na poziom 2 bylo dokonywane poprzez menu (tak jest teraz), ale moze byc uzywane w innych przypadkach.
            InputPswd = frmKeybord.editString("", True, False, "")
            GlobalVariables.StatusBar.Text = PreviousStatusText
            ' Level 2 rights clear level 1 rights, so only one of the two flags is True after a
            ' successful entry.
            If InputPswd = strLevel2Password Then
                bolLevel2Pswd = True
                bolLevel1Pswd = False
                'Menu z poziomu 2
                LoadLevel(sender)

                'Jesli menu bylo otwarte z poziomu zalaczonej Ewakuacji, user dostal sie na ten poziom z ekranu Emergency Screen
                'Podswietla sie button z Loader Monitor (w nawigacji)
                If GlobalVariables.WorkMode = Constans.Work_Mode.Continous _
                    And GlobalVariables.ContinousPhase = Constans.Continous.Warming Then
                    ' Selects the Break left button of the navigation bar in that case.
                    Call GlobalVariables.NaviBar.SelectLeftButton(LeftBtn.Break)
                End If
                '
            ElseIf InputPswd = strLevel1Password Then
                ' Level 1 rights clear level 2 rights, so the extra advanced bars stay unwired
                ' afterwards.
                bolLevel2Pswd = False
                bolLevel1Pswd = True
                'Menu z poziomu 1
                LoadLevel(sender)
            ElseIf InputPswd = "" Then
                ' An empty entry counts as cancel: no message, no level change.
                Exit Sub
            Else
                MyMsgBox(cDecisionIco.EXCLAMATION, GlobalVariables.arrLang("mDecision_016"), GlobalVariables.arrLang("mDecision_018")) 'Incorrect password
            End If
        End If
        '------------------  STOP  ---------------------------
    End Sub

    ''' <summary>
    ''' Wired to bar 0 of the settings level. With no fuels in the list it shows an info message and
    ''' stays put. Otherwise pending edits (save button enabled) go through AskBeforeChangeLevel,
    ''' where 0 means cancel. A result of 1 (saved) or 2 (discarded) both continue.
    ''' </summary>
    Public Sub NextLevelWithSave(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim Answer As Byte
        'check number of fuels
        If GlobalVariables.PhotonMenu.FuelListLength = 0 Then
            ' Jesli 0, BAR GAZU ( aktualne paliwo) uwidoczniany w menu tylko jesli jest juz jakies paliwo dodane
            MyMsgBox(cDecisionIco.INFO, GlobalVariables.arrLang("mMenuStr_033"), GlobalVariables.arrLang("mDecision_068"))
        Else
            If Me.NavigationBar.BtnTable(2).Enabled = True Then
                'Start Warning that changes will not saved
                Answer = AskBeforeChangeLevel()
                If Answer = 0 Then Exit Sub
            End If
            LoadLevel(sender)
        End If
    End Sub

    ''' <summary>
    ''' Closes the previous bar's extra controls and keeps the clicked bar's code and values in the
    ''' public LastClickedBar fields. It then asks PhotonMenu to enter the level under the clicked
    ''' bar's index and rebuilds the bars. The fields are copied first because CreateBars disposes
    ''' the clicked bar.
    ''' </summary>
    Private Sub LoadLevel(ByVal sender As Object)
        Dim ClickedBar As mMenuBar
        ClickedBar = CType(sender, mMenuBar)
        DeselectLastBar(ClickedBar.Number)
        LastClickedBar = 0
        LastClickedBarCode = ClickedBar.Code
        LastClickedBarValueText = ClickedBar.ValueText
        LastClickedBarValueData = CInt(ClickedBar.ValueData)
        GlobalVariables.PhotonMenu.GoToNextLevel(ClickedBar.Number)
        Call CreateBars()
        Call ShowBars()
    End Sub

    Public Sub NextLevel(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' DoEvents lets pending paint and input messages run before the bars are torn down.
        DoEvents()
        LoadLevel(sender)
    End Sub

    ''' <summary>
    ''' Before entering the temperature sensor level, reads the analyser probe type from the module
    ''' so bar 1 starts from the device value. If block 17 is not created, the read is skipped and
    ''' the type becomes none.
    ''' </summary>
    Public Sub NextLevelSensorTemp(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim SensType As Byte = &HFF
        Dim receivedBytes(8) As Byte
        Dim memSlot, blockNo As Integer
        'Headers labels
        If GlobalVariables.pMeasureBlocks(17) Is Nothing Then
            'wejdzie tutaj przy Wlaczeniy z poziomu 2. level (ReloadMenu, Rebuild)
            'BLOK 17 to Temp. bar (Cooler 1 temperature),inicjalizowany po wybraniu labela z poziomu 2
        Else
            ' The address of block 31 packs the slot in the high bits and the block in the low 4
            ' bits. Address &H23 gives slot 2 and block 3, read at offset 256 + 3 × 16 = 304, and
            ' byte 4 of the reply holds the probe type.
            memSlot = GlobalVariables.pMeasureBlocks(31).address >> 4 'working value, so we need different memory area to get real value
            blockNo = GlobalVariables.pMeasureBlocks(31).address And &HF
            receivedBytes = GlobalVariables.pCom.ReadMemory_EE(memSlot, 256 + blockNo * 16 + 0, clsCom.Sensor_MemType.EEPROM, clsCom.TRANSMISSION_ROUTE.CS3_IR_CPU, True, Nothing)
            If Not receivedBytes Is Nothing Then
                SensType = receivedBytes(4)
            End If
        End If

        ' Values 0 to 3 map to the four probe types. Anything else, including &HFF left by a
        ' skipped or failed read, gives none.
        Select Case SensType
            Case 0
                GlobalVariables.AnalyserProbeType = Constans.Analyser_Probe_Type.K__Ni_CrNi
            Case 1
                GlobalVariables.AnalyserProbeType = Constans.Analyser_Probe_Type.E__NiCr_Ni
            Case 2
                GlobalVariables.AnalyserProbeType = Constans.Analyser_Probe_Type.S__PtRh_Pt
            Case 3
                GlobalVariables.AnalyserProbeType = Constans.Analyser_Probe_Type.J__Fe_CuNi
            Case Else
                GlobalVariables.AnalyserProbeType = Constans.Analyser_Probe_Type.none
        End Select
        '
        LoadLevel(sender)
    End Sub

#End Region

#Region " Change menu levels sub "
    Private Sub PreviousLevel(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Steps back one sublevel without a save prompt; editable levels use PreviousLevelWithSave
        ' instead.
        GlobalVariables.PhotonMenu.PreviousSubLevel()
        Call CreateBars()
        Call ShowBars()
    End Sub
    ''' <summary>
    ''' Returns to the root, but first offers to save while the save button shows pending edits;
    ''' Cancel keeps the level.
    ''' </summary>
    Private Sub MainMenuWithSave(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim Answer As Byte
        'Start Warning that changes will not saved
        If Me.NavigationBar.BtnTable(2).Enabled = True Then
            Answer = AskBeforeChangeLevel()
            If Answer = 0 Then Exit Sub
        End If
        Call SetMenuOnPosition(0)
    End Sub
    ''' <summary>
    ''' Same prompt as MainMenuWithSave, then goes back to the root and hides the menu.
    ''' </summary>
    Private Sub CloseMenuWithSave(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim Answer As Byte
        'Start Warning that changes will not saved
        If Me.NavigationBar.BtnTable(2).Enabled = True Then
            Answer = AskBeforeChangeLevel()
            If Answer = 0 Then Exit Sub
        End If
        Call SetMenuOnPosition(0)
        Call Me.Hide()
    End Sub
    ''' <summary>
    ''' Same prompt, then one level up.
    ''' </summary>
    Private Sub PreviousLevelWithSave(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim Answer As Byte
        'Start Warning that changes will not saved
        If Me.NavigationBar.BtnTable(2).Enabled = True Then
            Answer = AskBeforeChangeLevel()
            If Answer = 0 Then Exit Sub
        End If
        GlobalVariables.PhotonMenu.PreviousSubLevel()
        Call CreateBars()
        Call ShowBars()
    End Sub
    ''' <summary>
    ''' Returns 0 for Cancel (stay), 1 after saving and 2 after discarding. The dialog exists only
    ''' for levels 1, 9 and 10, so it must be called on one of them. The callers do so only while
    ''' the save button is enabled, which happens only on those levels. The answer is read from
    ''' GlobalVariables.YesNoCancel after the modal dialog closes.
    ''' </summary>
    Private Function AskBeforeChangeLevel() As Byte
        Dim DW As mDecisionWindow
        Dim RetVal As Byte
        DW = Nothing
        Select Case GlobalVariables.PhotonMenu.LevelNumber
            Case 1 '"SETTINGS"
                DW = New mDecisionWindow(cDecisionWindow.YES_NO_CANCEL, cDecisionIco.QUESTION, GlobalVariables.arrLang("mMenuStr_033"), GlobalVariables.arrLang("mMenuStr_034"), False, clsLabel2.TextAlignType.MiddleCenter, Nothing, Nothing) 'Are you want save data to data base?
            Case 9 '"ADVANCED SETTINGS"
                DW = New mDecisionWindow(cDecisionWindow.YES_NO_CANCEL, cDecisionIco.QUESTION, GlobalVariables.arrLang("mMenuStr_033"), GlobalVariables.arrLang("mMenuStr_074"), False, clsLabel2.TextAlignType.MiddleCenter, Nothing, Nothing) 'Are you want save data to data base?
            Case 10 '"TEMP SENSORS SETTINGS"
                DW = New mDecisionWindow(cDecisionWindow.YES_NO_CANCEL, cDecisionIco.QUESTION, GlobalVariables.arrLang("mDecision_047"), GlobalVariables.arrLang("mDecision_046"), False, clsLabel2.TextAlignType.MiddleCenter, Nothing, Nothing)
        End Select
        DW.BringToFront()
        DW.TopMost = True
        DW.ShowDialog()

        '
        Select Case GlobalVariables.PhotonMenu.LevelNumber '
            Case 1 '"SETTINGS"
                If GlobalVariables.YesNoCancel = Constans.Answer.CANCEL Then
                    RetVal = 0
                ElseIf GlobalVariables.YesNoCancel = Constans.Answer.NO Then
                    ' On the settings level, No reloads the settings and the active operator's
                    ' settings from the database, undoing what the bars changed.
                    LoadSettings()
                    Call LoadOperatorSettings(ActiveUserID)
                    RetVal = 2
                Else
                    SaveSettings()
                    RetVal = 1
                End If
            Case 9 '"ADVANCED SETTINGS"
                If GlobalVariables.YesNoCancel = Constans.Answer.CANCEL Then
                    RetVal = 0
                ElseIf GlobalVariables.YesNoCancel = Constans.Answer.NO Then
                    ' On levels 9 and 10, No just leaves: the edits exist only in the bars and are
                    ' lost when CreateBars rebuilds.
                    RetVal = 2
                Else
                    SaveServiceSettings()
                    RetVal = 1
                End If
            Case 10 '"TEMP SENSORS SETTINGS"
                If GlobalVariables.YesNoCancel = Constans.Answer.CANCEL Then
                    RetVal = 0
                ElseIf GlobalVariables.YesNoCancel = Constans.Answer.NO Then
                    RetVal = 2
                Else
                    SaveTempSensorsTypes()
                    RetVal = 1
                End If
            Case Else
                RetVal = 2
        End Select
        ' The dialog is disposed only after its answer has been read from the shared variable.
        If Not DW Is Nothing Then DW.Dispose()
        Return RetVal
    End Function
#End Region

#Region " Show additional controls handlers "
    Public Sub DeselectLastBar(ByVal CurrentBar As Integer)
        ' Only a different bar is reset, so clicking the open bar again keeps its extra controls.
        ' LastClickedBar must be a valid index of the current BarsTable, which CreateBars keeps
        ' true by resetting it to 0.
        If Me.LastClickedBar <> CurrentBar Then
            Me.BarsTable(Me.LastClickedBar).ResetBar()
            Me.BarsTable(Me.LastClickedBar).ShowSelectedAdditional()
        End If
    End Sub

    ''' <summary>
    ''' MouseUp handler for in-place editing: closes the previously open bar, records this one as
    ''' open, and shows all of its extra controls.
    ''' </summary>
    Public Sub ShowAddControls(ByVal sender As System.Object, ByVal e As MouseEventArgs)
        Dim ClickedBar As mMenuBar
        ClickedBar = CType(sender, mMenuBar)
        Call DeselectLastBar(ClickedBar.Number)
        Me.LastClickedBar = ClickedBar.Number
        ClickedBar.ShowAllAdditional()
    End Sub

#End Region

#Region " Copy current DB to USB "
    ''' <summary>
    ''' Needs a USB drive (bolPenDrive); without one it shows a message and returns. Otherwise it
    ''' hands CopyCurrentDB_th to a ProgressObj and queues ShowProgress with BeginInvoke. The queued
    ''' call runs once this handler reaches the loop below, which pumps messages every 100 ms until
    ''' the copy clears bolCopying.
    ''' </summary>
    Private Sub CopyCurrentDataBase(ByVal sender As Object, ByVal e As EventArgs)
        Dim ClickedBar As mMenuBar
        Dim DecisionWindow As mDecisionWindow
        Dim prgrsObj As modMain.ProgressObj

        ' Check for connected USB drive
        If Not bolPenDrive Then
            DecisionWindow = New mDecisionWindow(cDecisionWindow.MESSAGE_BOX, cDecisionIco.INFO, GlobalVariables.arrLang("frmStatus_044") & ":", GlobalVariables.arrLang("frmExport_012") & ".", False, clsLabel2.TextAlignType.MiddleCenter)
            DecisionWindow.ShowDialog()
            DecisionWindow.Dispose()
            Exit Sub
        End If
        '
        Try
            '
            ClickedBar = CType(sender, mMenuBar)
            '
            bolCopying = True
            ' bolCopying is set before the progress is queued, so the wait loop cannot end before
            ' the copy has started.
            prgrsObj = New modMain.ProgressObj(GlobalVariables.arrLang("mDecision_081") & ":", GlobalVariables.arrLang("frmExport_013"))
            prgrsObj.dlgToDo = AddressOf Me.CopyCurrentDB_th
            '
            Me.BeginInvoke(New GlobalVariables.Dlg_NoArgs(AddressOf prgrsObj.ShowProgress))
            '
            While bolCopying
                DoEvents()
                System.Threading.Thread.Sleep(100)
            End While
            ' Both outcomes are reported with an info icon; only the text differs.
            If bolSuccess Then
                MyMsgBox(cDecisionIco.INFO, GlobalVariables.arrLang("mDecision_081") & ":", GlobalVariables.arrLang("mDecision_147"))
            Else ' error during copying
                MyMsgBox(cDecisionIco.INFO, GlobalVariables.arrLang("mDecision_081") & ":", GlobalVariables.arrLang("mDecision_175"))
            End If
            '
        Catch ex As Exception
            ' Errors outside the copy itself show a plain message box; errors inside the copy are
            ' caught in CopyCurrentDB_th and reported as a failed copy.
            MessageBox.Show("Database copying error:" & vbCrLf & ex.Message, "Error:")
        End Try
        '
        Call DeselectLastBar(ClickedBar.Number)
    End Sub

    ''' <summary>
    ''' Copies the live database file to the same relative path on the USB drive by replacing the
    ''' strHardDisk part of the path with strActiveUSB, overwriting an existing copy. bolSuccess
    ''' turns True only after the copy and beep. The Finally block always clears bolCopying, so the
    ''' waiting loop in CopyCurrentDataBase ends even on failure.
    ''' </summary>
    Private Sub CopyCurrentDB_th()
        bolSuccess = False
        Try
            '
            System.IO.File.Copy(strDB_FilePath, strDB_FilePath.Replace(strHardDisk, strActiveUSB), True)
            Call BeepShort()
            bolSuccess = True
        Catch
        Finally
            bolCopying = False
        End Try
    End Sub

#End Region

#Region " Firmware backup recovery from USB "
    ''' <summary>
    ''' Opens frmRestore in its firmware-backup mode as a modal dialog and disposes it afterwards.
    ''' </summary>
    Private Sub FirmwareRecovery(ByVal sender As Object, ByVal e As EventArgs)
        Dim ClickedBar As mMenuBar
        Dim frmInc As frmRestore
        '
        frmInc = New frmRestore(True)
        ClickedBar = CType(sender, mMenuBar)
        Call DeselectLastBar(ClickedBar.Number)
        '
        frmInc.BringToFront()
        frmInc.TopMost = True
        frmInc.FileType_ = Constans.FileType.FirmwareBackup
        frmInc.ShowDialog()
        frmInc.Dispose()
    End Sub
#End Region

#Region " DataBase recovery from USB "
    ''' <summary>
    ''' Same dialog as FirmwareRecovery, set to database backups.
    ''' </summary>
    Private Sub DataBaseRecovery(ByVal sender As Object, ByVal e As EventArgs)
        Dim ClickedBar As mMenuBar
        Dim frmRes As frmRestore
        '
        frmRes = New frmRestore(True)
        ClickedBar = CType(sender, mMenuBar)
        Call DeselectLastBar(ClickedBar.Number)
        '
        frmRes.BringToFront()
        frmRes.TopMost = True
        frmRes.FileType_ = Constans.FileType.DataBaseBackup
        frmRes.ShowDialog()
        frmRes.Dispose()
    End Sub

#End Region

#Region " Backup Firmware "
    Private Sub BackupDataBase(ByVal sender As Object, ByVal e As EventArgs)
        ' The success message appears only when AutomaticDataBaseBackup returns True; the bars are
        ' refreshed either way.
        If AutomaticDataBaseBackup(False) = True Then MyMsgBox(cDecisionIco.INFO, GlobalVariables.arrLang("mDecision_092"), GlobalVariables.arrLang("mDecision_096")) 'Data backup. Data backup successfully moved to USB Drive.
        Call BarsRefresh()
    End Sub

    Private Sub BackupFirmware(ByVal sender As Object, ByVal e As EventArgs)
        Dim strDate As String
        ' The backup name ends in _yyyyMMdd_HHmmss.exe, for example a time part of 140509 for
        ' 14:05:09. Copy is called without overwrite, so an existing file of the same name makes
        ' it throw.
        strDate = Date.Now.ToString("yyyyMMdd") & "_" & Date.Now.ToString("HHmmss")
        System.IO.File.Copy(strPhoton_ExePath, strBackup_Path & "mPhoton_S_bkp_" & strDate & ".exe")
    End Sub

#End Region

#Region " Network configurator "
    ''' <summary>
    ''' Shows the network settings as a top-most modal dialog. Afterwards the quick-menu icon is set
    ''' again from bolMenuVisible: hidden while the menu is shown, shown otherwise.
    ''' </summary>
    Private Sub ShowNetworkForm(ByVal sender As Object, ByVal e As EventArgs)
        Dim ClickedBar As mMenuBar
        Dim frmIntroducer As frmNetworkSettings
        '
        frmIntroducer = New frmNetworkSettings
        ClickedBar = CType(sender, mMenuBar)
        Call DeselectLastBar(ClickedBar.Number)
        '
        frmIntroducer.BringToFront()
        frmIntroducer.TopMost = True
        frmIntroducer.ShowDialog(True)
        frmIntroducer.Dispose()
        '
        If GlobalVariables.bolMenuVisible = True Then
            GlobalVariables.StatusBar.HideQuickMenuIco()
        Else
            GlobalVariables.StatusBar.ShowQuickMenuIco()
        End If
    End Sub

#End Region

#Region " Date Time settings "
    ''' <summary>
    ''' Same pattern as ShowNetworkForm for the date and time dialog.
    ''' </summary>
    Private Sub ShowClockForm(ByVal sender As Object, ByVal e As EventArgs)
        Dim ClickedBar As mMenuBar
        Dim frmDateTime As frmTimeCalendar
        '
        frmDateTime = New frmTimeCalendar
        ClickedBar = CType(sender, mMenuBar)
        Call DeselectLastBar(ClickedBar.Number)
        '
        frmDateTime.BringToFront()
        frmDateTime.TopMost = True
        frmDateTime.ShowDialog(True)
        frmDateTime.Dispose()
        '
        If GlobalVariables.bolMenuVisible = True Then
            GlobalVariables.StatusBar.HideQuickMenuIco()
        Else
            GlobalVariables.StatusBar.ShowQuickMenuIco()
        End If
    End Sub

#End Region

#Region " User parameters add new "
    ''' <summary>
    ''' Opens the user parameter dialog in "new user" form, then rebuilds level 16 with force, so
    ''' the new user appears as a row.
    ''' </summary>
    Private Sub AddNewUser(ByVal sender As Object, ByVal e As EventArgs)
        Dim ClickedBar As mMenuBar
        Dim frmIntroducer As frmUserParameters
        '
        frmIntroducer = New frmUserParameters
        ClickedBar = CType(sender, mMenuBar)
        Call DeselectLastBar(ClickedBar.Number)
        '
        frmIntroducer.BringToFront()
        frmIntroducer.TopMost = True
        frmIntroducer.ShowDialog(False, GlobalVariables.arrLang("frmUserPar_039"), Constans.UserType.User)
        frmIntroducer.Dispose()
        '
        Call ReloadMenu(16, True, GlobalVariables.arrLang("mDecision_065"), GlobalVariables.arrLang("mDecision_062"))
    End Sub

    ''' <summary>
    ''' Same dialog as AddNewUser with the customer type; level 17 is rebuilt afterwards.
    ''' </summary>
    Private Sub AddNewCustomer(ByVal sender As Object, ByVal e As EventArgs)
        Dim ClickedBar As mMenuBar
        Dim frmIntroducer As frmUserParameters
        '
        frmIntroducer = New frmUserParameters
        ClickedBar = CType(sender, mMenuBar)
        Call DeselectLastBar(ClickedBar.Number)
        '
        frmIntroducer.BringToFront()
        frmIntroducer.TopMost = True
        frmIntroducer.ShowDialog(False, GlobalVariables.arrLang("frmUserPar_040"), Constans.UserType.Customer)
        frmIntroducer.Dispose()
        '
        Call ReloadMenu(17, True, GlobalVariables.arrLang("mDecision_065"), GlobalVariables.arrLang("mDecision_062"))
    End Sub

#End Region

#Region " Object parameters add new "
    ''' <summary>
    ''' LoadObjectID 0 is the same value the add bar carries; level 18 is rebuilt with force after
    ''' the dialog.
    ''' </summary>
    Private Sub AddNewObject(ByVal sender As Object, ByVal e As EventArgs)
        Dim ClickedBar As mMenuBar
        Dim frmIntroducer As frmObjectParameters
        '
        frmIntroducer = New frmObjectParameters
        ClickedBar = CType(sender, mMenuBar)
        Call DeselectLastBar(ClickedBar.Number)
        '
        frmIntroducer.LoadObjectID = 0
        frmIntroducer.BringToFront()
        frmIntroducer.TopMost = True
        frmIntroducer.ShowDialog(False)
        frmIntroducer.Dispose()
        '
        Call ReloadMenu(18, True, GlobalVariables.arrLang("mDecision_065"), GlobalVariables.arrLang("mDecision_062"))
    End Sub

#End Region

#Region " Firm parameters add new "
    ''' <summary>
    ''' LoadID 0 matches the firm editor's add bar; level 19 is rebuilt afterwards.
    ''' </summary>
    Private Sub AddNewFirm(ByVal sender As Object, ByVal e As EventArgs)
        Dim ClickedBar As mMenuBar
        Dim frmIntroducer As frmFirmParameters
        '
        frmIntroducer = New frmFirmParameters
        ClickedBar = CType(sender, mMenuBar)
        Call DeselectLastBar(ClickedBar.Number)
        '
        frmIntroducer.LoadID = 0
        frmIntroducer.BringToFront()
        frmIntroducer.TopMost = True
        frmIntroducer.ShowDialog(False)
        frmIntroducer.Dispose()
        '
        Call ReloadMenu(19, True, GlobalVariables.arrLang("mDecision_065"), GlobalVariables.arrLang("mDecision_062"))
    End Sub

#End Region

#Region " Image files add new "
    ''' <summary>
    ''' frmImageSelect2 is set to image files; level 21 is rebuilt with force afterwards.
    ''' </summary>
    Private Sub AddNewImageFile(ByVal sender As Object, ByVal e As EventArgs)
        Dim ClickedBar As mMenuBar
        Dim frmSelector As frmImageSelect2
        '
        ClickedBar = CType(sender, mMenuBar)
        Call DeselectLastBar(ClickedBar.Number)
        '
        frmSelector = New frmImageSelect2
        '
        frmSelector.FileType_ = Constans.FileType.Image
        frmSelector.BringToFront()
        frmSelector.TopMost = True
        frmSelector.ShowDialog()
        frmSelector.Dispose()
        '
        Call ReloadMenu(21, True, GlobalVariables.arrLang("mDecision_065"), GlobalVariables.arrLang("mDecision_078"))
    End Sub

#End Region

#Region " PLeng files add new "
    ''' <summary>
    ''' The same selector, set to language files. bolLangReload is read before Dispose. When it is
    ''' set, the active language and the quick menu captions are reloaded before level 26 is
    ''' rebuilt, so the menu texts change too.
    ''' </summary>
    Private Sub AddNewLang(ByVal sender As Object, ByVal e As EventArgs)
        Dim ClickedBar As mMenuBar
        Dim frmSelector As frmImageSelect2
        Dim reload As Boolean
        '
        ClickedBar = CType(sender, mMenuBar)
        Call DeselectLastBar(ClickedBar.Number)
        '
        frmSelector = New frmImageSelect2
        '
        frmSelector.FileType_ = Constans.FileType.LangFile
        frmSelector.BringToFront()
        frmSelector.TopMost = True
        frmSelector.ShowDialog()
        reload = frmSelector.bolLangReload
        frmSelector.Dispose()
        '
        If reload Then
            clsLang.Language_LoadActive(True)
            GlobalVariables.QuickMenu.LoadButtonNames()
        End If
        '
        Call ReloadMenu(26, True, GlobalVariables.arrLang("mDecision_065"), GlobalVariables.arrLang("mDecision_113"))
    End Sub

#End Region

#Region " Templates files add new "
    ''' <summary>
    ''' The selector set to result templates; level 23 is rebuilt afterwards.
    ''' </summary>
    Private Sub AddNewTemplateFile(ByVal sender As Object, ByVal e As EventArgs)
        Dim ClickedBar As mMenuBar
        Dim frmSelector As frmImageSelect2
        '
        ClickedBar = CType(sender, mMenuBar)
        Call DeselectLastBar(ClickedBar.Number)
        '
        frmSelector = New frmImageSelect2
        '
        frmSelector.FileType_ = Constans.FileType.Tmpl_Results
        frmSelector.BringToFront()
        frmSelector.TopMost = True
        frmSelector.ShowDialog()
        frmSelector.Dispose()
        '
        Call ReloadMenu(23, True, GlobalVariables.arrLang("mDecision_065"), GlobalVariables.arrLang("mDecision_078"))
    End Sub

#End Region

#Region " Screen calibration "
    Private Sub TouchScreenCalibration(ByVal sender As Object, ByVal e As EventArgs)
        ' The menu is closed and reset to the root before calibration starts, so calibration runs
        ' with the menu off screen.
        Call CloseMenu(sender, e)
        Call ScreenCalibration()
    End Sub

#End Region

#Region " Show PDIF for tests "
    ''' <summary>
    ''' DoEvents lets the clicked bar repaint before the modal pressure-difference dialog takes
    ''' over.
    ''' </summary>
    Private Sub ShowPdif(ByVal sender As Object, ByVal e As EventArgs)
        Dim ClickedBar As mMenuBar
        Dim frmPDiffCal As frmCalibrationPDif
        frmPDiffCal = New frmCalibrationPDif
        '
        Call DoEvents()
        ClickedBar = CType(sender, mMenuBar)
        Call DeselectLastBar(ClickedBar.Number)
        '
        frmPDiffCal.BringToFront()
        frmPDiffCal.TopMost = True
        frmPDiffCal.ShowDialog()
        frmPDiffCal.Dispose()
    End Sub

#End Region

#Region " Show FLOW for tests "
    ''' <summary>
    ''' Same modal pattern for flow calibration.
    ''' </summary>
    Private Sub FlowCalibration(ByVal sender As Object, ByVal e As EventArgs)
        Dim ClickedBar As mMenuBar
        Dim frmCal As frmCalibrationFlow
        frmCal = New frmCalibrationFlow
        '
        Call DoEvents()
        ClickedBar = CType(sender, mMenuBar)
        Call DeselectLastBar(ClickedBar.Number)
        '
        frmCal.BringToFront()
        frmCal.TopMost = True
        frmCal.ShowDialog()
        frmCal.Dispose()
    End Sub

#End Region

#Region " Show Status information for tests "
    ''' <summary>
    ''' Same modal pattern for the status dialog.
    ''' </summary>
    Private Sub ShowStatus(ByVal sender As Object, ByVal e As EventArgs)
        Dim ClickedBar As mMenuBar
        Dim frmStat As frmStatus
        frmStat = New frmStatus
        '
        Call DoEvents()
        ClickedBar = CType(sender, mMenuBar)
        Call DeselectLastBar(ClickedBar.Number)
        '
        frmStat.BringToFront()
        frmStat.TopMost = True
        frmStat.ShowDialog()
        frmStat.Dispose()
    End Sub

#End Region

#Region " ELCHEM calibration form show "
    Private Sub ShowElchemCalib(ByVal sender As Object, ByVal e As EventArgs)
        Dim ClickedBar As mMenuBar
        Dim frmElChCal As frmCalibrationElchem
        frmElChCal = New frmCalibrationElchem
        '
        Call DoEvents()
        ClickedBar = CType(sender, mMenuBar)
        Call DeselectLastBar(ClickedBar.Number)
        '
        frmElChCal.BringToFront()
        frmElChCal.TopMost = True
        ' The bar's ValueData picks the sensor block to calibrate.
        frmElChCal.BlockNo = CInt(ClickedBar.ValueData)
        frmElChCal.ShowDialog()
        frmElChCal.Dispose()
    End Sub

#End Region

#Region " IR calibration form show "
    Private Sub ShowIRCalib(ByVal sender As Object, ByVal e As EventArgs)
        Dim ClickedBar As mMenuBar
        Dim frmIRCal As frmCalibrationIR
        '
        Call DoEvents()
        ClickedBar = CType(sender, mMenuBar)
        Call DeselectLastBar(ClickedBar.Number)
        '
        frmIRCal = New frmCalibrationIR(CInt(ClickedBar.ValueData))
        frmIRCal.BringToFront()
        frmIRCal.TopMost = True
        frmIRCal.ShowDialog()
        frmIRCal.Dispose()
    End Sub

#End Region

#Region " AnaOut form show "
    Private Sub ShowAnaOutsFormI(ByVal sender As Object, ByVal e As EventArgs)
        Call DoEvents()
        ' The current and voltage variants differ only in the ANAOUT_TYPE passed.
        frmAnaOuts.ShowForm(40, frmAnaOuts.ANAOUT_TYPE.Current)
    End Sub

    Private Sub ShowAnaOutsFormU(ByVal sender As Object, ByVal e As EventArgs)
        Call DoEvents()
        frmAnaOuts.ShowForm(40, frmAnaOuts.ANAOUT_TYPE.Voltage)
    End Sub

#End Region

#Region " AnaIn list for DEV-PC-003 "
    ''' <summary>
    ''' Unlike most handlers here, these two dialogs do not close the previous bar's extra controls.
    ''' </summary>
    Private Sub ShowAnaInList(ByVal sender As Object, ByVal e As EventArgs)
        Dim frmAnaIn As frmAnaInList
        '
        Call DoEvents()
        frmAnaIn = New frmAnaInList()
        frmAnaIn.ShowDialog()
        frmAnaIn.Dispose()
    End Sub

#End Region

#Region " DigitIO for DEV-PC-003 "
    Private Sub ShowDigitIO(ByVal sender As Object, ByVal e As EventArgs)
        Dim frmDiIo As frmDigitIO
        '
        Call DoEvents()
        frmDiIo = New frmDigitIO()
        frmDiIo.ShowDialog()
        frmDiIo.Dispose()
    End Sub

#End Region

#Region "Dryer selection form"
    Private Sub ShowDryerForm(ByVal sender As Object, ByVal e As EventArgs)
        Dim ClickedBar As mMenuBar
        Dim frmDryer As frmGSS
        frmDryer = New frmGSS
        '
        Call DoEvents()
        ClickedBar = CType(sender, mMenuBar)
        Call DeselectLastBar(ClickedBar.Number)
        '
        frmDryer.BringToFront()
        frmDryer.TopMost = True
        frmDryer.ShowDialog()
        frmDryer.Dispose()
    End Sub
#End Region

#Region " Change temp sensors types "
    ''' <summary>
    ''' Cycles the bar's value through the dryer probe types and wraps to 0 past the last one. With
    ''' a count of 3, the values run 0, 1, 2 and back to 0. The save button is then re-evaluated
    ''' against the live setting.
    ''' </summary>
    Private Sub ChangeDryerProbeType(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim ClickedBar As mMenuBar
        '
        ClickedBar = CType(sender, mMenuBar)
        ClickedBar.ValueData += 1
        If ClickedBar.ValueData >= Constans.DryerProbeTypesNumber Then ClickedBar.ValueData = 0
        ' Utworz opcje
        ClickedBar.ResetBar()
        ClickedBar.BarRefresh()
        Call ShowHideSaveButton()
    End Sub

    ''' <summary>
    ''' Saves the four sensor types, turns every bar white, redraws, and hides the save button
    ''' through the clicked button's parent.
    ''' </summary>
    Private Sub SaveTempSensorsToDB(ByVal sender As System.Object, ByVal e As System.EventArgs)
        '
        Call SaveTempSensorsTypes()
        ' Color restore
        Call RestoreColor()
        ' Bars refresh
        Call BarsRefresh()
        ' Hide save button
        Dim btnSave As mGraphicButton
        Dim NavigationBar As mNavigationBar
        btnSave = CType(sender, mGraphicButton)
        NavigationBar = CType(btnSave.Parent, mNavigationBar)
        NavigationBar.HideSaveButton()
    End Sub
    ''' <summary>
    ''' Writes bars 0 to 3 to the settings row SET_ID=1 in column order. Only if that succeeds are
    ''' the four globals updated and the analyser probe type sent to the module. While a
    ''' communication error is flagged, nothing is sent and bolTmp keeps the database result, so no
    ''' error box appears.
    ''' </summary>
    Private Sub SaveTempSensorsTypes()
        Dim bolTmp As Boolean
        Dim tmpDB_DecisionWindow As mDecisionWindow
        Dim strSql As String
        ' Save to DB
        strSql = "SET_MAIN_TGAS_SENS, SET_ANALYSER_PROBE_TYPE, SET_DRYER_PROBE_TYPE, SET_MAIN_TAMB_SENS"
        bolTmp = clsDataBase.mSaveRecord(clsDataBase.TableName.Settings, strSql,
            Me.BarsTable(0).ValueData.ToString() & ", " & Me.BarsTable(1).ValueData.ToString() & ", " &
            Me.BarsTable(2).ValueData.ToString() & ", " & Me.BarsTable(3).ValueData.ToString(), "SET_ID=1")
        'Update
        If bolTmp = True Then
            GlobalVariables.MainTgasSens = CType(Me.BarsTable(0).ValueData, Constans.Main_Temp_Sens)
            GlobalVariables.AnalyserProbeType = CType(Me.BarsTable(1).ValueData, Constans.Analyser_Probe_Type)
            GlobalVariables.DryerProbeType = CType(Me.BarsTable(2).ValueData, Constans.Dryer_Probe_Type)
            GlobalVariables.MainTambSens = CType(Me.BarsTable(3).ValueData, Constans.Main_Temp_Sens)
            '
            If clsCom.comError = False Then
                ' bolTmp now holds the module result, which decides whether the error box below is
                ' shown.
                bolTmp = GlobalVariables.pCom.changeThermopareType(CByte(GlobalVariables.AnalyserProbeType))
                GlobalVariables.bolUpdateCRC = True
            End If
            If bolTmp = False Then
                tmpDB_DecisionWindow = New mDecisionWindow(cDecisionWindow.MESSAGE_BOX, cDecisionIco.EXCLAMATION, "Error", "Save to module error:" & vbCrLf & "pCom.changeThermopareType(AnalyserProbeType)", False, clsLabel2.TextAlignType.MiddleCenter, Nothing, Nothing)
                tmpDB_DecisionWindow.ShowDialog()
                tmpDB_DecisionWindow.Dispose()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same cycling as ChangeDryerProbeType, bounded by the number of analyser probe types.
    ''' </summary>
    Private Sub ChangeAnalyserProbeType(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim ClickedBar As mMenuBar
        '
        ClickedBar = CType(sender, mMenuBar)
        ClickedBar.ValueData += 1
        If ClickedBar.ValueData >= Constans.AnalyserProbeTypesNumber Then ClickedBar.ValueData = 0
        ' Utworz opcje
        ClickedBar.ResetBar()
        ClickedBar.BarRefresh()
        Call ShowHideSaveButton()
    End Sub

    ''' <summary>
    ''' Cycles through four fixed values, 0 to 3, wrapping to 0.
    ''' </summary>
    Private Sub ChangeMainTambSens(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim ClickedBar As mMenuBar
        '
        ClickedBar = CType(sender, mMenuBar)
        ClickedBar.ValueData += 1
        If ClickedBar.ValueData >= 4 Then ClickedBar.ValueData = 0
        ' Utworz opcje
        ClickedBar.ResetBar()
        ClickedBar.BarRefresh()
        Call ShowHideSaveButton()
    End Sub

    ''' <summary>
    ''' Same four-value cycle for the main gas temperature sensor.
    ''' </summary>
    Private Sub ChangeMainTgasSens(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim ClickedBar As mMenuBar
        '
        ClickedBar = CType(sender, mMenuBar)
        ClickedBar.ValueData += 1
        If ClickedBar.ValueData >= 4 Then ClickedBar.ValueData = 0
        ' Utworz opcje
        ClickedBar.ResetBar()
        ClickedBar.BarRefresh()
        Call ShowHideSaveButton()
    End Sub

#End Region
    ''' <summary>
    ''' On Yes, ValueData is 1 only while SetTransparentmode(True) runs and is 0 again afterwards.
    ''' ShowHideSaveButton does not compare this bar, so it never counts as a pending change.
    ''' </summary>
    Private Sub OnOffRS232Transparent(ByVal sender As Object, ByVal e As EventArgs)
        Dim ClickedBar As mMenuBar
        ClickedBar = CType(sender, mMenuBar)
        If QuestionBoxYN(GlobalVariables.arrLang("mMenuStr_102"), GlobalVariables.arrLang("mDecision_058")) = Constans.Answer.YES Then
            ClickedBar.ValueData = 1
            SetTransparentmode(True)
            ClickedBar.ValueData = 0
        End If
        ClickedBar.ResetBar()
        ClickedBar.BarRefresh()
        Call ShowHideSaveButton()
    End Sub
#Region " Change Zero 2 Zero time "
    ''' <summary>
    ''' Edits the zero-to-zero time in minutes, 1 to 360. Spaces are stripped and a non-numeric
    ''' result is ignored. Only a different value marks the bar red. SaveServiceSettings stores it
    ''' ×60, so 15 min becomes 900 s.
    ''' </summary>
    Private Sub ChangeZero2Zero(ByVal sender As System.Object, ByVal e As System.EventArgs) 'GlobalVariables.Zero2ZeroTime
        Dim ClickedBar As mMenuBar
        Dim resKbd As NumKbdResult
        '
        ClickedBar = CType(sender, mMenuBar)
        resKbd = frmKeybordNum.EditNumber(ClickedBar.ValueData.ToString, 1, 360, ClickedBar.Text, NazwaJednostki(Constans.UnitSS.min), "##0", True, False, GlobalVariables.arrLang("frmKbdNum_004"))
        resKbd.number = resKbd.number.Replace(" ", "").Trim
        If resKbd.canceled = False Then
            Dim tmp As Integer
            If IsNumeric(resKbd.number) Then
                tmp = Convert.ToInt32(resKbd.number)
                If Not tmp = ClickedBar.ValueData Then
                    ClickedBar.ValueData = Convert.ToInt32(tmp)
                    ClickedBar.ValueText = CStr(Convert.ToInt32(tmp)) & resKbd.unit
                    ClickedBar.TextColor = Color.Red
                End If
                Call ShowHideSaveButton()
            End If
        End If
    End Sub
#End Region

#Region " Change zeroing time "
    ''' <summary>
    ''' The lower limit is 3 minutes plus Zero2Measure in minutes. For example, Zero2Measure 120 s
    ''' gives a minimum of 5 min, and the maximum is 120. The zeroing time is therefore always at
    ''' least 3 minutes longer than the time before measurement.
    ''' </summary>
    Private Sub ChangeZeroingTime(ByVal sender As System.Object, ByVal e As System.EventArgs) 'GlobalVariables.ZeroingTime
        Dim ClickedBar As mMenuBar
        Dim resKbd As NumKbdResult
        '
        ClickedBar = CType(sender, mMenuBar)
        resKbd = frmKeybordNum.EditNumber(ClickedBar.ValueData.ToString, (3 + (GlobalVariables.Zero2Measure / 60)), 120, ClickedBar.Text, NazwaJednostki(Constans.UnitSS.min), "##0", True, False, GlobalVariables.arrLang("frmKbdNum_005"))
        resKbd.number = resKbd.number.Replace(" ", "").Trim
        If resKbd.canceled = False Then
            If Not Convert.ToInt32(resKbd.number) = ClickedBar.ValueData Then
                ClickedBar.ValueData = Convert.ToInt32(resKbd.number)
                ClickedBar.ValueText = Convert.ToInt32(resKbd.number) & NazwaJednostki(Constans.UnitSS.min)
                ClickedBar.TextColor = Color.Red
            End If
            Call ShowHideSaveButton()
        End If
    End Sub
#End Region

#Region " Change warming time "
    Private Sub ChangeBeforeMeasurementTime(ByVal sender As System.Object, ByVal e As System.EventArgs) 'GlobalVariables.Zero2Measure
        Dim ClickedBar As mMenuBar
        Dim resKbd As NumKbdResult
        '
        ClickedBar = CType(sender, mMenuBar)
        ' The upper limit is the pending zeroing bar's value minus 3. For example, a zeroing bar
        ' at 10 allows at most 7 min. This keeps the same 3-minute gap from the other side, using
        ' the unsaved bar value rather than the stored global.
        resKbd = frmKeybordNum.EditNumber(ClickedBar.ValueData.ToString, 1, (Me.BarsTable(72 - GlobalVariables.PhotonMenu.LevelStart).ValueData - 3), ClickedBar.Text, NazwaJednostki(Constans.UnitSS.min), "##0", True, False, GlobalVariables.arrLang("frmKbdNum_005"))
        resKbd.number = resKbd.number.Replace(" ", "").Trim
        If resKbd.canceled = False Then
            If Not Convert.ToInt32(resKbd.number) = ClickedBar.ValueData Then
                ClickedBar.ValueData = Convert.ToInt32(resKbd.number)
                ClickedBar.ValueText = Convert.ToInt32(resKbd.number) & NazwaJednostki(Constans.UnitSS.min)
                ClickedBar.TextColor = Color.Red
            End If
            Call ShowHideSaveButton()
        End If
    End Sub
#End Region

#Region " Change leakages delays times "
    ''' <summary>
    ''' Bar 2 edits the leakage test delay, 0 to 600 s; any other bar edits the duration, 0 to 1800
    ''' s. Both are saved in seconds unchanged.
    ''' </summary>
    Private Sub ChangeLeakageTimes(ByVal sender As System.Object, ByVal e As System.EventArgs) 'GlobalVariables.LeakageTestDelayTime ... GlobalVariables.LeakageTestDurationTime
        Dim ClickedBar As mMenuBar
        Dim resKbd As NumKbdResult
        Dim maxval As Single
        Dim minval As Single
        Dim description As String
        '
        ClickedBar = CType(sender, mMenuBar)
        If ClickedBar.Number = 2 Then
            minval = 0
            maxval = 600
            description = GlobalVariables.arrLang("mNaviHelp_103")
        Else
            minval = 0
            maxval = 1800
            description = GlobalVariables.arrLang("mNaviHelp_104")
        End If
        resKbd = frmKeybordNum.EditNumber(ClickedBar.ValueData.ToString, minval, maxval, ClickedBar.Text, "s", "##0", True, False, description)
        resKbd.number = resKbd.number.Replace(" ", "").Trim
        If resKbd.canceled = False Then
            If Not Convert.ToInt32(resKbd.number) = ClickedBar.ValueData Then
                ClickedBar.ValueData = Convert.ToInt32(resKbd.number)
                ClickedBar.ValueText = CStr(ClickedBar.ValueData) & resKbd.unit
                ClickedBar.TextColor = Color.Red
            End If
            Call ShowHideSaveButton()
        End If
    End Sub
#End Region

#Region " Change max. leakages P drop "
    Private Sub ChangeLeakagePressDrop(ByVal sender As System.Object, ByVal e As System.EventArgs) 'GlobalVariables.MaxLeakageTestPressDrop
        Dim ClickedBar As mMenuBar
        Dim resKbd As NumKbdResult
        '
        ClickedBar = CType(sender, mMenuBar)
        ' Edited in hPa with one decimal and stored ×10 by SaveServiceSettings, so 4.5 becomes 45.
        ' Val parses the input, so an unparsable string counts as 0.
        resKbd = frmKeybordNum.EditNumber(ClickedBar.ValueData.ToString, 0, 100, ClickedBar.Text, "hPa", "##0.0", True, False, GlobalVariables.arrLang("mNaviHelp_105"))
        resKbd.number = resKbd.number.Replace(" ", "").Trim
        If resKbd.canceled = False Then
            If Not Val(resKbd.number) = ClickedBar.ValueData Then
                ClickedBar.ValueData = Val(resKbd.number)
                ClickedBar.ValueText = CStr(ClickedBar.ValueData) & resKbd.unit
                ClickedBar.TextColor = Color.Red
            End If
            Call ShowHideSaveButton()
        End If
    End Sub
#End Region

#Region " Change Cooler 1 max. temp "
    Private Sub ChangeCooler1MaxTemp(ByVal sender As System.Object, ByVal e As System.EventArgs) 'GlobalVariables.intCooler1ThresholdTemp
        Dim resKbd As NumKbdResult
        Dim ClickedBar As mMenuBar
        Dim description As String
        ' Pobierz numer paska menu
        ClickedBar = CType(sender, mMenuBar)
        ' Both cooler bars share this editor; Number 5 picks one help text and any other number
        ' picks the second. The range is 1 to 10 °C, stored ×10.
        description = IIf(ClickedBar.Number = 5, GlobalVariables.arrLang("mNaviHelp_096"), GlobalVariables.arrLang("mNaviHelp_097"))
        resKbd = frmKeybordNum.EditNumber(ClickedBar.ValueData.ToString, 1, 10, ClickedBar.Text, "°C", "##0", True, False, description)
        resKbd.number = resKbd.number.Replace(" ", "").Trim
        If resKbd.canceled = False Then
            If Not Convert.ToInt32(resKbd.number) = ClickedBar.ValueData Then
                ClickedBar.ValueData = Convert.ToInt32(resKbd.number)
                ClickedBar.ValueText = CStr(ClickedBar.ValueData) & resKbd.unit
                ClickedBar.TextColor = Color.Red
            End If
            Call ShowHideSaveButton()
        End If
    End Sub
#End Region

#Region " Change Hose min. temp "
    Private Sub ChangeHoseMinTemp(ByVal sender As System.Object, ByVal e As System.EventArgs) 'GlobalVariables.intHoseThresholdTemp
        Dim resKbd As NumKbdResult
        Dim tmp As Double
        Dim ClickedBar As mMenuBar
        Dim description As String
        ClickedBar = CType(sender, mMenuBar)
        ' Number 7 edits the hose minimum and 8 the SO2 hose minimum, both 100 to 180 °C. They are
        ' compared via Val and stored ×10, so 150 becomes 1500.
        description = IIf(ClickedBar.Number = 7, GlobalVariables.arrLang("mNaviHelp_098"), GlobalVariables.arrLang("mNaviHelp_099"))
        resKbd = frmKeybordNum.EditNumber(ClickedBar.ValueData.ToString, 100, 180, ClickedBar.Text, "°C", "##0", True, False, description)
        tmp = Val(resKbd.number)
        If resKbd.canceled = False Then
            If Not tmp = ClickedBar.ValueData Then
                ClickedBar.ValueData = Convert.ToInt32(resKbd.number)
                ClickedBar.ValueText = CStr(ClickedBar.ValueData) & resKbd.unit
                ClickedBar.TextColor = Color.Red
            End If
            Call ShowHideSaveButton()
        End If
    End Sub
#End Region

#Region " Change Warming regulation "
    ''' <summary>
    ''' There is only one choice: every click sets 0 with the text "CPU", and SaveServiceSettings
    ''' forces CPU mode anyway.
    ''' </summary>
    Private Sub ChangeWarmingRegulation(ByVal sender As Object, ByVal e As EventArgs) 'GlobalVariables.enWarmingMode
        Dim ClickedBar As mMenuBar
        ClickedBar = CType(sender, mMenuBar)
        ClickedBar.ValueData = 0
        ClickedBar.ValueText = "CPU"
        ClickedBar.ResetBar()
        Call ShowHideSaveButton()
    End Sub

#End Region

#Region " Change Warming  regulation "
    Private Sub ChangeOffOnGapTime(ByVal sender As Object, ByVal e As System.EventArgs) 'GlobalVariables.OffOnGapTime
        Dim ClickedBar As mMenuBar
        Dim resKbd As NumKbdResult
        '
        ClickedBar = CType(sender, mMenuBar)
        ' Gap time is 1 to 15 min. ShowHideSaveButton compares it with OffOnGapTime directly, with
        ' no unit factor.
        resKbd = frmKeybordNum.EditNumber(ClickedBar.ValueData.ToString, 1, 15, ClickedBar.Text, "min", "##0", True, False, GlobalVariables.arrLang("mMenuStr_149"))
        resKbd.number = resKbd.number.Replace(" ", "").Trim
        If resKbd.canceled = False Then
            If IsNumeric(resKbd.number) Then
                ClickedBar.ValueData = resKbd.number
                ClickedBar.ValueText = resKbd.ToString
                Call ShowHideSaveButton()
            End If
        End If
    End Sub
#End Region
#Region " Change Pitot correction factor "
    Private Sub ChangePitotCorr(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim ClickedBar As mMenuBar
        Dim resKbd As NumKbdResult
        '
        ClickedBar = CType(sender, mMenuBar)
        ' The Pitot factor takes three decimals, 0 to 3. SaveServiceSettings stores it ×1000, so
        ' 1.025 becomes 1025.
        resKbd = frmKeybordNum.EditNumber(ClickedBar.ValueData.ToString, 0, 3, "Pitot Factor", "", "##0.000", True, False, "Pitot Factor")
        resKbd.number = resKbd.number.Replace(" ", "").Trim
        If resKbd.canceled = False Then
            If IsNumeric(resKbd.number) Then
                ClickedBar.ValueData = resKbd.number
                ClickedBar.ValueText = resKbd.ToString
                Call ShowHideSaveButton()
            End If
        End If
    End Sub
#End Region

#Region " Change Warming deltaT factor "
    Private Sub ChangeDeltaWarmingFactor(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim ClickedBar As mMenuBar
        Dim resKbd As NumKbdResult
        '
        ClickedBar = CType(sender, mMenuBar)
        ' Delta warming takes two decimals, 0 to 30 °C. It is compared with intDeltaWarmingFactor
        ' / 100, so a stored 250 matches 2.5.
        resKbd = frmKeybordNum.EditNumber(ClickedBar.ValueData.ToString, 0, 30, ClickedBar.Text, "°C", "##0.00", True, False, GlobalVariables.arrLang("frmKbdNum_007"))
        resKbd.number = resKbd.number.Replace(" ", "").Trim
        If resKbd.canceled = False Then
            If IsNumeric(resKbd.number) Then
                ClickedBar.ValueData = resKbd.number
                ClickedBar.ValueText = resKbd.ToString
                Call ShowHideSaveButton()
            End If
        End If
    End Sub
#End Region

#Region " Change Warming time "
    ''' <summary>
    ''' Marked obsolete with the attribute; it edits a value of 1 to 60 minutes with the same
    ''' keyboard pattern.
    ''' </summary>
    <Obsolete("Juz nieużywana")> _
    Private Sub ChangeWarmingTime(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim ClickedBar As mMenuBar
        Dim resKbd As NumKbdResult
        '
        ClickedBar = CType(sender, mMenuBar)
        resKbd = frmKeybordNum.EditNumber(ClickedBar.ValueData.ToString, 1, 60, CStr(ClickedBar.ValueData), NazwaJednostki(Constans.UnitSS.min), "##0", True, False, GlobalVariables.arrLang("mMenuStr_134"))
        resKbd.number = resKbd.number.Replace(" ", "").Trim
        If resKbd.canceled = False Then
            ClickedBar.ValueData = resKbd.number
            ClickedBar.ValueText = resKbd.ToString
            Call ShowHideSaveButton()
        End If
    End Sub
#End Region

#Region " Change dryer mode Temp. regulation "
    Private Sub ChangeDryerMode(ByVal sender As Object, ByVal e As System.EventArgs) 'GlobalVariables.bolDryerRequired
        Dim ClickedBar As mMenuBar
        ClickedBar = CType(sender, mMenuBar)
        ' Toggles between 0 (No) and 1 (Yes). The pending value is compared with bolDryerRequired
        ' and saved as SET_DRYER_REQUIRED.
        If ClickedBar.ValueData = 0 Then
            ClickedBar.ValueData = 1
            ClickedBar.ValueText = GlobalVariables.arrLang("txtYes")
        Else
            ClickedBar.ValueData = 0
            ClickedBar.ValueText = GlobalVariables.arrLang("txtNo")
        End If
        ClickedBar.ResetBar()
        Call ShowHideSaveButton()
    End Sub

#End Region

#Region " Save device memory "
    ''' <summary>
    ''' Without a USB drive it shows a message and starts nothing. With one, the dump and copy run
    ''' on a new thread so the UI keeps responding. bolPenDrive is read again before the thread
    ''' starts.
    ''' </summary>
    Private Sub SaveSensorsMemory(ByVal sender As Object, ByVal e As EventArgs)
        Dim DecisionWindow As mDecisionWindow
        ' Check for connected USB drive
        If Not bolPenDrive Then
            DecisionWindow = New mDecisionWindow(cDecisionWindow.MESSAGE_BOX, cDecisionIco.INFO, GlobalVariables.arrLang("mDecision_118"), GlobalVariables.arrLang("frmExport_012"), False, clsLabel2.TextAlignType.MiddleCenter, Nothing, Nothing)
            DecisionWindow.ShowDialog()
            DecisionWindow.Dispose()
        End If
        '
        If bolPenDrive Then
            Dim saveThread As System.Threading.Thread = New System.Threading.Thread(AddressOf Me.SaveSensorsMemory_th)
            saveThread.Start()
        End If
    End Sub
    ''' <summary>
    ''' Lists the *.br files already in the flash folder and dumps the CPU work area into
    ''' flash_&lt;serial&gt;_CPU.br. It then copies every listed file to the mPhoton folder on the
    ''' USB drive and reports the result. The progress maximum is the file count + 1 + 16; for
    ''' example, 3 files give 20.
    ''' </summary>
    Private Sub SaveSensorsMemory_th()
        Dim bolRezult As Boolean = False
        Dim fsDataFlash As System.IO.FileStream = Nothing
        Dim bwDataFlash As System.IO.BinaryWriter = Nothing
        Dim dbArray() As Byte
        Dim flashFileNames As ArrayList
        flashFileNames = New ArrayList()
        flashFileNames.AddRange(System.IO.Directory.GetFiles(strData_Flash_Path, "*.br"))
        Dim progressBar As mDecisionWindow
        Dim prgVal As Integer
        prgVal = flashFileNames.Count
        prgVal = prgVal + 1 ' CPU BACKUP  
        prgVal = prgVal + 16 ' Tm ,Tc ,dTm , pressCal, FlowCalibGain ,FlowCalibOffset, ThermoType,Chksm,person,co2,s1,s2,magic FLASH Variables
        progressBar = New mDecisionWindow(cDecisionWindow.PROGRESS, cDecisionIco.SANDGLASS, GlobalVariables.arrLang("mDecision_118"), GlobalVariables.arrLang("mDecision_119"), False, clsLabel2.TextAlignType.MiddleCenter, Nothing, Nothing)
        progressBar.BringToFront()
        progressBar.TopMost = True
        progressBar.ProgressMax = prgVal
        progressBar.ProgressMin = 0

        progressBar.Show()
        progressBar.Refresh()
        Try

            Dim _strDestination_File As String
            Dim StringCounter As Integer
            'CPU BACKUP
            _strDestination_File = Constans.strData_Flash_Path & "flash_" & GlobalVariables.Modules(0).SerialNo & "_" & "CPU" & ".br"
            fsDataFlash = New System.IO.FileStream(_strDestination_File, System.IO.FileMode.Create)
            bwDataFlash = New System.IO.BinaryWriter(fsDataFlash)

            ' The new CPU file is added to the copy list after the list was counted; the +1 in the
            ' progress maximum allows for it.
            flashFileNames.Add(_strDestination_File) 'dodanie pozycji plikow do sprawdzenia
            progressBar.WindowText = GlobalVariables.arrLang("mDecision_119") & vbCrLf & "(CPU)"

            ' Sixteen reads of the work area at offsets 0, 16, ..., 240, each written to the file
            ' in order. A read that returns Nothing steps the counter back 16, so the loop retries
            ' that offset until a read succeeds.
            For StringCounter = 0 To &HF0 Step 16
                dbArray = GlobalVariables.pCom.CPU_IR_ReadMem(clsCom.CPU_MemType.WorkArea, 1, CByte(StringCounter Mod (&H100)), StringCounter / &H100, True, Nothing)
                If Not (dbArray Is Nothing) Then
                    bwDataFlash.Write(dbArray)
                    progressBar.ProgressValue += 1
                Else
                    StringCounter -= 16
                End If
            Next

            ' The streams are closed here and again in Finally; closing an already closed
            ' FileStream or BinaryWriter is allowed.
            fsDataFlash.Close()
            bwDataFlash.Close()
            '
            bolRezult = True
            '
        Catch ex As Exception
            System.Diagnostics.Debug.WriteLine("SaveSensorsMemory_th ex: " & ex.Message)
        Finally
            If Not fsDataFlash Is Nothing Then fsDataFlash.Close()
            If Not bwDataFlash Is Nothing Then bwDataFlash.Close()
        End Try
        '
        '
        If bolRezult Then
            ' The copy runs only while the drive is still present. A file that fails to copy marks
            ' the result as failed, but the loop goes on. If the drive disappears between files,
            ' the loop stops at once.
            If bolPenDrive Then 'kopiowanie tylko gdy jest pendrive (introbicer dziala)
                '
                If flashFileNames.Count > 0 Then 'jesli lista jest pusta ( nie bylo plikow) to tez jest bolResult true
                    For i As Integer = 0 To flashFileNames.Count - 1
                        Try
                            System.IO.File.Copy(flashFileNames(i), flashFileNames(i).ToString.Replace(Constans.strData_Flash_Path, strActiveUSB & "mPhoton\"), True)
                            progressBar.ProgressValue += 1
                        Catch ex As Exception
                            bolRezult = False
                        End Try
                        If Not bolPenDrive Then
                            '
                            bolRezult = False
                            Exit For 'wyjscie z petli jesli nie ma w miedzyczasie od czasu wykrycia ze jest pendrive - pendrive zostanie usuniety przez usera.
                        End If
                    Next
                End If
                ' The triple beep sounds after the copy loop ends, whether or not every file
                ' copied.
                Call BeepTriple() 'po zapisaniu wszystkich plikow dajemy sygnal.
            Else
                bolRezult = False
            End If
        End If

        ' The result is reported with the same texts as the database copy.
        If bolRezult Then
            MyMsgBox(cDecisionIco.INFO, GlobalVariables.arrLang("mDecision_081"), GlobalVariables.arrLang("mDecision_147")) 'Database copying..., Successfully completed
        Else ' error during copying
            MyMsgBox(cDecisionIco.INFO, GlobalVariables.arrLang("mDecision_081"), GlobalVariables.arrLang("mDecision_175")) 'Database copying... , Error while copying
        End If

        If Not progressBar Is Nothing Then
            progressBar.Close()
            progressBar.Dispose()
        End If
    End Sub

    Private Sub SaveSensorsSet(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

#End Region

#Region " Show hide save all constans button "
    ''' <summary>
    ''' Compares each editable bar's pending ValueData with the live global in the same unit and
    ''' paints it red when they differ, white when equal. The differences are counted, and the save
    ''' button is shown when at least one remains. On level 9, a bar is found at index code −
    ''' LevelStart. For example, with LevelStart 72, code 83 is bar 11, the one CreateBars wires to
    ''' ChangeBeforeMeasurementTime.
    ''' </summary>
    Private Sub ShowHideSaveButton()
        Dim Counter As Integer = 0
        If GlobalVariables.PhotonMenu.LevelNumber = 9 Then
            Dim value As Double
            ' Demo mode is compared as 1 or 0 against TestMode.
            If GlobalVariables.TestMode Then
                value = 1
            Else
                value = 0
            End If
            ' Demo mode (86) and the Pitot factor (87) are level 2 bars.
            If GlobalVariables.bolLevel2Pswd Then
                If CType(Me.BarsTable(86 - GlobalVariables.PhotonMenu.LevelStart), mMenuBar).ValueData <> value Then
                    CType(Me.BarsTable(86 - GlobalVariables.PhotonMenu.LevelStart), mMenuBar).TextColor = Color.Red
                    Counter += 1
                Else
                    CType(Me.BarsTable(86 - GlobalVariables.PhotonMenu.LevelStart), mMenuBar).TextColor = Color.White
                End If
                If CType(Me.BarsTable(87 - GlobalVariables.PhotonMenu.LevelStart), mMenuBar).ValueData <> GlobalVariables.PitotFactor Then
                    CType(Me.BarsTable(87 - GlobalVariables.PhotonMenu.LevelStart), mMenuBar).TextColor = Color.Red
                    Counter += 1
                Else
                    CType(Me.BarsTable(87 - GlobalVariables.PhotonMenu.LevelStart), mMenuBar).TextColor = Color.White
                End If
            End If
            ' ZeroingTime is held in seconds and the bar in minutes: 300 s against a bar of 5
            ' stays white.
            If GlobalVariables.ZeroingTime / 60 <> CType(Me.BarsTable(72 - GlobalVariables.PhotonMenu.LevelStart), mMenuBar).ValueData Then
                CType(Me.BarsTable(72 - GlobalVariables.PhotonMenu.LevelStart), mMenuBar).TextColor = Color.Red
                Counter += 1
            Else
                CType(Me.BarsTable(72 - GlobalVariables.PhotonMenu.LevelStart), mMenuBar).TextColor = Color.White
            End If
            If GlobalVariables.LeakageTestDelayTime <> CType(Me.BarsTable(74 - GlobalVariables.PhotonMenu.LevelStart), mMenuBar).ValueData Then
                CType(Me.BarsTable(74 - GlobalVariables.PhotonMenu.LevelStart), mMenuBar).TextColor = Color.Red
                Counter += 1
            Else
                CType(Me.BarsTable(74 - GlobalVariables.PhotonMenu.LevelStart), mMenuBar).TextColor = Color.White
            End If
            If GlobalVariables.LeakageTestDurationTime <> CType(Me.BarsTable(75 - GlobalVariables.PhotonMenu.LevelStart), mMenuBar).ValueData Then
                CType(Me.BarsTable(75 - GlobalVariables.PhotonMenu.LevelStart), mMenuBar).TextColor = Color.Red
                Counter += 1
            Else
                CType(Me.BarsTable(75 - GlobalVariables.PhotonMenu.LevelStart), mMenuBar).TextColor = Color.White
            End If
            ' The pressure drop is stored ×10, so a stored 45 matches a bar of 4.5.
            If GlobalVariables.MaxLeakageTestPressDrop / 10 <> CType(Me.BarsTable(76 - GlobalVariables.PhotonMenu.LevelStart), mMenuBar).ValueData Then
                CType(Me.BarsTable(76 - GlobalVariables.PhotonMenu.LevelStart), mMenuBar).TextColor = Color.Red
                Counter += 1
            Else
                CType(Me.BarsTable(76 - GlobalVariables.PhotonMenu.LevelStart), mMenuBar).TextColor = Color.White
            End If
            If GlobalVariables.intCooler1ThresholdTemp / 10 <> CType(Me.BarsTable(77 - GlobalVariables.PhotonMenu.LevelStart), mMenuBar).ValueData Then
                CType(Me.BarsTable(77 - GlobalVariables.PhotonMenu.LevelStart), mMenuBar).TextColor = Color.Red
                Counter += 1
            Else
                CType(Me.BarsTable(77 - GlobalVariables.PhotonMenu.LevelStart), mMenuBar).TextColor = Color.White
            End If
            ' Here the bar is scaled up instead: a bar of 150 is compared with a stored 1500.
            If GlobalVariables.intHoseThresholdTemp <> CType(Me.BarsTable(79 - GlobalVariables.PhotonMenu.LevelStart), mMenuBar).ValueData * 10 Then
                CType(Me.BarsTable(79 - GlobalVariables.PhotonMenu.LevelStart), mMenuBar).TextColor = Color.Red
                Counter += 1
            Else
                CType(Me.BarsTable(79 - GlobalVariables.PhotonMenu.LevelStart), mMenuBar).TextColor = Color.White
            End If
            If GlobalVariables.intHoseSO2ThresholdTemp <> CType(Me.BarsTable(80 - GlobalVariables.PhotonMenu.LevelStart), mMenuBar).ValueData * 10 Then
                CType(Me.BarsTable(80 - GlobalVariables.PhotonMenu.LevelStart), mMenuBar).TextColor = Color.Red
                Counter += 1
            Else
                CType(Me.BarsTable(80 - GlobalVariables.PhotonMenu.LevelStart), mMenuBar).TextColor = Color.White
            End If
            If GlobalVariables.Zero2ZeroTime / 60 <> CType(Me.BarsTable(73 - GlobalVariables.PhotonMenu.LevelStart), mMenuBar).ValueData Then
                CType(Me.BarsTable(73 - GlobalVariables.PhotonMenu.LevelStart), mMenuBar).TextColor = Color.Red
                Counter += 1
            Else
                CType(Me.BarsTable(73 - GlobalVariables.PhotonMenu.LevelStart), mMenuBar).TextColor = Color.White
            End If
            ' The dryer, before-measurement, off-mode and warming bars exist with handlers only
            ' under level 2 rights, so they are compared only then.
            If GlobalVariables.bolLevel2Pswd Then
                If GlobalVariables.bolDryerRequired Then
                    value = 1
                Else
                    value = 0
                End If
                If CType(Me.BarsTable(82 - GlobalVariables.PhotonMenu.LevelStart), mMenuBar).ValueData <> value Then
                    CType(Me.BarsTable(82 - GlobalVariables.PhotonMenu.LevelStart), mMenuBar).TextColor = Color.Red
                    Counter += 1
                Else
                    CType(Me.BarsTable(82 - GlobalVariables.PhotonMenu.LevelStart), mMenuBar).TextColor = Color.White
                End If
                ' bolTurnOffProgram holds 1 or 0 so it can be compared with the bar's numeric
                ' value.
                Dim bolTurnOffProgram As Double
                If GlobalVariables.Zero2Measure / 60 <> CType(Me.BarsTable(83 - GlobalVariables.PhotonMenu.LevelStart), mMenuBar).ValueData Then
                    CType(Me.BarsTable(83 - GlobalVariables.PhotonMenu.LevelStart), mMenuBar).TextColor = Color.Red
                    Counter += 1
                Else
                    CType(Me.BarsTable(83 - GlobalVariables.PhotonMenu.LevelStart), mMenuBar).TextColor = Color.White
                End If
                If GlobalVariables.TurnOffProgram Then
                    bolTurnOffProgram = 1
                Else
                    bolTurnOffProgram = 0
                End If
                If CType(Me.BarsTable(85 - GlobalVariables.PhotonMenu.LevelStart), mMenuBar).ValueData <> bolTurnOffProgram Then
                    CType(Me.BarsTable(85 - GlobalVariables.PhotonMenu.LevelStart), mMenuBar).TextColor = Color.Red
                    Counter += 1
                Else
                    CType(Me.BarsTable(85 - GlobalVariables.PhotonMenu.LevelStart), mMenuBar).TextColor = Color.White
                End If
                ' Warming mode
                If CType(Me.BarsTable(90 - GlobalVariables.PhotonMenu.LevelStart), mMenuBar).ValueData <> CByte(GlobalVariables.enWarmingMode) Then
                    CType(Me.BarsTable(90 - GlobalVariables.PhotonMenu.LevelStart), mMenuBar).TextColor = Color.Red
                    Counter += 1
                Else
                    CType(Me.BarsTable(90 - GlobalVariables.PhotonMenu.LevelStart), mMenuBar).TextColor = Color.White
                End If
                ' Warming time gap
                If CType(Me.BarsTable(92 - GlobalVariables.PhotonMenu.LevelStart), mMenuBar).ValueData <> GlobalVariables.OffOnGapTime Then
                    CType(Me.BarsTable(92 - GlobalVariables.PhotonMenu.LevelStart), mMenuBar).TextColor = Color.Red
                    Counter += 1
                Else
                    CType(Me.BarsTable(92 - GlobalVariables.PhotonMenu.LevelStart), mMenuBar).TextColor = Color.White
                End If
                'Delta Warming
                If CType(Me.BarsTable(91 - GlobalVariables.PhotonMenu.LevelStart), mMenuBar).ValueData <> GlobalVariables.intDeltaWarmingFactor / 100 Then
                    CType(Me.BarsTable(91 - GlobalVariables.PhotonMenu.LevelStart), mMenuBar).TextColor = Color.Red
                    Counter += 1
                Else
                    CType(Me.BarsTable(91 - GlobalVariables.PhotonMenu.LevelStart), mMenuBar).TextColor = Color.White
                End If
            End If
        ElseIf GlobalVariables.PhotonMenu.LevelNumber = 10 Then
            ' On the temperature sensor level, bars 0 to 3 are compared with the byte values of
            ' the four sensor and probe type settings.
            If CType(Me.BarsTable(0), mMenuBar).ValueData <> CByte(GlobalVariables.MainTgasSens) Then
                CType(Me.BarsTable(0), mMenuBar).TextColor = Color.Red
                Counter += 1
            Else
                CType(Me.BarsTable(0), mMenuBar).TextColor = Color.White
            End If
            If CType(Me.BarsTable(1), mMenuBar).ValueData <> CByte(GlobalVariables.AnalyserProbeType) Then
                CType(Me.BarsTable(1), mMenuBar).TextColor = Color.Red
                Counter += 1
            Else
                CType(Me.BarsTable(1), mMenuBar).TextColor = Color.White
            End If
            If CType(Me.BarsTable(2), mMenuBar).ValueData <> CByte(GlobalVariables.DryerProbeType) Then
                CType(Me.BarsTable(2), mMenuBar).TextColor = Color.Red
                Counter += 1
            Else
                CType(Me.BarsTable(2), mMenuBar).TextColor = Color.White
            End If
            If CType(Me.BarsTable(3), mMenuBar).ValueData <> CByte(GlobalVariables.MainTambSens) Then
                CType(Me.BarsTable(3), mMenuBar).TextColor = Color.Red
                Counter += 1
            Else
                CType(Me.BarsTable(3), mMenuBar).TextColor = Color.White
            End If
        End If

        ' The save button reflects the whole level, not just the last edit: it hides again once
        ' every bar is back to its stored value.
        If Counter > 0 Then
            Me.NavigationBar.ShowSaveButton()
        Else
            Me.NavigationBar.HideSaveButton()
        End If
    End Sub
#End Region

#Region " Change demo mode "
    Private Sub ChangeDemoMode(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim ClickedBar As mMenuBar
        ClickedBar = CType(sender, mMenuBar)
        ' Toggles demo mode between 0 and 1; SaveServiceSettings applies it through SetTestmode
        ' only when it differs from TestMode.
        If ClickedBar.ValueData = 0 Then
            ClickedBar.ValueData = 1
            ClickedBar.ValueText = GlobalVariables.arrLang("txtYes")
        Else
            ClickedBar.ValueData = 0
            ClickedBar.ValueText = GlobalVariables.arrLang("txtNo")
        End If
        ClickedBar.ResetBar()
        Call ShowHideSaveButton()
    End Sub

#End Region

#Region " Change off mode "
    Private Sub ChangeOffMode(ByVal sender As Object, ByVal e As EventArgs) 'GlobalVariables.bolOffMode
        Dim ClickedBar As mMenuBar
        ClickedBar = CType(sender, mMenuBar)
        ' Toggles between 1 and 0. SaveServiceSettings saves it as SET_F12REACTION and sets
        ' TurnOffProgram from it.
        If ClickedBar.ValueData = 0 Then
            ClickedBar.ValueData = 1
            ClickedBar.ValueText = GlobalVariables.arrLang("mMenuStr_071")
        Else
            ClickedBar.ValueData = 0
            ClickedBar.ValueText = GlobalVariables.arrLang("mMenuStr_072")
        End If
        ClickedBar.ResetBar()
        Call ShowHideSaveButton()
    End Sub

#End Region

#Region " Change equations lambda "
    ''' <summary>
    ''' Unlike the other level settings, this takes effect at once. Both the global and the database
    ''' are updated on each click, and no save button is involved. ValueData 0 switches to the O2
    ''' formula and shows 1, and the reverse switches to the CO2 formula.
    ''' </summary>
    Private Sub ChangeLambdaEquation(ByVal sender As Object, ByVal e As EventArgs) 'GlobalVariables.LambdaEquationType
        Dim ClickedBar As mMenuBar
        ClickedBar = CType(sender, mMenuBar)
        If ClickedBar.ValueData = 0 Then
            GlobalVariables.LambdaEquationType = Constans.LambdaCompute.BY_O2
            ClickedBar.ValueData = 1
            ClickedBar.ValueText = GlobalVariables.arrLang("mMenuStr_139")
        Else
            GlobalVariables.LambdaEquationType = Constans.LambdaCompute.BY_CO2
            ClickedBar.ValueData = 0
            ClickedBar.ValueText = GlobalVariables.arrLang("mMenuStr_138")
        End If
        ClickedBar.ResetBar()
        ' The formula is stored as its byte value in quotes on the settings row SET_ID=1.
        clsDataBase.mSaveRecord(clsDataBase.TableName.Settings, "SET_LAMBDA_EQUATION", "'" & CByte(GlobalVariables.LambdaEquationType) & "'", "SET_ID=1")
    End Sub

#End Region

#Region " Advanced settings save to DB "
    ''' <summary>
    ''' Writes the advanced settings bar by bar, each with its own mSaveRecord call. Each global is
    ''' set before its record is written, and the write results are not checked. Bars read only
    ''' under level 2 rights keep their stored values otherwise.
    ''' </summary>
    Private Sub SaveServiceSettings() 'Nothing out
        Dim temp As String
        'Test mode. If Testmode is true then ofcourse red constant box is marked
        temp = ""
        ' Demo mode is written as an unquoted 0 or 1. SetTestmode is called only when the mode
        ' actually changes. Demo mode and the Pitot factor are level 2 bars.
        If GlobalVariables.bolLevel2Pswd Then
            If CType(Me.BarsTable(86 - GlobalVariables.PhotonMenu.LevelStart), mMenuBar).ValueData = 1 Then
                If GlobalVariables.TestMode = False Then Call SetTestmode(True)
                temp = temp & CStr(1)
            Else
                If GlobalVariables.TestMode = True Then Call SetTestmode(False)
                temp = temp & CStr(0)
            End If
            clsDataBase.mSaveRecord(clsDataBase.TableName.Settings, "SET_DEMO_MODE", (temp), "SET_ID=1")

            ' Pitot correction
            GlobalVariables.intPitotCorr = CInt(CType(Me.BarsTable(87 - GlobalVariables.PhotonMenu.LevelStart), mMenuBar).ValueData * 1000)
            GlobalVariables.PitotFactor = CType(Me.BarsTable(87 - GlobalVariables.PhotonMenu.LevelStart), mMenuBar).ValueData
            temp = "'" & CStr(GlobalVariables.intPitotCorr) & "'"
            clsDataBase.mSaveRecord(clsDataBase.TableName.Settings, "SET_PITOT_FACTOR", (temp), "SET_ID=1")
        End If

        'Zeroing time
        temp = ""
        ' Minutes become seconds: a bar of 5 stores 300 in the time-cycle row T_ID = 1.
        GlobalVariables.ZeroingTime = CType(CType(Me.BarsTable(72 - GlobalVariables.PhotonMenu.LevelStart), mMenuBar).ValueData * 60, Integer)
        temp = temp & CStr(GlobalVariables.ZeroingTime)
        clsDataBase.mSaveRecord(clsDataBase.TableName.TimeCycle, "T_ZEROING_TIME", temp, "T_ID = 1")

        'Cooler 1 max. temperature
        GlobalVariables.intCooler1ThresholdTemp = CInt(CType(Me.BarsTable(77 - GlobalVariables.PhotonMenu.LevelStart), mMenuBar).ValueData * 10)
        temp = "'" & CStr(GlobalVariables.intCooler1ThresholdTemp) & "'"
        clsDataBase.mSaveRecord(clsDataBase.TableName.Settings, "SET_COLLER1_THRESHOLD_TEMP", (temp), "SET_ID=1")

        'Hose min. temperature
        GlobalVariables.intHoseThresholdTemp = CInt(CType(Me.BarsTable(79 - GlobalVariables.PhotonMenu.LevelStart), mMenuBar).ValueData * 10)
        temp = "'" & CStr(GlobalVariables.intHoseThresholdTemp) & "'"
        clsDataBase.mSaveRecord(clsDataBase.TableName.Settings, "SET_HOSE_THRESHOLD_TEMP", (temp), "SET_ID=1")

        'Hose SO2 min. temperature
        GlobalVariables.intHoseSO2ThresholdTemp = CInt(CType(Me.BarsTable(80 - GlobalVariables.PhotonMenu.LevelStart), mMenuBar).ValueData * 10)
        temp = "'" & CStr(GlobalVariables.intHoseSO2ThresholdTemp) & "'"
        clsDataBase.mSaveRecord(clsDataBase.TableName.Settings, "SET_HOSE_SO2_THRESHOLD_TEMP", (temp), "SET_ID=1")

        If GlobalVariables.bolLevel2Pswd Then
            temp = ""
            'Dryer required ("temperature regulation")
            If CType(Me.BarsTable(82 - GlobalVariables.PhotonMenu.LevelStart), mMenuBar).ValueData = 1 Then
                GlobalVariables.bolDryerRequired = True
                temp = temp & CStr(1) & ", "
            Else
                GlobalVariables.bolDryerRequired = False
                temp = temp & CStr(0) & ", "
            End If
            If CType(Me.BarsTable(85 - GlobalVariables.PhotonMenu.LevelStart), mMenuBar).ValueData = 1 Then
                temp = temp & CStr(1)
                GlobalVariables.TurnOffProgram = True
            Else
                temp = temp & CStr(0)
                GlobalVariables.TurnOffProgram = False
            End If
            clsDataBase.mSaveRecord(clsDataBase.TableName.Settings, "SET_DRYER_REQUIRED, SET_F12REACTION", (temp), "SET_ID=1")
        End If
            '
            temp = ""
            'Zero 2 zero time
            GlobalVariables.Zero2ZeroTime = CType(CType(Me.BarsTable(73 - GlobalVariables.PhotonMenu.LevelStart), mMenuBar).ValueData * 60, Integer)
            ' Zero2ZeroTime comes from bar 73 in minutes ×60. Without level 2 rights, Zero2Measure
            ' keeps its current value and is written back unchanged alongside it.
            temp = GlobalVariables.Zero2ZeroTime.ToString & ", "
            'Zeroing time                        
            If GlobalVariables.bolLevel2Pswd Then GlobalVariables.Zero2Measure = CType(CType(Me.BarsTable(83 - GlobalVariables.PhotonMenu.LevelStart), mMenuBar).ValueData * 60, Integer)
            temp = temp & CStr(GlobalVariables.Zero2Measure)
            clsDataBase.mSaveRecord(clsDataBase.TableName.TimeCycle, "T_ZERO2ZERO, T_BEFORE_MEASUREMENT_TIME", (temp), "T_ID = 1")

        ' The warming mode is set to CPU just before the Select, so the CPU branch runs and
        ' intWarmingStarted is cleared.
        If GlobalVariables.bolLevel2Pswd Then
            'Warming mode (CPU by default)
            GlobalVariables.enWarmingMode = Constans.WarmingMode.CPU
            '
            Select Case GlobalVariables.enWarmingMode
                Case Constans.WarmingMode.CPU
                    GlobalVariables.intWarmingStarted = 0
                Case Else
                    ' Set start counter , repeat warming
                    GlobalVariables.intWarmingStarted = GlobalVariables.SecondsCounter
            End Select
        End If
            '
            'Leakage delays
            temp = ""
            ' The leakage times are stored in seconds as entered and the pressure drop ×10; all
            ' three go into one quoted record.
            GlobalVariables.LeakageTestDelayTime = CType(CType(Me.BarsTable(74 - GlobalVariables.PhotonMenu.LevelStart), mMenuBar).ValueData, Integer)
            temp = "'" & GlobalVariables.LeakageTestDelayTime.ToString & "'"
            '
            'leakage time
            GlobalVariables.LeakageTestDurationTime = CType(CType(Me.BarsTable(75 - GlobalVariables.PhotonMenu.LevelStart), mMenuBar).ValueData, Integer)
            temp = temp & ",'" & GlobalVariables.LeakageTestDurationTime.ToString & "'"

            'leakage Pdrop
            GlobalVariables.MaxLeakageTestPressDrop = CType(CType(Me.BarsTable(76 - GlobalVariables.PhotonMenu.LevelStart), mMenuBar).ValueData * 10, Integer)
            temp = temp & ",'" & GlobalVariables.MaxLeakageTestPressDrop.ToString & "'"

            clsDataBase.mSaveRecord(clsDataBase.TableName.Settings, "SET_LEAKAGE_TEST_DELAY, SET_LEAKAGE_TEST_TIME, SET_LEAKAGE_TEST_DROP", (temp), "SET_ID=1")
    End Sub

    ''' <summary>
    ''' Saves, whitens every bar, and hides the save button through the clicked button's parent.
    ''' Unlike the other two save handlers, it does not call BarsRefresh.
    ''' </summary>
    Private Sub SaveServiceSettingsToDB(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim btnSave As mGraphicButton
        Dim NavigationBar As mNavigationBar
        '
        Call Me.SaveServiceSettings()
        Call RestoreColor()
        btnSave = CType(sender, mGraphicButton)
        NavigationBar = CType(btnSave.Parent, mNavigationBar)
        NavigationBar.HideSaveButton()
    End Sub

#End Region

#Region " Show temp form "
    ''' <summary>
    ''' Only shows an info message after closing the previous bar's extras.
    ''' </summary>
    Private Sub ShowTempForm(ByVal sender As Object, ByVal e As EventArgs)
        Dim ClickedBar As mMenuBar
        '
        ClickedBar = CType(sender, mMenuBar)
        Call DeselectLastBar(ClickedBar.Number)
        '
        MyMsgBox(cDecisionIco.INFO, GlobalVariables.arrLang("mMenuStr_033"), GlobalVariables.arrLang("frmEx_001"))
    End Sub

#End Region

#Region " Show Company Select form "
    ''' <summary>
    ''' Keeps the old home company ID and shows the firm selector with this form's name and the
    ''' current ID. After it closes, if DataCollection is set, its C_ID becomes the home company and
    ''' is saved. When the ID changed, the old company's C_TYPE is set to 0 and the new one's to 1,
    ''' so one company is marked. Write failures only go to the debug output.
    ''' </summary>
    Public Sub ShowCompanyForm(ByVal sender As Object, ByVal e As EventArgs)
        '================================================================================
        Dim tempCID As Integer
        Dim frmIncr As frmFirmSelect
        Dim bolSaved As Boolean
        '================================================================================
        '
        tempCID = GlobalVariables.HomeCompanyID
        frmIncr = New frmFirmSelect
        '
        frmIncr.Owner = Me
        frmIncr.TopMost = True
        frmIncr.BringToFront()
        frmIncr.ShowDialog(Me.Name, GlobalVariables.HomeCompanyID, True)
        frmIncr.Dispose()
        '
        Me.TopMost = True
        '
        If Me.DataCollection IsNot Nothing Then
            GlobalVariables.HomeCompanyID = CInt(Me.DataCollection.Item("C_ID"))
            'Update data base:
            bolSaved = clsDataBase.mSaveRecord(clsDataBase.TableName.Settings, "SET_HOME_COMPANY", GlobalVariables.HomeCompanyID.ToString, "SET_ID=1")
            If Not bolSaved Then Debug.WriteLine("Bład zapisu do bazy: SET_HOME_COMPANY")
            If (tempCID <> GlobalVariables.HomeCompanyID) Then
                bolSaved = clsDataBase.mSaveRecord(clsDataBase.TableName.Company, "C_TYPE", "0", "C_ID= " & tempCID.ToString)
                bolSaved = bolSaved And clsDataBase.mSaveRecord(clsDataBase.TableName.Company, "C_TYPE", "1", "C_ID= " & GlobalVariables.HomeCompanyID.ToString)
            End If
            If Not bolSaved Then Debug.WriteLine("Bład zapisu do bazy: C_TYPE")
        End If

        Call BarsRefresh()

    End Sub

#End Region

#Region " Show Object Select form "
    Private Sub ShowObjectForm(ByVal sender As Object, ByVal e As EventArgs)
        '================================================================================
        Dim ObjectId As Integer
        '================================================================================
        '
        ObjectId = GlobalVariables.ActiveObjectID
        ' The selector is kept in GlobalVariables.ObjectSelect while it is open and disposed
        ' afterwards.
        GlobalVariables.ObjectSelect = New frmObjectSelect
        '
        GlobalVariables.ObjectSelect.TopMost = True
        GlobalVariables.ObjectSelect.BringToFront()
        GlobalVariables.ObjectSelect.ShowDialog(True)
        GlobalVariables.ObjectSelect.Dispose()
        '
        If Not ObjectId = GlobalVariables.ActiveObjectID Then 'jesli jest nowy ObjectID
            'Update data base:
            clsDataBase.mSaveRecord(clsDataBase.TableName.Settings, "SET_ACTIVE_OBJECT", GlobalVariables.ActiveObjectID.ToString, "SET_ID=1")
            'spytac sie usera czy synchronizowac biezace paliwo z paliwem z active object
            Dim ActualFuelName As String
            Dim ObjectDefaultFuelID As Integer
            Dim ObjectDefaultFuelName As String
            'current fuel name
            ActualFuelName = FuelName(clsDataBase.mGetField(clsDataBase.TableName.Fuel, "F_NAME", "F_ID = " & GlobalVariables.ActiveFuelID.ToString, ""))
            'default fuel name for active object
            ObjectDefaultFuelID = CInt(clsDataBase.mGetField(clsDataBase.TableName.Object_tab, "O_FUEL_NAME", "O_ID=" & GlobalVariables.ActiveObjectID.ToString, ""))
            ObjectDefaultFuelName = FuelName(clsDataBase.mGetField(clsDataBase.TableName.Fuel, "F_NAME", "F_ID = " & ObjectDefaultFuelID.ToString, ""))
            'spytac sie usera czy chce zmienic;
            If QuestionBoxYN(GlobalVariables.arrLang("mMenuStr_033"), GlobalVariables.arrLang("mDecision_073") & vbCrLf & ActualFuelName & vbCrLf & GlobalVariables.arrLang("mDecision_074") & vbCrLf & ObjectDefaultFuelName) = Constans.Answer.YES Then
                GlobalVariables.ActiveFuelID = ObjectDefaultFuelID
                Call Synchronize02Level()
                clsDataBase.mSaveRecord(clsDataBase.TableName.Settings, "SET_ACTIVE_FUEL", GlobalVariables.ActiveFuelID, "SET_ID=1")
            End If
            'Active fuells add for delayed cyclic
            SynchronizeClientCompany()
        End If
        Call BarsRefresh()
    End Sub

#End Region

#Region " Show Snapshot "
    Private Sub SnapShotClick(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The navigation button takes the snapshot with the "device" target; the PrintScreen key
        ' uses "pendrive".
        Call SnapShot("device", Nothing)
    End Sub

#End Region

#Region " Print screnn from file "
    ''' <summary>
    ''' Only shows an info message after closing the previous bar's extras.
    ''' </summary>
    Private Sub PrintFromFile(ByVal sender As Object, ByVal e As EventArgs)
        Dim ClickedBar As mMenuBar
        '
        ClickedBar = CType(sender, mMenuBar)
        Call DeselectLastBar(ClickedBar.Number)
        '
        MyMsgBox(cDecisionIco.INFO, GlobalVariables.arrLang("mMenuStr_033"), GlobalVariables.arrLang("frmEx_001"))
    End Sub

#End Region

#Region " Print screen"
    Private Sub PrintSnapShot(ByVal sender As Object, ByVal e As EventArgs)
        Call PrintOut(Constans.FileType.Tmpl_Printscreen, 0)
    End Sub

#End Region

#Region " Print Results "
    Private Sub PrintResults(ByVal sender As Object, ByVal e As EventArgs)
        ' Uses PrintOutIxralor when it is connected or configured; otherwise it prints with the
        ' results template.
        If clsComIxralor.bolIxralorConnected Or GlobalVariables.bolIsIxralor Then
            'ixralor, small handheld printer
            PrintOutIxralor()
        Else
            PrintOut(Constans.FileType.Tmpl_Results, 0)
        End If
    End Sub

#End Region

#Region " Refresh and close menu "
    ''' <summary>
    ''' Bars still in SingleClicked state are skipped, so a bar being edited keeps its text. Every
    ''' other bar gets its name back from OptionsNames and is redrawn.
    ''' </summary>
    Public Sub MenuRefresh()
        Dim BarNumber As Integer
        For BarNumber = 0 To GlobalVariables.PhotonMenu.LevelOptions - 1
            If Me.BarsTable(BarNumber).SingleClicked = True Then Continue For
            Me.BarsTable(BarNumber).Text = GlobalVariables.PhotonMenu.OptionsNames(BarNumber)
            Me.BarsTable(BarNumber).BarRefresh()
        Next
        GlobalVariables.StatusBar.Text = GlobalVariables.PhotonMenu.LevelName
    End Sub
    '
    Public Sub BarsRefresh()
        ' Redraws every bar of the level without touching its text; Show, BackupDataBase and the
        ' company and object dialogs call it after values may have changed.
        Dim BarNumber As Integer
        For BarNumber = 0 To GlobalVariables.PhotonMenu.LevelOptions - 1
            Me.BarsTable(BarNumber).BarRefresh()
        Next
    End Sub

    ''' <summary>
    ''' Resets to the root and hides the menu, then puts focus and z-order back on the main form.
    ''' </summary>
    Public Sub CloseMenu(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Reset and close menu
        Call ResetAndCloseMenu()
        GlobalVariables.MainForm.Focus()
        GlobalVariables.MainForm.BringToFront()
    End Sub
    Private Sub ResetAndCloseMenu()
        ' Rebuilds the root only when another level is shown, so closing from the root does not
        ' recreate the bars.
        If GlobalVariables.PhotonMenu.LevelNumber <> 0 Then Call SetMenuOnPosition(0)
        Call Hide()
    End Sub
#End Region

#Region " Select Operator Click "
    Private Sub SelectOperatorClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim ClickerBar As mMenuBar
        ' Clicked bar
        Call SelectOperator()
        ClickerBar = CType(sender, mMenuBar)
        ' Refresh current bar
        ClickerBar.BarRefresh()
    End Sub

#End Region

#Region " Save/Load Settings from/to DataBase "
    ''' <summary>
    ''' Saves the settings level, whitens and redraws the bars, then hides the save button through
    ''' the clicked button's parent.
    ''' </summary>
    Private Sub SaveSettingsToDataBase(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim btnSave As mGraphicButton
        Dim NavigationBar As mNavigationBar
        '
        Call Me.SaveSettings()
        Call RestoreColor()
        Call BarsRefresh()
        btnSave = CType(sender, mGraphicButton)
        NavigationBar = CType(btnSave.Parent, mNavigationBar)
        NavigationBar.HideSaveButton()
    End Sub
    ''' <summary>
    ''' Bar 1 goes to SET_TAVR on the settings row. Bars 2 to 6, followed by the current O2 and NO
    ''' sources, go to the operator's person-settings row. The column order in the statement matches
    ''' that value order. Each set of globals changes only if its own write succeeds.
    ''' </summary>
    Private Sub SaveSettings()
        Dim tmpSSSettings As String
        Dim bolTmp As Boolean
        Dim temp As Integer

        ' Save to DB
        tmpSSSettings = Me.BarsTable(2).ValueData.ToString() & ", " & Me.BarsTable(3).ValueData.ToString() & ", " & Me.BarsTable(4).ValueData.ToString() & ", " & _
                        Me.BarsTable(5).ValueData.ToString() & ", " & Me.BarsTable(6).ValueData.ToString() & ", " & GlobalVariables.O2LevelSource.ToString() & ", " & GlobalVariables.NOinNOxSource.ToString()

        '
        bolTmp = clsDataBase.mSaveRecord(clsDataBase.TableName.Settings, "SET_TAVR", Me.BarsTable(1).ValueData.ToString(), "SET_ID=1")
        '
        If bolTmp = True Then
            GlobalVariables.AVRtime = CInt(Me.BarsTable(1).ValueData)
            Debug.WriteLine("Zapisano poprawnie AVRTime")
        End If
        ' The person-settings row is found through P_SETTINGS of the active user, not through the
        ' user ID itself.
        temp = CInt(clsDataBase.mGetField(clsDataBase.TableName.Person, "P_SETTINGS", "P_ID = " & GlobalVariables.ActiveUserID.ToString, ""))
        bolTmp = clsDataBase.mSaveRecord(clsDataBase.TableName.PersonSettings, "PS_NO_IN_NOX, PS_O2_REL, PS_TEMP_UNIT, PS_PRESS_ATM_UNIT, PS_PRESS_DIFF_UNIT, PS_O2_SOURCE, PS_NO_IN_NOX_SOURCE", tmpSSSettings, "PS_ID=" & temp.ToString)
        'Update
        If bolTmp = True Then
            GlobalVariables.NOinNOx = CByte(Me.BarsTable(2).ValueData)
            GlobalVariables.O2Level = CByte(Me.BarsTable(3).ValueData)
            GlobalVariables.UnitTemp = CType(Me.BarsTable(4).ValueData, Constans.UnitSS)
            GlobalVariables.UnitPressAtm = CType(Me.BarsTable(5).ValueData, Constans.UnitSS)
            GlobalVariables.UnitPressDiff = CType(Me.BarsTable(6).ValueData, Constans.UnitSS)
            ' The measurement buffers are reparameterised only when they exist.
            If GlobalVariables.pBuffers IsNot Nothing Then GlobalVariables.pBuffers.SetParameters(255, 255.0!, 255, 255.0!, 255.0!, 255.0!)
            If GlobalVariables.pBuffers_tmp IsNot Nothing Then GlobalVariables.pBuffers_tmp.SetParameters(255, 255.0!, 255, 255.0!, 255.0!, 255.0!)
        End If
    End Sub

    Private Sub LoadSettingsFromDataBase(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Call LoadSettings()
    End Sub

#End Region

    Public Sub ShowFuelEditor(ByVal sender As Object, ByVal e As EventArgs)
        ' After the fuel editor closes, both fuel lists are rebuilt with force: the editor level
        ' 15 first and the active-fuel level 29 last.
        Call ShowFuelEditorViewer(0, True)
        ReloadMenu(15, True, GlobalVariables.arrLang("mDecision_065"), GlobalVariables.arrLang("mDecision_062"))
        ReloadMenu(29, True, GlobalVariables.arrLang("mDecision_065"), GlobalVariables.arrLang("mDecision_062")) 'Reading fuels list editor
    End Sub

#Region " Restore measured gas and temperature color to white "
    Private Sub RestoreColor()
        Dim BarNumber As Integer
        ' Sets every bar's text color back to white, used after a save when nothing is pending any
        ' more.
        For BarNumber = 0 To GlobalVariables.PhotonMenu.LevelOptions - 1
            Me.BarsTable(BarNumber).TextColor = Color.White
        Next
    End Sub
#End Region

#Region " Restore sensors memory "
    Private Sub RestoreSensorsMemory(ByVal sender As Object, ByVal e As EventArgs)
        Dim ClickedBar As mMenuBar

        ClickedBar = CType(sender, mMenuBar)
        ' The slot comes from the bar's ValueData and is passed to the thread through int_Slot.
        int_Slot = CInt(ClickedBar.ValueData)
        '
        Dim restoreThread As System.Threading.Thread = New System.Threading.Thread(AddressOf Me.RestoreSensorsMemory_th)
        restoreThread.Start()
    End Sub

    ''' <summary>
    ''' Restores a module from flash_&lt;serial&gt;_&lt;name&gt;.bin. Slot 0 with a 256-byte file is
    ''' written to the CPU work area in 16 blocks of 16 bytes. A higher slot with a 4096-byte file
    ''' is written to EEPROM 4 bytes at a time. Files of any other size write nothing. Each path
    ''' restarts the module afterwards, and only IO errors are caught.
    ''' </summary>
    Private Sub RestoreSensorsMemory_th()
        Dim dbArray() As Byte
        Dim fsDataFlash As System.IO.FileStream = Nothing
        Dim bwDataFlash As System.IO.BinaryReader = Nothing
        Dim _strDestination_path As String
        Dim fiDestinaionDir As System.IO.FileInfo
        Dim dlgProgress As mDecisionWindow
        '
        dlgProgress = Nothing
        dlgProgress = New mDecisionWindow(cDecisionWindow.PROGRESS, cDecisionIco.SANDGLASS, GlobalVariables.arrLang("mDecision_121"), GlobalVariables.arrLang("mDecision_124"), False, clsLabel2.TextAlignType.MiddleCenter, Nothing, Nothing)
        dlgProgress.BringToFront()
        dlgProgress.TopMost = True
        dlgProgress.ProgressMin = 0
        dlgProgress.Show()
        dlgProgress.Refresh()
        '
        Try
            ' Get destination directory for selected module
            _strDestination_path = strData_Flash_Path & "flash_" & GlobalVariables.Modules(int_Slot).SerialNo & "_" & GlobalVariables.Modules(int_Slot).Name & ".bin"
            fiDestinaionDir = New System.IO.FileInfo(_strDestination_path)
            ' Exit Sub inside Try still runs Finally, so the progress window closes even when no
            ' backup file exists.
            If fiDestinaionDir.Exists = False Then Exit Sub
            '
            _strDestination_path = strData_Flash_Path & "flash_" & GlobalVariables.Modules(int_Slot).SerialNo & "_" & GlobalVariables.Modules(int_Slot).Name & ".bin"
            fsDataFlash = New System.IO.FileStream(_strDestination_path, System.IO.FileMode.Open, System.IO.FileAccess.Read)
            bwDataFlash = New System.IO.BinaryReader(fsDataFlash)
            '
            If int_Slot = 0 And fiDestinaionDir.Length = 256 Then 'backup cpu
                dlgProgress.ProgressMax = 16
                dlgProgress.WindowText = GlobalVariables.arrLang("mDecision_124") & vbCrLf & "(CPU)"
                For StringCounter As Integer = 0 To &HFF Step 16
                    dbArray = bwDataFlash.ReadBytes(16)
                    If dbArray.Length > 0 Then
                        ' The CPU memory is unlocked again before each 16-byte write.
                        GlobalVariables.pCom.CPU_UnlockMem(True, Nothing)
                        GlobalVariables.pCom.CPU_Save16B(clsCom.CPU_MemType.WorkArea, CByte(StringCounter Mod (&H100)), StringCounter / &H100, dbArray, True, Nothing)
                        dlgProgress.ProgressValue += 1
                    End If
                Next StringCounter
                GlobalVariables.pCom.Restart_Sens(CByte(int_Slot), True, Nothing)
            ElseIf int_Slot > 0 And fiDestinaionDir.Length = 4096 Then
                dlgProgress.ProgressMax = 1024
                dlgProgress.WindowText = GlobalVariables.arrLang("mDecision_124") & vbCrLf & "(" & GlobalVariables.Modules(int_Slot).Name & ")"
                ' ReadBytes returns an empty array at end of file, so steps past the last of the
                ' 1024 four-byte chunks write nothing.
                For StringCounter As Integer = 0 To 1024
                    dbArray = bwDataFlash.ReadBytes(4)
                    If dbArray.Length > 0 Then
                        GlobalVariables.pCom.Save4BToEE(CByte(int_Slot), StringCounter, dbArray, clsCom.TRANSMISSION_ROUTE.CS3_IR_CPU, True, Nothing)
                        dlgProgress.ProgressValue += 1
                    End If
                Next StringCounter
                GlobalVariables.pCom.Restart_Sens(CByte(int_Slot), True, Nothing)
            End If
            '
        Catch exIO As System.IO.IOException
            ' Error occured ... 
        Finally
            If Not fsDataFlash Is Nothing Then fsDataFlash.Close()
            If Not bwDataFlash Is Nothing Then bwDataFlash.Close()
            '
            If Not dlgProgress Is Nothing Then
                dlgProgress.Close()
            End If
        End Try
    End Sub
#End Region

    Public Sub DummySub(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim ClickedBar As mMenuBar
        'reset zaznaczenia paska i odświeżenie wszystkich aby pokazało prawidłowe wartości (Np. turn off pgr)
        ClickedBar = CType(sender, mMenuBar)
        ' Clears the bar's selection and redraws all bars, so dependent values shown elsewhere are
        ' current.
        ClickedBar.ResetBar()
        Call BarsRefresh()
    End Sub

#Region "Inputs handling"

    Private Sub mMenu_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.GotFocus
        strScreenName = "scr_Menu"
    End Sub

    Private Sub mMenu_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        Select Case e.KeyCode

            Case Keys.Snapshot

                ' The PrintScreen key saves a snapshot with the "pendrive" target; any other key
                ' is ignored here.
                Call SnapShot("pendrive", Nothing)

            Case Else

        End Select

    End Sub

#End Region

End Class
