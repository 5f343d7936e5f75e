' Runs the main full-screen form of the device program and the background loop that drives it.
' TimTick polls every 125 ms, counts wall-clock seconds and steps a slot number from 1 to 16,
' handing each slot's work item to the thread pool through RunTimerCycle. A bit per slot in
' intBusyThreads, guarded by busyLock, stops a slot from being queued again until its TimCycle
' handler clears that bit. Work that touches controls is passed to the form's thread with Invoke
' or BeginInvoke. When the form gains focus it closes the splash and picks an operator, and a
' confirmed shutdown is carried out step by step inside TimTick before the loop ends and the
' application exits.
Option Strict Off
Option Explicit On
Imports System
Imports Microsoft.Win32
Imports System.Collections
Imports System.Threading
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmMain
    Inherits Form

    Friend displaysScr1() As clsResDisplay
    Friend displaysScr2() As clsResDisplay
    Friend PramInfoCnt As Byte
    Dim MsgWin As WinMessage
    Dim intNowSecond As Integer
    Dim LogRecNumber As Integer
    Dim bolFirstZeroing As Boolean
    Dim activeScheme As Colors_Scheme
    Dim bolStatusBarDown As Boolean
    ''' <summary>
    ''' Splash window run by showSplash in its own message loop; closed from MainForm_GotFocus
    ''' through _dlgClose.
    ''' </summary>
    Dim _splashScr As frmSplashScr
    ''' <summary>
    ''' Set in frmMain_Load so the next MainForm_GotFocus closes the splash once, then cleared
    ''' there.
    ''' </summary>
    Dim _closeSplash As Boolean
    ''' <summary>
    ''' Delegate bound to the splash's Close, so another thread can Invoke it on the splash's own
    ''' thread.
    ''' </summary>
    Dim _dlgClose As Dlg_NoArgs
    Public int_IrResult As Integer
    ''' <summary>
    ''' Work items indexed by slot number 1 to 16; RunTimerCycle queues arrTW(cycle), and bit
    ''' 2^cycle of intBusyThreads marks it as running.
    ''' </summary>
    Private arrTW() As System.Threading.WaitCallback
    Private intResultThCnt As Integer
    ''' <summary>
    ''' Lock object that makes the test-and-set in RunTimerCycle and the clear in ClearBusyBit
    ''' atomic with respect to each other.
    ''' </summary>
    Private ReadOnly busyLock As New Object

    Private iNextTempChange As Integer
    ''' <summary>
    ''' Twenty minutes expressed in seconds, so 1200.
    ''' </summary>
    Const OVER_HEATING_TIME As Integer = 20 * 60
    Private iNextPWM As Byte
    Dim timStart As Integer
    Dim timStop As Integer
    Dim intWarmedUpCnt As Integer


    Public Shared Sub Main()
        ' Starts the message loop on the form's default instance; the call returns only after that
        ' form has closed.
        Application.Run(frmMain)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Forwards only to the base Form; this class frees nothing of its own here.
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.SuspendLayout()
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(113, Byte), Integer), CType(CType(147, Byte), Integer), CType(CType(174, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(640, 480)
        Me.ControlBox = False
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmMain"
        Me.Text = "mPhoton_S"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.ResumeLayout(False)

    End Sub

    ''' <summary>
    ''' Packs the running assembly version into one integer and compares it with the newest row of
    ''' the Upgrades table, adding a new row whenever the two differ or the table has no rows.
    ''' </summary>
    Private Sub CheckFirmwareVersion()
        Dim rcovFirmUp As Collection
        Dim bolFirstUpdate As Boolean
        Dim intCurrentFirmware As Integer
        Dim intPreviousFirmware As Integer
        rcovFirmUp = clsDataBase.mGetRecord(clsDataBase.TableName.Upgrades, "*", "", "UP_ID DESC")
        intCurrentFirmware = Reflection.Assembly.GetExecutingAssembly.GetName.Version.Major * 1000
        intCurrentFirmware = intCurrentFirmware + Reflection.Assembly.GetExecutingAssembly.GetName.Version.Minor * 100
        intCurrentFirmware = intCurrentFirmware + Reflection.Assembly.GetExecutingAssembly.GetName.Version.Build * 10
        intCurrentFirmware = intCurrentFirmware + Reflection.Assembly.GetExecutingAssembly.GetName.Version.Revision
        ' A Nothing result is treated as the first run; previous is set equal to current so the
        ' stored row shows no change.
        If rcovFirmUp IsNot Nothing Then
            intPreviousFirmware = CType(rcovFirmUp("UP_CURRENT"), Integer)
        Else
            bolFirstUpdate = True
            intPreviousFirmware = intCurrentFirmware
        End If
        ' On the first run bolFirstUpdate forces the insert even though previous equals current;
        ' no message is shown then, because rcovFirmUp is Nothing.
        If intPreviousFirmware <> intCurrentFirmware Or bolFirstUpdate Then
            If rcovFirmUp IsNot Nothing Then
                MyMsgBox(cDecisionIco.EXCLAMATION, CStr(arrLang.Item("frmMain_016")), CStr(arrLang.Item("frmMain_017")))
            End If
            ' The new row records the current version as UP_CURRENT, so on the next start the
            ' comparison matches and nothing is added.
            clsDataBase.mAddRecord(clsDataBase.TableName.Upgrades, "UP_PREVIOUS, UP_CURRENT,UP_UPDATE_TYPE", intPreviousFirmware & "," & intCurrentFirmware & ",0")
        End If
    End Sub

    ''' <summary>
    ''' Shows the mouse cursor only when an active driver whose Name begins with "HID" is found,
    ''' then arms the splash close, the restart deadline and the timer loop.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As EventArgs)
        Dim dkTouch As RegistryKey
        Dim mydkey As RegistryKey
        Dim NazwaUrzadzenia As Object
        ' Opened read-only (False); each subkey is closed right after its Name value is read.
        dkTouch = Registry.LocalMachine.OpenSubKey("Drivers\Active", False)
        Dim subKeyNames() As String = dkTouch.GetSubKeyNames()
        For i As Integer = 0 To subKeyNames.Length - 1
            mydkey = dkTouch.OpenSubKey(subKeyNames(i))
            NazwaUrzadzenia = mydkey.GetValue("Name")
            mydkey.Close()
            If NazwaUrzadzenia IsNot Nothing Then
                If NazwaUrzadzenia.ToString.StartsWith("HID") Then
                    System.Windows.Forms.Cursor.Show()
                    ' One matching driver is enough; the scan stops at the first hit.
                    Exit For
                End If
            End If
        Next
        dkTouch.Close()

        _closeSplash = True

        StatusBar.ShowQuickMenuIco()


        ' NextRestartTime is restartTime minutes after start; AllowRestart compares it with the
        ' end of the current work phase.
        startDate = DateTime.Now()
        NextRestartTime = startDate.AddMinutes(restartTime)
        ' Until this is True, TimTick only counts seconds and sleeps; it dispatches no slots and
        ' does not handle shutdown.
        bolTimerEnabled = True

        ' The shutdown sequence in TimTick sends this call with 0 as the first argument, and
        ' ShowShutDownWnd sends 2 again when shutdown is declined.
        pCom.PC104_PowerLEDblink(2, 8, 255, False, Nothing)

    End Sub

    Private Sub showSplash()
        ' Application.Run blocks the calling thread until the splash closes, so _dlgClose is built
        ' before the loop starts.
        Me._splashScr = New frmSplashScr(21)
        _dlgClose = New Dlg_NoArgs(AddressOf _splashScr.Close)
        Application.Run(Me._splashScr)
    End Sub

    Private Sub SnapShotClick(ByVal sender As Object, ByVal e As EventArgs)
        ' The on-screen snapshot goes to "device"; the PrintScreen key in frmMain_KeyDown uses
        ' "pendrive" instead.
        SnapShot("device", Nothing)
    End Sub

    Private Sub HelpClick(ByVal sender As Object, ByVal e As EventArgs)
        ' The quick menu icon is hidden while help is shown and restored after ShowScreenHelp
        ' returns.
        StatusBar.HideQuickMenuIco()
        Call ShowScreenHelp(sender, e)
        StatusBar.ShowQuickMenuIco()
    End Sub

    Private Sub MainForm_GotFocus(ByVal sender As Object, ByVal e As EventArgs)

        ' Does nothing once shutdown has begun.
        If bolWylaczProgram Then Exit Sub
        If _closeSplash Then
            Try
                ' Closes the splash on its own thread; the Finally block clears _closeSplash even
                ' when Invoke fails, so closing is tried only once.
                _splashScr.Invoke(_dlgClose)
            Catch ex As Exception
                Debug.WriteLine("Splash closing error: " & ex.Message)
            Finally
                activeResScr = 1
                _closeSplash = False
            End Try
        End If

        ' A negative ActiveUserID means no operator is logged in. After a restart the last
        ' operator is reused without asking; otherwise the operator dialog runs modally before the
        ' templates are built.
        If ActiveUserID < 0 Then
            If bolRestart Then
                ActiveUserID = LastUserID
                bolRestart = False
                If OperatorSelect IsNot Nothing Then OperatorSelect.Dispose()
                LoadOperator(ActiveUserID)
            Else
                OperatorSelect.ShowDialog(False)
                OperatorSelect.Dispose()
                LoadOperator(ActiveUserID)
            End If
            CreateIxralorTemplates(True)
        End If
        showResults(False)
        ' Under an attached debugger the level 2 password flag is forced on and level 1 off.
        If System.Diagnostics.Debugger.IsAttached Then
            bolLevel2Pswd = True
            bolLevel1Pswd = False
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when the current work mode and phase leave room for a restart before the
    ''' running phase ends; every other mode or phase returns False.
    ''' </summary>
    Private Function AllowRestart() As Boolean
        'Sprawdzenie czy urzadzenie spelnia wymagania do restartu
        With Me


            Select Case WorkMode
                Case Constans.Work_Mode.Continous

                    If ContinousPhase = Constans.Continous.Measurements Then
                        ' In continuous measurement, a restart needs both the deadline to have
                        ' passed and the RestartLimited error flag to be set; And evaluates both
                        ' sides.
                        If DateTime.Now.CompareTo(NextRestartTime) > 0 And OtherErrors(Constans.Error_.RestartLimited) Then
                            System.Diagnostics.Debug.WriteLine("RESTART: Continous." & "Measurements ")
                            Return True
                        End If
                    End If

                    'NOWA CZESC - RESTART W CONTINOUS ZEROING
                    If ContinousPhase = Constans.Continous.Zeroing Then
                        ' During continuous zeroing, a restart is allowed only while the deadline
                        ' is still earlier than CriticalNextZeroingTime.
                        If NextRestartTime.CompareTo(CriticalNextZeroingTime) < 0 Then
                            System.Diagnostics.Debug.WriteLine("RESTART: Continous." & "Zeroing")
                            Return True
                        End If
                    End If

                Case Constans.Work_Mode.Cyclic
                    If NextRestartTime.CompareTo(CyclicFullCycleTimeEnd) < 0 And CyclicPhase = Constans.Cyclic.Zeroing Then
                        Return True
                    End If
                Case Constans.Work_Mode.DelayedCyclic
                    If NextRestartTime.CompareTo(DCyclicFullCycleTimeEnd) < 0 And DelayedCyclicPhase = Constans.DelayedCyclic.Zeroing Then
                        Return True
                    End If
                Case Constans.Work_Mode.XL
                    If XLPhase = Constans.XLMeasurement.Zeroing Then
                        If NextRestartTime.CompareTo(XLMeasurementTimeEnd) < 0 Then
                            Return True
                        End If

                    End If
                Case Constans.Work_Mode._3XL
                    ' Only the first 3XL pass counts; the deadline must fall before the
                    ' measurement end plus two cycle lengths, e.g. a cycle length of 60 gives end
                    ' + 120 s.
                    If _3XLPhase = Constans._3XLMeasurement.Zeroing And _3XLCounter = 1 Then
                        If NextRestartTime.CompareTo(_3XLMeasurementTimeEnd.AddSeconds(_3XLCycleLength + _3XLCycleLength)) < 0 Then
                            Return True
                        End If
                    End If
            End Select
        End With
        Return False
    End Function

    Private Sub frmMain_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        Select Case e.KeyCode
            Case Windows.Forms.Keys.PrintScreen
                Call SnapShot("pendrive", Nothing)
        End Select

    End Sub

    Private Sub StatusBarClick(ByVal sender As Object, ByVal e As EventArgs)

        ' Clicks are ignored while the main menu is open; otherwise they toggle the quick menu,
        ' and bolFastShow records whether it is shown.
        If bolMenuVisible Then Exit Sub
        BeepShort()
        If bolFastShow Then
            QuickMenu.Hide()
            StatusBar.ShowQuickMenuIco()
            bolFastShow = False
        Else
            bolFastShow = True
            StatusBar.HideQuickMenuIco()
            StatusBar.Text = CStr(arrLang.Item("mMenuStr_032"))
            QuickMenu.Show()
        End If
        bolStatusBarDown = False
    End Sub

    Public Sub StatusClock_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        ' Right-button presses and presses while the main menu is open are ignored; with the quick
        ' menu open the press shows it again, otherwise it only beeps.
        If e.Button = Windows.Forms.MouseButtons.Right Then Exit Sub
        If bolMenuVisible Then Exit Sub
        If bolFastShow = True Then
            QuickMenu.Show()
        Else
            BeepShort()
        End If
    End Sub

    Public Sub StatusClock_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
        If e.Button = Windows.Forms.MouseButtons.Right Then Exit Sub
        If bolMenuVisible Then Exit Sub
        If bolFastShow = True Then
            QuickMenu.Show()
        Else
            ' StatusBar.bolClockAdjust keeps a second clock dialog from opening while one is
            ' already shown; it is cleared only after the dialog has been disposed.
            If StatusBar.bolClockAdjust Then Exit Sub
            StatusBar.bolClockAdjust = True
            Dim frmClock As New frmTimeCalendar
            frmClock.ShowDialog(False)
            frmClock.Dispose()
            StatusBar.bolClockAdjust = False
        End If
    End Sub

    Private Sub setDemoMode()
        ' With the demo flag stored in the database, a restart keeps demo mode without asking;
        ' otherwise the operator chooses, and NO also writes SET_DEMO_MODE = 0 to the settings row
        ' SET_ID=1. Only the non-demo branch calls InitMeasureBlocks here.
        If DemoModeFromDB Then
            If bolRestart Then
                SetTestmode(True)
            Else
                If (QuestionBoxYN(CStr(arrLang.Item("mDecision_031")), CStr(arrLang.Item("mDecision_032"))) = Constans.Answer.NO) Then
                    SetTestmode(False)
                    clsDataBase.mSaveRecord(clsDataBase.TableName.Settings, "SET_DEMO_MODE", 0, "SET_ID=1")
                Else
                    SetTestmode(True)
                End If
            End If
        Else
            InitMeasureBlocks()
        End If
    End Sub

    'The time operated cyclic in memory queue
    Private Sub TimTick()
        Dim intNowSecond_Temp As Integer
        Dim intCycle As UInteger

        intNowSecond = DateTime.Now.Second
        intNowSecond_Temp = intNowSecond


        While True
            intNowSecond = DateTime.Now.Second
            ' SecondsCounter grows by one each time the second field is seen to change.
            If intNowSecond_Temp <> intNowSecond Then

                intNowSecond_Temp = intNowSecond
                SecondsCounter += 1

            End If


            If bolTimerEnabled Then
                ' First sight of the shutdown flag queues the confirmation dialog on a pool
                ' thread. Until it is confirmed, the flag is reset so the normal cycle keeps
                ' running, and ShowShutDownWnd sets it again on YES.
                If bolWylaczProgram Then
                    If bolShuttingDownWndOpen = False Then
                        ThreadPool.QueueUserWorkItem(AddressOf ConfirmShutingDown)
                        bolShuttingDownWndOpen = True
                    End If
                    If bolShuttingDownConfirmed = False Then
                        bolWylaczProgram = False
                        Continue While
                    End If


                    ' Created on this loop's thread and kept painting with DoEvents; the progress
                    ' bar steps from 1 to 9 as marked on each stage.
                    Dim shtdwnSplsh As New frmSplashScr(10)
                    With shtdwnSplsh
                        .TopMost = True
                        .ProgressBar1.Visible = True
                        .Show()
                    End With

                    For i As Integer = 1 To 5
                        DoEvents()
                        Thread.Sleep(60)
                    Next

                    pCom.PC104_PowerLEDblink(0, 8, 255, False, Nothing)

                    Dim cs1 As Byte(), str1 As Byte
                    With shtdwnSplsh
                        .showInfo(CStr(arrLang.Item("frmMain_018")))
                        Thread.Sleep(250)
                        ' The database refuses all work while bolWylaczProgram is set; the
                        ' closing work log row is let through before clsDataBase.Dispose below.
                        bolWylaczProgram = False
                        If bolRestart Then
                            SaveWorkLogToDB(Constans.Work_Log_Type.RESTART)
                        Else
                            SaveWorkLogToDB(Constans.Work_Log_Type.FINISH)
                        End If
                        bolWylaczProgram = True
                        .ProgressBar1.Value += 1 '1

                        Thread.Sleep(100)

                        clsResources.Dispose()
                        .ProgressBar1.Value += 1    '2
                        Thread.Sleep(250)

                        'Logout from dryer modules (factory state)
                        cs1 = pCom.GSS_ReadMemory(clsCom.TRANSMISSION_ROUTE.CS1_CT_DIO, &H1E, clsCom.DryerMemoType.EEPROM, True, Nothing)
                        ' The second byte of the reply is the stored value; bit 0 is cleared and
                        ' the byte written back, so &H05 becomes &H04. If the read returns
                        ' Nothing, 0 is written.
                        If cs1 IsNot Nothing Then str1 = cs1(1)
                        pCom.GSS_WriteMemory(clsCom.TRANSMISSION_ROUTE.CS1_CT_DIO, &H1E, clsCom.DryerMemoType.EEPROM, (str1 And &HFE), True, Nothing)
                        pCom.GSS_Restart(clsCom.TRANSMISSION_ROUTE.CS1_CT_DIO, True, Nothing)
                        pCom.GSS_SetMode(clsCom.TRANSMISSION_ROUTE.CS1_CT_DIO, clsCom.DryerMode.PDR_Standby, &HFF, 0, True, Nothing)

                        ' Reset before each module so a failed read does not write the previous
                        ' module's byte.
                        str1 = 0
                        cs1 = pCom.GSS_ReadMemory(clsCom.TRANSMISSION_ROUTE.CS5_GS_NDR, &H1E, clsCom.DryerMemoType.EEPROM, True, Nothing)
                        If cs1 IsNot Nothing Then str1 = cs1(1)
                        pCom.GSS_WriteMemory(clsCom.TRANSMISSION_ROUTE.CS5_GS_NDR, &H1E, clsCom.DryerMemoType.EEPROM, (str1 And &HFE), True, Nothing)
                        pCom.GSS_Restart(clsCom.TRANSMISSION_ROUTE.CS5_GS_NDR, True, Nothing)
                        pCom.GSS_SetMode(clsCom.TRANSMISSION_ROUTE.CS5_GS_NDR, clsCom.DryerMode.PDR_Standby, &HFF, 0, True, Nothing)

                        str1 = 0
                        cs1 = pCom.GSS_ReadMemory(clsCom.TRANSMISSION_ROUTE.CS6_GS_PDR, &H1E, clsCom.DryerMemoType.EEPROM, True, Nothing)
                        If cs1 IsNot Nothing Then str1 = cs1(1)
                        pCom.GSS_WriteMemory(clsCom.TRANSMISSION_ROUTE.CS6_GS_PDR, &H1E, clsCom.DryerMemoType.EEPROM, (str1 And &HFE), True, Nothing)
                        pCom.GSS_Restart(clsCom.TRANSMISSION_ROUTE.CS6_GS_PDR, True, Nothing)
                        pCom.GSS_SetMode(clsCom.TRANSMISSION_ROUTE.CS6_GS_PDR, clsCom.DryerMode.PDR_Standby, &HFF, 0, True, Nothing)

                        str1 = 0
                        cs1 = pCom.GSS_ReadMemory(clsCom.TRANSMISSION_ROUTE.CS7_GS_PVH, &H1E, clsCom.DryerMemoType.EEPROM, True, Nothing)
                        If cs1 IsNot Nothing Then str1 = cs1(1)
                        pCom.GSS_WriteMemory(clsCom.TRANSMISSION_ROUTE.CS7_GS_PVH, &H1E, clsCom.DryerMemoType.EEPROM, (str1 And &HFE), True, Nothing)
                        pCom.GSS_Restart(clsCom.TRANSMISSION_ROUTE.CS7_GS_PVH, True, Nothing)
                        pCom.GSS_SetMode(clsCom.TRANSMISSION_ROUTE.CS7_GS_PVH, clsCom.DryerMode.PDR_Standby, &HFF, 0, True, Nothing)
                        .ProgressBar1.Value += 1 '3

                        Thread.Sleep(100)

                        If Not pAnaInsCom Is Nothing Then
                            pAnaInsCom.ClosePort()
                        End If

                        ' Drives all 16 analog outputs, 0 to 15, to zero in digit units.
                        For i As Integer = 0 To 15
                            pCom.AnaOuts_SetAnaout(i, 0, Constans.ANAOUTS_VALUE_UNIT.digs, True, Nothing)
                        Next
                        pCom.AnaOuts_Settings(0, 1, 1, 0, 0, False, Nothing)

                        .ProgressBar1.Value += 1 '4
                        Thread.Sleep(100)

                        ' Each server thread and port is stopped only if its object exists.
                        If Serwerek IsNot Nothing Then Serwerek.stopThreade()
                        If SerwerUDP IsNot Nothing Then SerwerUDP.stopThreade()
                        If SerwMODBUS IsNot Nothing Then SerwMODBUS.stopThreade()
                        If pIxralorCom IsNot Nothing Then pIxralorCom.ClosePort()

                        .ProgressBar1.Value += 1 '5
                        Thread.Sleep(100)

                        clsDataBase.Dispose()
                        .ProgressBar1.Value += 1 '6
                        Thread.Sleep(100)

                        ' The automatic backup is taken after clsDataBase.Dispose, and the log is
                        ' closed after it.
                        clsDataBase.mBackupDatabase(Constans.strDBAutoBackup_FilePath)
                        .ProgressBar1.Value += 1 '7
                        Thread.Sleep(100)

                        closeLog()

                        ' When TurnOffProgram is False, WylaczUrzadzenie runs before the port
                        ' closes and the loop pumps messages for about 1.5 s. Otherwise the port
                        ' closes and the form is closed on its own thread through Invoke. Both
                        ' branches end the loop.
                        If Not TurnOffProgram Then
                            .ProgressBar1.Value += 1 '8

                            Thread.Sleep(250)
                            WylaczUrzadzenie()
                            .ProgressBar1.Value += 1 '9

                            Thread.Sleep(250)
                            pCom.bolStopThreads = True
                            pCom.ClosePort()
                            For i As Integer = 1 To 15
                                DoEvents()
                                Thread.Sleep(100)
                            Next
                        Else

                            .ProgressBar1.Value += 1 '8

                            Thread.Sleep(100)
                            pCom.bolStopThreads = True
                            pCom.ClosePort()
                            .ProgressBar1.Value += 1 '9

                            Thread.Sleep(100)
                            Dim del As New Dlg_NoArgs(AddressOf Close)
                            Me.Invoke(del)
                            shtdwnSplsh.Close()
                        End If
                        Exit While
                    End With
                End If
                ' The slot number runs 1 to 16, because it is raised before dispatch and reset to
                ' 0 after slot 16; slot 0 is never dispatched from here.
                intCycle += 1
                RunTimerCycle(intCycle)
                If intCycle >= 16 Then
                    intCycle = 0
                End If
            End If
            Thread.Sleep(125)
        End While
        ' Mono's Application.Exit disposes the forms on the calling thread, under a paint of the
        ' form's thread, so it runs there while the form stands.
        If IsHandleCreated Then Invoke(New Dlg_NoArgs(AddressOf Application.Exit)) Else Application.Exit()
    End Sub

    ''' <summary>
    ''' Runs on a pool thread; Invoke blocks it until the dialog on the form's thread is closed, and
    ''' the cursor is then hidden whatever the answer.
    ''' </summary>
    Private Sub ConfirmShutingDown(ByVal state As Object)
        Dim del As New Dlg_NoArgs(AddressOf ShowShutDownWnd)
        Me.Invoke(del)
        System.Windows.Forms.Cursor.Hide()


    End Sub

    Public Sub ShowShutDownWnd()
        Try
            Dim shutDownWnd As New mDecisionWindow(cDecisionWindow.YES_NO, cDecisionIco.QUESTION, CStr(arrLang.Item("frmMain_018")), CStr(arrLang.Item("frmMain_019")), False, clsLabel2.TextAlignType.MiddleCenter, Nothing, Nothing)
            shutDownWnd.ShowDialog()
            shutDownWnd.Dispose()
            ' The answer is read from the shared YesNoCancel after the dialog closes. YES sets all
            ' three shutdown flags so TimTick goes on with the shutdown; any other answer clears
            ' them and restores the LED blink.
            If YesNoCancel = Constans.Answer.YES Then
                bolWylaczProgram = True
                bolShuttingDownWndOpen = True
                bolShuttingDownConfirmed = True
                bolPytajOKlawisz = False

            Else
                bolWylaczProgram = False
                bolShuttingDownWndOpen = False
                bolShuttingDownConfirmed = False
                pCom.PC104_PowerLEDblink(2, 8, 255, False, Nothing)
            End If
        Catch ex As Exception
            ' On an exception the flags are cleared, so a later shutdown request opens the dialog
            ' again.
            bolWylaczProgram = False
            bolShuttingDownWndOpen = False
            bolShuttingDownConfirmed = False
            System.Diagnostics.Debug.WriteLine("Exception in ShowShutDownWnd(): " & ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Sub

    Public Sub CyclicUpdateCRC(ByVal state As Object)
        ' With progress shown, ProgressObj runs UpdateCRCinSensors from the form's thread while
        ' this thread polls bolCRCUpdatePending every 100 ms. The Do loop always waits at least
        ' one pass.
        If bolShowCRCProgress Then
            Dim prgrsOBJ As New ProgressObj(CStr(arrLang.Item("mMenuStr_033")), CStr(arrLang.Item("mDecision_169")))
            prgrsOBJ.dlgToDo = AddressOf UpdateCRCinSensors
            BeginInvoke(New Dlg_NoArgs(AddressOf prgrsOBJ.ShowProgress))
            Do
                DoEvents()
                Thread.Sleep(100)
            Loop Until bolCRCUpdatePending = False
            bolShowCRCProgress = False
        Else
            ' Without progress, the update runs directly on the calling pool thread.
            UpdateCRCinSensors()
        End If
    End Sub

    Public Sub InitIxralorPrinter(ByVal state As Object)
        ' Invoke blocks the pool thread until the printer check has run on the form's thread;
        ' initAnaIns and writeToCSV follow the same pattern.
        Dim del As New Dlg_NoArgs(AddressOf clsComIxralor.CheckCommError)
        Me.Invoke(del)
    End Sub

    Public Sub initAnaIns(ByVal state As Object)
        Dim del As New Dlg_NoArgs(AddressOf clsComAnaIns.CheckCommError)
        Me.Invoke(del)
    End Sub

    Public Sub writeToCSV(ByVal state As Object)
        Dim del As New Dlg_NoArgs(AddressOf saveResults2csv)
        Me.Invoke(del)
    End Sub

    ''' <summary>
    ''' Skips the slot when its bit is still set, which means the previous run has not cleared it
    ''' yet, so no slot runs twice at once. The queue call is made outside the lock.
    ''' </summary>
    Private Sub RunTimerCycle(ByVal cycle As UInteger)
        SyncLock busyLock
            If (intBusyThreads And (2 ^ cycle)) > 0 Then Exit Sub
            intBusyThreads = intBusyThreads Or (2 ^ cycle)
        End SyncLock
        ThreadPool.QueueUserWorkItem(arrTW(cycle))
    End Sub

    ''' <summary>
    ''' The mask has every bit set except the one to clear, so And removes just that slot's bit.
    ''' </summary>
    Private Sub ClearBusyBit(ByVal mask As UInteger)
        SyncLock busyLock
            intBusyThreads = intBusyThreads And mask
        End SyncLock
    End Sub

    'Every 0.25 sec
    ' -- event handler
    Public Sub TimCycle_01(ByVal state As Object)
        pCom.IR_Settings(False)
        refreshClock(Nothing)
        ' 4294967293 is &HFFFFFFFD, clearing bit 1; each TimCycle_N clears bit N in the same way,
        ' up to &HFFFEFFFF for slot 16.
        ClearBusyBit(4294967293UI)
    End Sub

    Public Sub TimCycle_02(ByVal state As Object)
        GetPVHResults(Nothing)
        ClearBusyBit(4294967291UI)
    End Sub

    Public Sub TimCycle_03(ByVal state As Object)
        CheckDryers(Nothing)
        ClearBusyBit(4294967287UI)
    End Sub

    Public Sub TimCycle_04(ByVal state As Object)
        CheckDigitIOConnection(Nothing)
        ClearBusyBit(4294967279UI)
    End Sub

    Public Sub TimCycle_05(ByVal state As Object)
        ' The Catch lets ClearBusyBit still run; if it did not, bit 5 would stay set and
        ' RunTimerCycle would skip this slot from then on. Slot 13 repeats this, so updateResults
        ' runs about once a second.
        Try
            updateResults()
        Catch ex As Exception
            Debug.WriteLine("frmMain.refreshResults ex: " & ex.Message)
        End Try
        ClearBusyBit(4294967263UI)
    End Sub

    Public Sub TimCycle_06(ByVal state As Object)
        refreshMeasurements(Nothing)
        ClearBusyBit(4294967231UI)
    End Sub

    Public Sub TimCycle_07(ByVal state As Object)
        ' The CSV write happens only while bolServiceSavings2CSV is set; the printer check runs on
        ' every pass.
        If bolServiceSavings2CSV Then
            writeToCSV(Nothing)
        End If
        InitIxralorPrinter(Nothing)
        ClearBusyBit(4294967167UI)
    End Sub

    Public Sub TimCycle_08(ByVal state As Object)
        refreshDisplays(Nothing)
        ClearBusyBit(4294967039UI)
    End Sub

    Public Sub TimCycle_09(ByVal state As Object)
        CheckCPU_IR(Nothing)
        refreshClock(Nothing)
        ClearBusyBit(4294966783UI)
    End Sub

    Public Sub TimCycle_10(ByVal state As Object)
        ' The analog output connection is probed only while it is reported as disconnected.
        If IsAnaOutsConnected = False Then
            CheckAnaOutsConnection(Nothing)
        End If
        ClearBusyBit(4294966271UI)
    End Sub

    Public Sub TimCycle_11(ByVal state As Object)
        StoreResultsInDB(Nothing)
        ClearBusyBit(4294965247UI)
    End Sub

    Public Sub TimCycle_12(ByVal state As Object)
        ' The analog input check is invoked only when that port object exists.
        If Not pAnaInsCom Is Nothing Then
            initAnaIns(Nothing)
        End If
        ClearBusyBit(4294963199UI)
    End Sub

    Public Sub TimCycle_13(ByVal state As Object)
        Try
            updateResults()
        Catch ex As Exception
            Debug.WriteLine("frmMain.refreshResults ex: " & ex.Message)
        End Try
        ClearBusyBit(4294959103UI)
    End Sub

    Public Sub TimCycle_14(ByVal state As Object)
        refreshMeasurements(Nothing)
        ClearBusyBit(4294950911UI)
    End Sub

    Public Sub TimCycle_15(ByVal state As Object)
        pCom.IR_Settings(True)
        ClearBusyBit(4294934527UI)
    End Sub

    Public Sub TimCycle_16(ByVal state As Object)
        ' An update request waits one extra round: the first pass raises the counter from 0 to 1,
        ' and the next pass, about 2 s later, runs the update and resets it. While an update is
        ' pending, the request stays set and is tried again each round.
        If bolUpdateCRC Then
            If CyclicUpdateCRCcntr < 1 Then
                CyclicUpdateCRCcntr = CyclicUpdateCRCcntr + 1
            Else
                If bolCRCUpdatePending = False Then
                    bolUpdateCRC = False
                    CyclicUpdateCRC(Nothing)
                    CyclicUpdateCRCcntr = 0
                End If
            End If
        End If
        ClearBusyBit(4294901759UI)
    End Sub

    Public Sub getResults(ByVal state As Object)
        Dim b As Integer
        ' The state is turned into a Boolean, then into an Integer (True gives -1) and back to a
        ' Boolean. True clears bit 15, as TimCycle_15 does; False clears bit 0.
        b = CInt(CBool(state))
        pCom.IR_Settings(CBool(b))
        ClearBusyBit(IIf(CBool(b), 4294934527UI, 4294967294UI))
    End Sub

    ''' <summary>
    ''' Same guarded call as slots 5 and 13, but it clears no busy bit.
    ''' </summary>
    Public Sub refreshResults(ByVal state As Object)
        Try
            updateResults()
        Catch ex As Exception
            Debug.WriteLine("frmMain.refreshResults ex: " & ex.Message)
        End Try
    End Sub

    Public Sub makeRemoteSnapShot(ByVal state As Object)
        ' RemoteSnapShot runs on the form's thread, and the calling thread waits until it
        ' finishes.
        Dim del As New Dlg_NoArgs(AddressOf RemoteSnapShot)
        Me.Invoke(del)
    End Sub


End Class
