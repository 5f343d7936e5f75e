Imports System.Windows.Forms
Imports mPhoton_S
Imports Xunit

''' <summary>
''' Driving the started program's screens: OnScreen runs on the program's UI thread, WhenShown
''' drives a form that a tap opens modally, TypeOn types on the text or numeric keyboard.
''' </summary>
Public Module MenuScreens
    ''' <summary>A warmed-up analyser of O2, gas temperature, CO2 and CO.</summary>
    Public ReadOnly Analyser As String() = {"warmup 0", "sensor 1 0 O2_ELCH Procent 2 4.00", "sensor 1 1 TgasPhoton stC 1 180.5", "sensor 2 0 CO2_IR Procent 2 12.40", "sensor 3 0 CO_ELCH ppm 0 120"}

    ''' <summary>Runs act on the program's UI thread; modal forms still open after 30 s are closed and fail it.</summary>
    Public Sub OnScreen(ByVal act As Action)
        Dim ar As IAsyncResult = MainForm.BeginInvoke(act)
        Dim strOpen As String = Nothing
        For i As Integer = 1 To 3
            If ar.AsyncWaitHandle.WaitOne(30000) Then Exit For
            MainForm.Invoke(New MethodInvoker(Sub()
                                                  For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
                                                      If f.Modal Then strOpen &= f.GetType().Name & " " : f.Close()
                                                  Next
                                              End Sub))
        Next
        Assert.True(ar.IsCompleted)
        MainForm.EndInvoke(ar)
        Assert.Null(strOpen)
    End Sub

    ''' <summary>Answers the question box shown with code 90 (yes) or 254 (no).</summary>
    Public Sub Answer(ByVal code As Integer)
        WhenShown(Of mDecisionWindow)(Sub(dlg) Tap(dlg.Controls.OfType(Of mGraphicButton)().First(Function(b) b.Code = code)))
    End Sub

    ''' <summary>Types text on the keyboard shown (frmKeybord or frmKeybordNum) and confirms it.</summary>
    Public Sub TypeOn(ByVal kbd As Form, ByVal text As String)
        For Each c As Char In text
            Tap(kbd.Controls.OfType(Of clsButton)().First(Function(b) b.Text = c.ToString))
        Next
        If TypeOf kbd Is frmKeybord Then
            Tap(kbd.Controls("kb_btn_large_r6_8"))
        Else
            Tap(kbd.Controls.OfType(Of clsButton)().First(Function(b) b.Text = "" AndAlso b.Left = 411))
        End If
    End Sub

    ''' <summary>In the form f: the field tapped and text typed on the keyboard K it opens.</summary>
    Public Sub TypeIn(Of K As Form)(ByVal f As Form, ByVal field As String, ByVal text As String)
        TypeIn(Of K)(f.Controls.Find(field, True)(0), text)
    End Sub

    ''' <summary>The control tapped and text typed on the keyboard K it opens.</summary>
    Public Sub TypeIn(Of K As Form)(ByVal ctl As Control, ByVal text As String)
        WhenShown(Of K)(Sub(kbd) TypeOn(kbd, text))
        Tap(ctl)
    End Sub

    ''' <summary>The editor T, once shown, filled by fill, then saved and closed with its buttons.</summary>
    Public Sub FillAndSave(Of T As Form)(ByVal fill As Action(Of T))
        WhenShown(Of T)(Sub(f)
                            fill(f)
                            Tap(f.Controls.Find("btnSave", True)(0))
                            Tap(f.Controls.Find("btnClose", True)(0))
                        End Sub)
    End Sub

    ''' <summary>The menu opened at the level that starts with item code.</summary>
    Public Sub OpenMenu(ByVal code As Integer)
        MainMenu.Show()
        MainMenu.SetMenuOnPosition(code)
    End Sub

    ''' <summary>The bar of menu item code on the level shown.</summary>
    Public Function Bar(ByVal code As Integer) As mMenuBar
        Return MainMenu.Controls.OfType(Of mMenuBar)().First(Function(b) b.Code = code)
    End Function

    ''' <summary>A tap on the bar, then on its extra button number.</summary>
    Public Sub TapExtra(ByVal bar As mMenuBar, ByVal number As Integer)
        Tap(bar)
        Tap(bar.AdditionalControls(number))
    End Sub

    Public Function Setting(ByVal strColumn As String) As Integer
        Return CInt(clsDataBase.mGetField(clsDataBase.TableName.Settings, strColumn))
    End Function
End Module

