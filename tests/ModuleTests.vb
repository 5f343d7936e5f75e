Imports System.Diagnostics
Imports System.IO
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports mPhoton_S
Imports Xunit

''' <summary>
''' The optional modules (issue 14) with the program running against the analyser stand-in, which
''' says they are fitted.
''' </summary>
Public Class ModuleTests
    ''' <summary>The program started as a new process starts, with no optional module found yet.</summary>
    Private Shared Function Started(ByVal ParamArray inputLines As String()) As RunningProgram
        IsPVHModul = False : IsPeltierDryer = False : IsNafionDryer = False
        IsDigitIOsConnected = False : IsAnaOutsConnected = False : clsComAnaIns.bolAnaInsConnected = False
        Return New RunningProgram(inputLines)
    End Function

    <Fact>
    Public Sub HoseSetPointSetOnTheScreenReachesTheProbeModule()
        Using p As RunningProgram = Started("board PVH 0x80")
            Try
                WaitFor(Function() IsPVHModul)
                Dim frm As frmGSS = Open(Function() New frmGSS(), Sub(f) f.ShowDialog())
                Dim intSetPoint As Integer = CInt(PVHData.HoseTemp_new) + 10
                Press(frm.Controls.Find("btnPlus_PPomp", True).First(Function(c) c.Left = 273 AndAlso c.Top = 65))
                WaitFor(Function() PVHData.HoseTemp_new = intSetPoint)
                TapOn(frm, "btnClose")
                ' The probe check sends it in manual mode as setting 0, + 32768; the screen stored it.
                WaitFor(Function() p.Log.Contains("CS7 > 01 01 00 " & BitConverter.ToString(BitConverter.GetBytes(CUShort(intSetPoint + 32768))).Replace("-", " ")))
                Assert.Equal(intSetPoint, CInt(clsDataBase.mGetField(clsDataBase.TableName.Settings, "SET_DRYER_HOSE", "SET_ID=1")))
            Finally
                CloseAll()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub ProbeTemperaturesReachTheirBlocks()
        ' The PVH module's measurements + 32768: Pdiff, gas 180.5 °C; hose, compartment; ambient.
        Using p As RunningProgram = Started("board PVH 0x80", "mem PVH 2 0 0 0x80 0x0D 0x87 0xD2 0x80 0xDB 0x80 0xD2 0x80",
                                            "module 1 0x71 2 5", "sensor 1 1 TgasPhoton stC 1 120.0", "sensor 1 2 TambPhoton stC 1 25.0")
            WaitFor(Function() IsPVHModul)
            WaitFor(Function() pMeasureBlocks(31) IsNot Nothing AndAlso pBuffers.getLastValue(31) = 1805)
            Assert.Equal(210, pBuffers.getLastValue(29))
            Assert.Equal(219, pBuffers.getLastValue(27))
            ' With the analyser's own sensors fitted too, the dryer setting takes the probe's values.
            WaitFor(Function() pMeasureBlocks(30) IsNot Nothing AndAlso pMeasureBlocks(28) IsNot Nothing AndAlso pBuffers.getLastValue(30) = 1200)
            MainTgasSens = Constans.Main_Temp_Sens.Dryer : MainTambSens = Constans.Main_Temp_Sens.Dryer
            WaitFor(Function() pBuffers.getLastValue(17) = 1805 AndAlso pBuffers.getLastValue(16) = 210)
        End Using
    End Sub

    <Fact>
    Public Sub ASensorTakenOutAndPutBackShowsUnderItsModuleType()
        Dim lines As String() = {"warmup 0", "module 3 0x20 1 0", "sensor 3 0 CO_ELCH ppm 0 35"}
        Using p As RunningProgram = Started(lines)
            WaitFor(Function() Modules(3) IsNot Nothing)
            File.WriteAllLines(p.Dir & "input.txt", lines.Take(2))
            WaitFor(Function() Modules(3) Is Nothing, 60)
            File.WriteAllLines(p.Dir & "input.txt", lines)
            WaitFor(Function() Modules(3) IsNot Nothing)
            Assert.Equal("SensElch0", Modules(3).Name)
        End Using
    End Sub

    <Fact>
    Public Sub VoltageOutputRangeSetOnItsScreenReachesTheModule()
        ' O2 20.90 % drives output 8 (0-10 V, from 0 to 0 %: at its top), until its range is
        ' set to 0-5 V.
        Using p As RunningProgram = Started("board ANO", "sensor 1 0 O2_ELCH Procent 2 20.90")
            Try
                Measuring() ' outputs follow their gases outside the zeroing
                WaitFor(Function() p.Log.Contains("CS2 > 0A 08 00 10 27 00 00"))
                Dim frm As frmAnaOuts = Open(Of frmAnaOuts)(Sub() frmAnaOuts.ShowForm(40, frmAnaOuts.ANAOUT_TYPE.Voltage))
                TapOn(frm, "btnRange2")
                TapOn(frm, "btnSave")
                WaitFor(Function() p.Log.Contains("CS2 > 10 18 00 00 01 00 00"))
                WaitFor(Function() p.Log.Contains("CS2 > 0A 08 00 88 13 00 00"))
            Finally
                CloseAll()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub AnalogInputArrivingOnUsbReachesItsBlocks()
        Using p As RunningProgram = Started()
            Dim processes As New List(Of Process)
            Try
                ' The module's port COM3, a pty pair whose other end has the module's stand-in.
                File.WriteAllLines(p.Dir & "anains.txt", {"input 2 12345"})
                processes.Add(Process.Start(New ProcessStartInfo("socat", "pty,raw,echo=0,link=COM3 pty,raw,echo=0,link=COM3.anains") With {.WorkingDirectory = p.Dir, .UseShellExecute = False}))
                WaitFor(Function() File.Exists(p.Dir & "COM3.anains"))
                processes.Add(Process.Start(New ProcessStartInfo("mono", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "AnaIns.exe") & " COM3.anains anains.txt") With {.WorkingDirectory = p.Dir, .UseShellExecute = False}))
                Registry.LocalMachine.CreateSubKey("Drivers\Active\03").SetValue("Name", "COM3:")
                ' The panel's message window hands the USB-serial arrival on so.
                Threading.ThreadPool.QueueUserWorkItem(AddressOf modMain.InitUSBDevice)
                WaitFor(Function() clsComAnaIns.bolAnaInsConnected)
                ' Input 3: 12345 µV raw (block 101) and, scaled 1:1 into mA, 12.345 mA (block 109).
                WaitFor(Function() pBuffers.getLastValue(101) = 12345 AndAlso pBuffers.getLastValue(109) = 12345)
                Dim frm As frmAnaInList = Open(Function() New frmAnaInList(), Sub(f) f.ShowDialog())
                WaitFor(Function() TextOf(frm, "arrInputs2").EndsWith("(I)") AndAlso frm.Controls.Find("arrInputs2", True).First().Controls.Cast(Of Control).Any(Function(c) c.Text = "12.345 mA"))
            Finally
                CloseAll()
                Registry.LocalMachine.DeleteSubKey("Drivers\Active\03", False)
                For Each pr As Process In processes
                    If Not pr.HasExited Then pr.Kill()
                    pr.WaitForExit()
                Next
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub DigitalInputsStopAndStartThePlcMode()
        ' Inputs 0 and 1 high; a falling edge makes an input (normal polarity) active.
        Using p As RunningProgram = Started("board DIO", "mem DIO 2 1 0x03", "board NDR 0x80")
            Try
                WaitFor(Function() IsDigitIOsConnected AndAlso IsNafionDryer)
                Dim restarts As Func(Of Integer) = Function() Text.RegularExpressions.Regex.Matches(p.Log, "CS5 > 03 00 00 00 00").Count
                Dim frm As frmDigitIO = Open(Function() New frmDigitIO(), Sub(f) f.ShowDialog())
                ' Input 0: stop (the second function); input 1: start (the first).
                TapOn(frm, "btnFunc_1")
                WaitFor(Function() TextOf(frm, "btnSave") IsNot Nothing AndAlso frm.Controls.Find("btnSave", True).First().Enabled)
                TapOn(frm, "btnSave")
                WaitFor(Function() arrDigitInputs(0).IOFunction = clsDigitIO.DigIOFunction.Stop_signal)
                frm.Invoke(New MethodInvoker(Sub() CType(frm.Controls.Find("cbIOnumber", True).First(), ComboBox).SelectedIndex = 1))
                TapOn(frm, "btnFunc_0")
                TapOn(frm, "btnSave")
                WaitFor(Function() arrDigitInputs(1).IOFunction = clsDigitIO.DigIOFunction.Start_signal)
                CloseAll()

                ' In PLC mode the stop input brings the analyser to standby, and the start input
                ' from there to washing.
                WorkMode = Constans.Work_Mode.PLC
                ModePhase = Constans.Mode_Phase.Measurements
                File.AppendAllText(p.Dir & "input.txt", "mem DIO 2 1 0x02" & vbLf)
                WaitFor(Function() ModePhase = Constans.Mode_Phase.PLC_Standby)
                ' The dryer is restarted into standby once, on entering it, not again on each pass there.
                WaitFor(Function() PrevModePhase = Constans.Mode_Phase.PLC_Standby)
                Dim intRestarts As Integer = restarts()
                Threading.Thread.Sleep(6000)
                Assert.Equal(intRestarts, restarts())
                File.AppendAllText(p.Dir & "input.txt", "mem DIO 2 1 0x00" & vbLf)
                WaitFor(Function() ModePhase = Constans.Mode_Phase.PLC_Washing)
            Finally
                CloseAll()
            End Try
        End Using
    End Sub
End Class
