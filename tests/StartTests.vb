Imports mPhoton_S
Imports Xunit

''' <summary>
''' The program's start (frmMain's constructor, Load and first focus) run in-process.
''' </summary>
Public Class StartTests
    <Fact>
    Public Sub StartMakesTheMainScreenOpensTheDatabaseAndRunsTheJobs()
        Using p As New RunningProgram("sensor 1 0 O2_ELCH Procent 2 4.00")
            Assert.True(MainForm.Visible)
            Assert.Same(MainForm, StatusBar.Parent)
            Assert.Same(MainForm, NaviBar.Parent)
            Assert.Same(StatusBar, Clock.Parent)
            Assert.Same(MainForm, disp11.Parent)
            Assert.Equal(1, activeResScr)
            Assert.NotNull(PhotonMenu)
            Assert.NotNull(MainMenu)
            Assert.NotNull(QuickMenu)
            ' The CPU and the O2 module were found; the chosen operator is stored.
            Assert.NotNull(Modules(0))
            Assert.NotNull(pMeasureBlocks(BLOCK_NUMBER.O2))
            Assert.Equal(ActiveUserID, CInt(clsDataBase.mGetField(clsDataBase.TableName.Settings, "SET_LAST_USER")))
            ' The job loop asks the CPU for its values and ticks the clock.
            WaitFor(Function() p.Log.Contains("CS3 > 08") AndAlso Clock.Text <> "")
        End Using
    End Sub

    <Fact>
    Public Sub WithNothingAnsweringOnCOM2TheCPUErrorIsShownAndTheProgramGoesOn()
        Using p As New RunningProgram("sensor 1 0 O2_ELCH Procent 2 4.00")
            p.StopAnalyser()
            WaitFor(Function() OtherErrors(Constans.Error_.CPUError) AndAlso MainForm.FindHiError() = Colors_Scheme.RESULTS_ERROR, 60)
            Assert.Null(Modules(0))
            Dim strTime As String = Clock.Text
            WaitFor(Function() Clock.Text <> strTime)
            Assert.True(MainForm.Visible)
        End Using
    End Sub
End Class