''' <summary>
''' The menu of the started program: settings saved with the navigation bar or at once, a level
''' left unsaved, device settings, the work modes and their editors, the quick menu.
''' </summary>
Public Class MenuTests
    Implements IDisposable

    Private ReadOnly program As New RunningProgram(Analyser)

    Public Sub Dispose() Implements IDisposable.Dispose
        program.Dispose()
    End Sub

    <Fact>
    Public Sub AUnitChosenOnItsBarAndSavedLandsInTheOperatorsSettings()
        OnScreen(Sub()
                     OpenMenu(PhotonMenu.ParametersTmp01)
                     TapExtra(Bar(20), 1) ' °F
                     Assert.True(MainMenu.NavigationBar.BtnTable(2).Enabled)
                     Tap(MainMenu.NavigationBar.BtnTable(2))
                     Assert.False(MainMenu.NavigationBar.BtnTable(2).Enabled)
                 End Sub)
        Assert.Equal(Constans.UnitSS.stF, UnitTemp)
        Dim psID As Object = clsDataBase.mGetField(clsDataBase.TableName.Person, "P_SETTINGS", "P_ID = " & ActiveUserID)
        Assert.Equal(3, CInt(clsDataBase.mGetField(clsDataBase.TableName.PersonSettings, "PS_TEMP_UNIT", "PS_ID = " & psID.ToString)))
    End Sub

    <Fact>
    Public Sub ASettingLeftUnsavedIsAskedAboutAndDroppedOnNo()
        Dim bytNOx As Byte = NOinNOx
        OnScreen(Sub()
                     OpenMenu(PhotonMenu.ParametersTmp01)
                     TapExtra(Bar(18), CInt(IIf(bytNOx = 95, 1, 0)))
                     Answer(254)
                     Tap(MainMenu.NavigationBar.BtnTable(1))
                 End Sub)
        Assert.Equal(0, PhotonMenu.LevelNumber)
        Assert.Equal(bytNOx, NOinNOx)
    End Sub

    <Fact>
    Public Sub TheCO2UnitChosenOnLevel25IsStoredAndShownAfterARestart()
        OnScreen(Sub()
                     OpenMenu(PhotonMenu.ParametersTmp01)
                     Tap(Bar(23))
                     TapExtra(MainMenu.Controls.OfType(Of mMenuBar)().First(Function(b) b.ValueData = 98), 0) ' ppm
                 End Sub)
        Assert.Equal(0, Setting("SET_BLOCK98_UNIT"))
        program.Restart()
        Assert.Equal(CInt(Constans.UnitSS.ppm), pMeasureBlocks(98).displayUnit.PhotonCode)
    End Sub

    <Fact>
    Public Sub APpmGasChosenInPercentShowsItsValue()
        WaitFor(Function() pMeasureBlocks(5) IsNot Nothing)
        OnScreen(Sub()
                     OpenMenu(PhotonMenu.ParametersTmp01)
                     Tap(Bar(23))
                     TapExtra(MainMenu.Controls.OfType(Of mMenuBar)().First(Function(b) b.ValueData = 5), 1) ' %
                 End Sub)
        ' CO's tile: 120 ppm is 0.0120 %.
        WaitFor(Function() MainForm.Controls.Find("labValue", True).Any(Function(l) TypeOf l.Parent Is clsResDisplay AndAlso CType(l.Parent, clsResDisplay).BlockNumber = 5 AndAlso l.Text = "0.0120"))
    End Sub

    <Fact>
    Public Sub Level12CountsTheScreenshotsItsLevelBelowLists()
        OnScreen(Sub()
                     Tap(NaviBar.BtnTable(7)) ' a screenshot
                     OpenMenu(102)
                     Assert.Equal("1", Bar(105).ValueText)
                     Tap(Bar(105))
                     Assert.Equal(1, PhotonMenu.PrintScrFilesList.Length)
                 End Sub)
    End Sub

    <Fact>
    Public Sub TheBacklightChosenIsStoredAndSentToThePC104Controller()
        OnScreen(Sub()
                     OpenMenu(PhotonMenu.AnalyzerSettings)
                     TapExtra(Bar(32), 1)
                 End Sub)
        Assert.Equal(10, Setting("SET_BACKLIGHT"))
        WaitFor(Function() program.Log.Contains("CS0 > 02 0A"))
    End Sub

    <Fact>
    Public Sub TheThermocoupleTypeIsSavedOnLevel10AndSentToTheCPU()
        WaitFor(Function() pMeasureBlocks(BLOCK_NUMBER.TgasPhoton) IsNot Nothing)
        OnScreen(Sub()
                     OpenMenu(93) ' level 10, whose bar on level 3 the code leaves disabled
                     Tap(Bar(94))
                     Tap(MainMenu.NavigationBar.BtnTable(2))
                 End Sub)
        Assert.Equal(CInt(AnalyserProbeType), Setting("SET_ANALYSER_PROBE_TYPE"))
        WaitFor(Function() program.Log.Contains("CS3 > 0A 01 10 00 01 01 " & CInt(AnalyserProbeType).ToString("X2")))
    End Sub

    <Fact>
    Public Sub TheLambdaFormulaIsSwitchedAndStored()
        Dim eqBefore As Constans.LambdaCompute = LambdaEquationType
        OnScreen(Sub()
                     OpenMenu(48)
                     Tap(Bar(54))
                 End Sub)
        Assert.NotEqual(eqBefore, LambdaEquationType)
        Assert.Equal(CInt(LambdaEquationType), Setting("SET_LAMBDA_EQUATION"))
    End Sub

    <Fact>
    Public Sub ACyclicModeStartedFromLevel5RunsItsPhases()
        ' The zeroing after the warm-up is brought to its end; the start buttons wait for it.
        Measuring()
        OnScreen(Sub()
                     OpenMenu(PhotonMenu.ModesMode)
                     Tap(Bar(43))
                     Assert.True(Bar(43).AdditionalControls(0).Enabled)
                     Tap(Bar(43).AdditionalControls(0))
                 End Sub)
        Assert.Equal(Constans.Work_Mode.Cyclic, WorkMode)
        Assert.False(bolMenuVisible)
        WaitFor(Function() NaviBar.GetLeftButton(LeftBtn.Start), 60)
        OnScreen(Sub() Tap(NaviBar.BtnTable(LeftBtn.Start)))
        Assert.Equal(Constans.Cyclic.Zeroing, CyclicPhase)
        CyclicBeforeMeasurementStart = Date.Now ' the zeroing's last step, brought forward
        WaitFor(Function() program.Log.Contains("CS3 > 06"))
        CyclicZeroingTimeEnd = Date.Now
        WaitFor(Function() CyclicPhase = Constans.Cyclic.Measurements)
    End Sub

    <Fact>
    Public Sub ATimetableTimeEditedIsSaved()
        OnScreen(Sub()
                     OpenMenu(PhotonMenu.ModesMode)
                     FillAndSave(Of frmSchedulerWorkCycle)(Sub(f)
                                                               TypeIn(Of frmKeybordNum)(f, "arrLabelM_value 6", "45")
                                                               ' The same time typed as a sum left pending at OK (30 + 15): OK applies it, so 45 is saved.
                                                               TypeIn(Of frmKeybordNum)(f, "arrLabelM_value 6", "30+15")
                                                           End Sub)
                     TapExtra(Bar(44), 1)
                 End Sub)
        Dim rec As Collection = clsDataBase.mGetRecord(clsDataBase.TableName.TimeCycle, "*", "T_ID=1")
        Assert.Equal(45 * 60, CInt(rec("T_PERIOD_M" & rec("T_PERIOD_MEMORY_INDEX").ToString & "_MEASURMENT_TIME")) Mod 3600)
        ' A keypad for a unit the Unit table has no record of (kW, a user variable's own) returns that unit, not the timetable keypad's (min).
        Dim res As NumKbdResult = Nothing
        OnScreen(Sub()
                     WhenShown(Of frmKeybordNum)(Sub(k) TypeOn(k, "50"))
                     res = frmKeybordNum.EditNumber("5", 0, 1000, "y", "kW", "", False, False)
                 End Sub)
        Assert.Equal("kW", res.unit)
    End Sub

    <Fact>
    Public Sub TheQuickMenuOpensTheWorkModes()
        OnScreen(Sub()
                     Tap(StatusBar)
                     Tap(QuickMenu.Controls.OfType(Of mGraphicButton)().First(Function(b) b.Number = 2))
                 End Sub)
        Assert.Equal(5, PhotonMenu.LevelNumber)
        Assert.True(bolMenuVisible)
        ' The n-point and delayed cyclic modes' status bar icons open them too.
        For Each mode In {(Constans.Work_Mode.nPoint, IcoStatus.nPoint), (Constans.Work_Mode.DelayedCyclic, IcoStatus.DelayedCyclic)}
            OnScreen(Sub()
                         MainMenu.CloseMenu(Nothing, Nothing)
                         WorkMode = mode.Item1
                         StatusBar.RefreshStatusBar()
                         Tap(Field(Of StatusControl())(StatusBar, "arrStatusIcolist")(mode.Item2))
                     End Sub)
            Assert.Equal(5, PhotonMenu.LevelNumber)
            Assert.True(bolMenuVisible)
        Next
    End Sub

End Class
