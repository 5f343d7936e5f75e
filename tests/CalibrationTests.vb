Imports System.IO
Imports System.Windows.Forms
Imports mPhoton_S
Imports mPhoton_S.Tests.SessionTests
Imports Xunit

''' <summary>
''' Screens opened as their menu bars open them, on the running program's UI thread, and driven
''' by taps; the test thread waits for what they show.
''' </summary>
Public Module Screens
    ''' <summary>Runs show on the UI thread without waiting and returns the screen T once shown.</summary>
    Public Function Open(Of T As Form)(ByVal show As Action) As T
        MainForm.BeginInvoke(New MethodInvoker(Sub() show()))
        Return Shown(Of T)()
    End Function

    ''' <summary>Makes the screen and shows it, then disposes of it, as its menu bar does.</summary>
    Public Function Open(Of T As Form)(ByVal make As Func(Of T), ByVal show As Action(Of T)) As T
        Return Open(Of T)(Sub()
                              Using frm As T = make()
                                  show(frm)
                              End Using
                          End Sub)
    End Function

    Public Function Shown(Of T As Form)() As T
        Dim frm As T = Nothing
        WaitFor(Function()
                    frm = Application.OpenForms.OfType(Of T)().LastOrDefault(Function(f) f.Visible)
                    Return frm IsNot Nothing
                End Function)
        Return frm
    End Function

    ''' <summary>Taps the named control of frm on the UI thread, without waiting for what it opens.</summary>
    Public Sub TapOn(ByVal frm As Form, ByVal strName As String)
        TapOn(frm.Controls.Find(strName, True).First())
    End Sub

    Public Sub TapOn(ByVal ctl As Control)
        ctl.BeginInvoke(New MethodInvoker(Sub() Tap(ctl)))
    End Sub

    ''' <summary>
    ''' A finger's short press, each event from the message loop in the panel's order: down, click,
    ''' up; a button that repeats while held sees the click and the release in its down handler.
    ''' </summary>
    Public Sub Press(ByVal ctl As Control)
        Dim args As New MouseEventArgs(MouseButtons.Left, 1, 1, 1, 0)
        For Each strName As String In {"OnMouseDown", "OnClick", "OnMouseUp"}
            Dim strEvent As String = strName
            ctl.BeginInvoke(New MethodInvoker(Sub() GetType(Control).GetMethod(strEvent, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(ctl, New Object() {args})))
        Next
    End Sub

    Public Function TextOf(ByVal frm As Form, ByVal strName As String) As String
        Return CStr(frm.Invoke(New Func(Of String)(Function() frm.Controls.Find(strName, True).First().Text)))
    End Function

    ''' <summary>
    ''' Closes every modal screen still open, its reading timers stopped as its close button stops
    ''' them: they would tick on after the screen, on the program's thread.
    ''' </summary>
    Public Sub CloseAll()
        MainForm.Invoke(New MethodInvoker(Sub()
                                              For Each f As Form In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal).Reverse().ToArray()
                                                  For Each tim As Timer In f.GetType().GetFields(Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Select(Function(x) x.GetValue(f)).OfType(Of Timer)()
                                                      tim.Enabled = False
                                                  Next
                                                  f.Close()
                                              Next
                                          End Sub))
        WaitFor(Function() Not Application.OpenForms.Cast(Of Form).Any(Function(x) x.Modal AndAlso x.Visible))
    End Sub
End Module

''' <summary>
''' Calibration and service (issue 13) with the program running against the analyser stand-in.
''' </summary>
Public Class CalibrationTests
    Private Const CO As String = "sensor 3 0 CO_ELCH ppm 0 35"

    <Fact>
    Public Sub ElchemZeroAndSpanAreKeptByTheSensor()
        ' The sensor's present calibration: 50 ppm (+ 32768) at EEPROM page 256 + 2.
        Using p As New RunningProgram(CO, "mem 3 0 258 0x32 0x80")
            Try
                Dim frm As frmCalibrationElchem = Open(Function() New frmCalibrationElchem With {.BlockNo = BLOCK_NUMBER.CO}, Sub(f) f.ShowDialog())
                TapOn(frm, "btnZeroing")
                WaitFor(Function() p.Log.Contains("CS3 > 0A 03 05 00 00 80"))
                TapOn(frm, "btnCalib")
                Yes()
                WaitFor(Function() p.Log.Contains("CS3 > 0A 03 06 00 32 80"))
                ' The sensor now holds the signal of both (35) and the calibration date.
                WaitFor(Function() TextOf(frm, "labSignalZero").Trim() = "35" AndAlso TextOf(frm, "labSignalCalib").Trim() = "35")
                Assert.Equal("50", TextOf(frm, "labPressCalib").Trim())
                Assert.Equal(Date.Today.ToString("dd-MM-yyyy"), TextOf(frm, "labDateCalib"))
            Finally
                CloseAll()
            End Try
        End Using
        ' A sensor of one decimal (12.3 ppm; its calibration 50.7 ppm: 507 + 32768): the pressures keep the decimal.
        Using p As New RunningProgram("sensor 3 0 CO_ELCH ppm 1 12.3", "mem 3 0 258 0xFB 0x81")
            Try
                Dim frm As frmCalibrationElchem = Open(Function() New frmCalibrationElchem With {.BlockNo = BLOCK_NUMBER.CO}, Sub(f) f.ShowDialog())
                WaitFor(Function() TextOf(frm, "labPressCalib").Trim() <> "" AndAlso Val(TextOf(frm, "labPressNow")) > 0)
                Assert.Equal({"50.7", "12.3"}, {TextOf(frm, "labPressCalib").Trim(), TextOf(frm, "labPressNow").Trim()})
            Finally
                CloseAll()
            End Try
        End Using
    End Sub
    Private Const IR As String = "sensor 2 0 CO2_IR Procent 2 3.10"
    ''' <summary>Its range, which the program reads at the start: 4 ppm a step, divider 1.</summary>
    Private Const IRRange As String = "mem 2 0 14 4 0 0 0 1"

    <Fact>
    Public Sub IrZeroingAndCalibrationWriteTheCurveThroughTheSignalsRead()
        ' The gas at 1013.0 + 2.0 hPa (Pabs and its gauge pressure on the multi module); a CO2 module
        ' of 20.48 % (800 ppm a step, divider 100), factory points 0, 10, 20 % measuring 0, 1000,
        ' 2000 uV, reference 0 uV (+ 2^23); on zero gas it reads 0.10 % (10 uV).
        Dim input As String() = {"module 1 0x70 2 1", "sensor 1 3 Pabs hPa 1 1013.0", "sensor 1 5 Ubat hPa 1 2.0",
                                 "module 2 0x10 1 5", "sensor 2 0 CO2_IR Procent 2 0.10", "mem 2 0 14 0x20 3 0 0 100",
                                 "mem 2 0 100 0 0 0x80 0 0xA0 0x86 0x81 0 0x40 0x0D 0x83 0" & String.Concat(Enumerable.Repeat(" 0 0 0 0xFF", 8)),
                                 "mem 2 0 120 0 0 0x80 0 0xE8 3 0x80 0 0xD0 7 0x80 0", "mem 2 0 140 0 0 0x80 0 0 0 0x80 0 0 0 0x80 0"}
        Using p As New RunningProgram(input)
            Try
                ' The module's calibration pressure (its default 1000.0 hPa) and the gas's pressure are in.
                WaitFor(Function() GasPress = 10150 AndAlso pMeasureBlocks(BLOCK_NUMBER.CO2_Photon).CalibPress = 10000)
                Dim frm As frmCalibrationIR = Open(Function() New frmCalibrationIR(BLOCK_NUMBER.CO2_Photon), Sub(f) f.ShowDialog())
                Dim btn As Control = frm.Controls.Find("btnZeroing", True).First()
                WaitFor(Function() btn.Enabled)
                TapOn(btn)
                Yes()
                ' The zeroing is sent and the sensor restarted; the sensor keeps the zero signal of channel 0.
                WaitFor(Function() p.Log.Contains("CS3 > 0A 02 05 00 00 80") AndAlso p.Log.Contains("CS3 > 0A 02 00 00 00"))
                Assert.Equal(New Byte() {10, 0, &H80}, CType(MainForm.Invoke(New Func(Of Object)(Function() pCom.ReadMemory_EE(2, 256 + 9, clsCom.Sensor_MemType.EEPROM))), Byte()).Skip(3).Take(3).ToArray())
                ' The span gas of 10 %, on which the sensor reads 9.80 %; the form has read both channels.
                input(4) = "sensor 2 0 CO2_IR Procent 2 9.80"
                File.WriteAllLines(p.Dir & "input.txt", input)
                WaitFor(Function()
                            Dim strLog As String = p.Log
                            Dim i As Integer = strLog.IndexOf("< 0A 02 01 D4 03 80")
                            Return i >= 0 AndAlso strLog.IndexOf("CS3 > 0A 02 01 01", i) > i
                        End Function)
                ' The reference gas typed twice, 1 then 10 %.
                OnScreen(Sub() TypeIn(Of frmKeybordNum)(frm, "labGasCalib", "1"))
                OnScreen(Sub() TypeIn(Of frmKeybordNum)(frm, "labGasCalib", "10"))
                TapOn(frm, "btnCalib")
                Yes()
                WaitFor(Function() CInt(clsDataBase.mGetField(clsDataBase.TableName.IRCorrections, "IRC_REF_GAS", "IRC_CURRENT=1")) = 100000)
                Dim row As Collection = clsDataBase.mGetRecord(clsDataBase.TableName.IRCorrections, "*", "IRC_CURRENT=1")
                Assert.Equal({10, 0, 980, 0}, {"IRC_ZERO_SIGNAL_1", "IRC_ZERO_SIGNAL_2", "IRC_REF_SIGNAL_1", "IRC_REF_SIGNAL_2"}.Select(Function(c) CInt(row(c))).ToArray())
                Dim labRefGas As Control = CType(GetType(frmCalibrationIR).GetField("labRefGas", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(frm), Control)
                Assert.Equal("10 %", CStr(frm.Invoke(New Func(Of String)(Function() labRefGas.Text))))
                ' Pages 40..: the factory points' signals on the new curve, which the gas at 1015.0 hPa
                ' puts through 10 uV at 0 % and 980 uV at 10 % x 1015 / 1000 (factory 1015 uV).
                Assert.Contains("CS3 > 0A 02 13 28 00 0A 00 80", p.Log)
                Assert.Contains("CS3 > 0A 02 13 29 00 C6 03 80", p.Log)
                ' Closed with its button while it reads the curves back (its factory points first).
                WaitFor(Function() p.Log.LastIndexOf("CS3 > 0A 02 11 64 00") > p.Log.IndexOf("CS3 > 0A 02 13 2A 00"))
                TapOn(frm, "btnClose")
                WaitFor(Function() Not frm.Visible)
                ' Opened again and calibrated again: the first calibration is now a previous one in the list.
                frm = Open(Function() New frmCalibrationIR(BLOCK_NUMBER.CO2_Photon), Sub(f) f.ShowDialog())
                Dim listText As Func(Of String) = Function() CStr(frm.Invoke(New Func(Of String)(Function() frm.cbCorrectionsList.Text)))
                WaitFor(Function() listText().StartsWith(CStr(arrLang("frmCalibIR_022"))))
                OnScreen(Sub() TypeIn(Of frmKeybordNum)(frm, "labGasCalib", "10"))
                TapOn(frm, "btnCalib")
                Yes()
                WaitFor(Function() listText().StartsWith(CStr(arrLang("frmCalibIR_022"))), 60)
                ' The reference gas typed after the list is read again makes a new correction, not an edit of its first (stored) entry.
                OnScreen(Sub() TypeIn(Of frmKeybordNum)(frm, "labGasCalib", "10"))
                Assert.Equal(CStr(arrLang("frmCalibIR_023")), listText())
                ' The first calibration chosen and restored: its curve (10 uV at 0 %) is written to the sensor at page 768.
                OnScreen(Sub() frm.cbCorrectionsList.SelectedIndex = frm.cbCorrectionsList.Items.Count - 3)
                WaitFor(Function() Not frm.btnRestore.Disabled)
                TapOn(frm.btnRestore)
                Yes()
                ' While it writes, Calibrate is blocked with the rest of the form.
                WaitFor(Function() frm.btnRestore.Disabled)
                Assert.True(frm.btnCalibrate.Disabled)
                Dim strInfo As String = Nothing
                WaitFor(Function()
                            strInfo = TextOf(frm, "lblInfo")
                            Return strInfo = CStr(arrLang("frmCalibPdif_019")) OrElse strInfo = CStr(arrLang("frmCalibPdif_018"))
                        End Function, 60)
                Assert.Equal(CStr(arrLang("frmCalibPdif_019")), strInfo)
                Assert.Contains("CS3 > 0A 02 13 00 03 0A 00 80", p.Log)
            Finally
                CloseAll()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub PdifFactoryCalibrationIsRestored()
        ' Pdif on channel 3 of the multi module; its factory pages 512 + 48 + 2, 5 and 12: 10.00 hPa,
        ' signal 16, made 2012-03-08.
        Using p As New RunningProgram("module 1 0x70 2 1", "sensor 1 3 Pdif hPa 2 1.25", "mem 1 0 562 0xE8 0x83", "mem 1 0 565 0x10 0 0x80", "mem 1 0 572 0 0 0x10 0xA0")
            Try
                WaitFor(Function() pMeasureBlocks(BLOCK_NUMBER.Pdif) IsNot Nothing)
                Dim frm As frmCalibrationPDif = Open(Function() New frmCalibrationPDif(), Sub(f) f.ShowDialog())
                WaitFor(Function() TextOf(frm, "labDateFactory") = "08-03-2012")
                TapOn(frm, "btnFactoryCalib")
                Yes()
                WaitFor(Function() TextOf(frm, "labDateCalib") = "08-03-2012" AndAlso TextOf(frm, "labSignalCalib").Trim() = "16" AndAlso
                            TextOf(frm, "labPressCalib") = TextOf(frm, "labPressFactory"))
            Finally
                CloseAll()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub FlowCalibrationIsKeptByTheMultiModule()
        ' Flow 600 l/h (code 133) and its pressure signal 3.50 hPa (PFlow); the flow calibrated
        ' before: 550 l/h at page 388.
        Using p As New RunningProgram("module 1 0x70 2 1", "sensor 1 0 O2_ELCH Procent 2 20.90", "sensor 1 8 PFlow hPa 2 3.50", "sensor 1 9 133 l_h 0 600", "mem 1 0 388 0x26 0x02")
            Try
                WaitFor(Function() pMeasureBlocks(33) IsNot Nothing AndAlso GasFlow = 600)
                Dim frm As frmCalibrationFlow = Open(Function() New frmCalibrationFlow(), Sub(f) f.ShowDialog())
                TapOn(frm, "btnCalib")
                Yes()
                ' 550 and today's date at page 388; the signal 350 (+ 2^23) at page 391.
                Dim intToday As Integer = CInt(Fix(Date.Today.ToOADate))
                WaitFor(Function() p.Log.Contains("CS3 > 0A 01 13 84 01 26 02 " & (intToday And 255).ToString("X2") & " " & (intToday >> 8).ToString("X2")))
                WaitFor(Function() p.Log.Contains("CS3 > 0A 01 13 87 01 5E 01 80 00"))
                WaitFor(Function() TextOf(frm, "labDateCalib") = Date.Today.ToString("dd-MM-yyyy"))
            Finally
                CloseAll()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub TouchScreenCalibrationCallsThePanelSystem()
        Dim strOldDir As String = Environment.CurrentDirectory
        Environment.CurrentDirectory = NewDisk()
        Try
            ScreenCalibration()
            Assert.StartsWith("calibrated ", File.ReadAllText("touch.cal"))
        Finally
            Environment.CurrentDirectory = strOldDir
        End Try
    End Sub

    <Fact>
    Public Sub ModuleScreenShowsTheModuleAndWritesTheStatusLog()
        ' An IR module keeping CRCs whose memory checksum is wrong (status byte 7 = 1).
        Using p As New RunningProgram("module 2 0x10 1 5", IR, IRRange, "crc 2 1")
            Try
                bolPenDrive = True
                strActiveUSB = p.Dir
                Dim status As frmStatus = Open(Function() New frmStatus(), Sub(f) f.ShowDialog())
                TapOn(status, "tblModules2")
                Dim frm As frmIRinfo = Shown(Of frmIRinfo)()
                Assert.Equal("%", TextOf(frm, "arrLabelInfoTxt1"))
                WaitFor(Function() TextOf(frm, "lblCheckSumTxt") = CStr(arrLang("mDecision_016")))
                TapOn(frm, "SaveOnPen")
                Dim strLog As String = ""
                WaitFor(Function()
                            If File.Exists(p.Dir & "StatusLog.txt") Then strLog = File.ReadAllText(p.Dir & "StatusLog.txt")
                            Return strLog.Contains("Error: ")
                        End Function)
                Assert.Contains("#2 SensIR0 1.5 ", strLog)
                Assert.Contains("status: 0A 02 09 10 01 05 00 01 00  checksum: " & CStr(arrLang("mDecision_016")), strLog)
            Finally
                CloseAll()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub ModuleMemoryIsRestoredFromItsCurrentBackup()
        Using p As New RunningProgram("module 2 0x10 1 5", IR, IRRange, "crc 2")
            Try
                ' The module's 1024 pages of 4 bytes and their CRC-16/CCITT.
                Dim image(4097) As Byte
                For i As Integer = 0 To 4095
                    image(i) = CByte(i And 255)
                Next
                Dim crc As Integer = &HFFFF
                For i As Integer = 0 To 4095
                    crc = crc Xor (CInt(image(i)) << 8)
                    For b As Integer = 0 To 7
                        crc = If((crc And &H8000) <> 0, (crc << 1) Xor &H1021, crc << 1) And &HFFFF
                    Next
                Next
                image(4096) = CByte(crc And 255) : image(4097) = CByte(crc >> 8)
                Directory.CreateDirectory(Constans.strData_Flash_Path)
                File.WriteAllBytes(Constans.strData_Flash_Path & "flash_" & Modules(2).SerialNo & "_" & Modules(2).Name & ".br", image)
                Dim frm As frmIRinfo = Open(Function() New frmIRinfo(), Sub(f) f.ShowDialog(2))
                WaitFor(Function() frm.Controls.Find("MemBackups", True).First().Controls.Cast(Of Control).Any(Function(c) c.Text.StartsWith("Current")))
                ' One button for each of the two backups, and none without one.
                Assert.Equal(2, frm.Controls.Find("MemBackups", True).First().Controls.Count)
                TapOn(frm.Controls.Find("MemBackups", True).First().Controls.Cast(Of Control).First(Function(c) c.Text.StartsWith("Current")))
                Yes()
                WaitFor(Function() p.Log.Contains("CS3 > 0A 02 13 FF 03 FC FD FE FF"), 60)
                WaitFor(Function() p.Log.Contains("CS3 > 0A 02 00 00 00"))
                Assert.Contains("CS3 > 0A 02 13 00 01 00 01 02 03", p.Log)
            Finally
                CloseAll()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub TheModulesFlashBackupIsReadAgainAfterAZeroing()
        Using p As New RunningProgram("warmup 0", "module 2 0x10 1 5", IR, IRRange)
            Try
                Measuring()
                Dim strBackup As String = Constans.strData_Flash_Path & "flash_" & Modules(2).SerialNo & "_" & Modules(2).Name & ".br"
                WaitFor(Function() File.Exists(strBackup) AndAlso arrCRCToUpdate(2) = 0, 120)
                Assert.Equal(4096, File.ReadAllBytes(strBackup).Length)
            Finally
                CloseAll()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub DemoModeSavedOnTheServiceLevelShowsSimulatedValuesWithoutTheAnalyser()
        Using p As New RunningProgram(MenuScreens.Analyser)
            Measuring()
            ' Behind the service password, as after it was given.
            bolLevel2Pswd = True
            bolLevel1Pswd = False
            OnScreen(Sub()
                         OpenMenu(72)
                         Tap(Bar(86))
                         Tap(MainMenu.NavigationBar.BtnTable(2))
                     End Sub)
            Assert.Equal(1, Setting("SET_DEMO_MODE"))
            p.StopAnalyser()
            ' The simulated CO2, a new value each pass (O2 comes from the heated probe's module then).
            Dim intValue As Integer = 0
            WaitFor(Function() pBuffers.getLastValue(BLOCK_NUMBER.CO2_Photon) > 0)
            intValue = pBuffers.getLastValue(BLOCK_NUMBER.CO2_Photon)
            WaitFor(Function() pBuffers.getLastValue(BLOCK_NUMBER.CO2_Photon) <> intValue)
            Assert.True(TestMode)
            Assert.False(OtherErrors(Constans.Error_.CPUError))
        End Using
    End Sub
End Class
