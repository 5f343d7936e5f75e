Imports System.IO
Imports System.Windows.Forms
Imports Xunit
Imports mPhoton_S

''' <summary>
''' Maintenance through the program's screens: a database backup recovered, a language imported
''' from the stick and chosen, the clock set.
''' </summary>
Public Class MaintenanceTests
    Implements IDisposable

    Private ReadOnly watchdog As Threading.Timer

    ''' <summary>A start on a copy of the made database, with the texts, fonts and screens the forms use.</summary>
    Public Sub New()
        NewDiskWithDatabase()
        mStructureDataCheck()
        clsResources.Init()
        clsLang.FontCreate()
        GlobalVariables.arrLang = New Hashtable
        clsLang.Language_LoadActive()
        NoDialog(AddressOf clsDataBase.InitBase)
        LoadSettings()
        GlobalVariables.Clock = New cClock
        GlobalVariables.StatusBar = New clsStatusBar
        ' A test fails instead of hanging: after two minutes every modal dialog is closed.
        watchdog = New Threading.Timer(Sub() Array.ForEach(Application.OpenForms.Cast(Of Form).Where(Function(f) f.Modal).ToArray(), Sub(f) f.BeginInvoke(New Action(AddressOf f.Close))), Nothing, 120000, 1000)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        watchdog.Dispose()
        clsDataBase.Dispose()
    End Sub

    ''' <summary>
    ''' Runs act on the UI thread once a form of type T is shown. The polling runs on the steady
    ''' clock, not on the WinForms timers, which follow the panel's clock.
    ''' </summary>
    Private Shared Sub WhenShown(Of T As Form)(act As Action(Of T))
        Dim sw As Diagnostics.Stopwatch = Diagnostics.Stopwatch.StartNew()
        Dim tmr As Threading.Timer = Nothing
        tmr = New Threading.Timer(Sub()
                                      Dim frm As T = Application.OpenForms.Cast(Of Form).ToArray().OfType(Of T)().FirstOrDefault(Function(f) f.Visible AndAlso f.IsHandleCreated)
                                      If frm IsNot Nothing Then frm.BeginInvoke(New Action(Sub() act(frm)))
                                      If frm IsNot Nothing OrElse sw.Elapsed.TotalSeconds > 60 Then tmr.Dispose()
                                  End Sub, Nothing, 100, 100)
    End Sub

    ''' <summary>The YES or OK of a question or message box.</summary>
    Private Shared Sub TapOk(dlg As mDecisionWindow)
        Tap(dlg.Controls.OfType(Of mGraphicButton)().First(Function(b) b.Code = 90))
    End Sub

    <Fact>
    Public Sub BackupIsRecoveredAndTheChangeIsGone()
        Dim intTavr As Integer = GlobalVariables.AVRtime
        Assert.True(AutomaticDataBaseBackup(False))
        Dim strBackup As String = Path.GetFileName(Directory.GetFiles(Constans.strBackup_Path, "mPhotonBase2_bkp*.sdf").Single())
        clsDataBase.mSaveRecord(clsDataBase.TableName.Settings, "SET_TAVR", (intTavr + 10).ToString, "SET_ID=1")
        LoadSettings()
        Assert.Equal(intTavr + 10, GlobalVariables.AVRtime)

        WhenShown(Of frmRestore)(Sub(frm)
                                     Tap(frm.Controls.OfType(Of mFrameLabel)().First(Function(l) l.Text = strBackup))
                                     WhenShown(Of mDecisionWindow)(AddressOf TapOk)
                                     Tap(frm.Controls("btnRecover"))
                                 End Sub)
        Dim frmRes As New frmRestore(True) With {.FileType_ = Constans.FileType.DataBaseBackup}
        frmRes.ShowDialog()

        Assert.Equal(intTavr, GlobalVariables.AVRtime)
        Assert.Equal(intTavr, CInt(clsDataBase.mGetField(clsDataBase.TableName.Settings, "SET_TAVR", "SET_ID=1")))
        ' The automatic backup is not due again within its weeks.
        clsDataBase.mSaveRecord(clsDataBase.TableName.Settings, "SET_DB_AUTO_BACKUP", "1", "SET_ID=1")
        Assert.False(AutomaticDataBaseBackup(True))
    End Sub

    <Fact>
    Public Sub StartWithTooManyResultsArchivesTheDatabaseAndPrunesTheOldestSessions()
        For i As Integer = 1 To 5
            Dim intSession As Integer = clsDataBase.mAddRecord(clsDataBase.TableName.Session, "S_DATE_CREATION, S_COUNT", "getdate(), 9000")
            clsDataBase.mExecuteQuery("INSERT INTO Result (R_DATETIME, R_SESSION_1) VALUES (getdate(), " & intSession & ")")
        Next
        Dim intArchives As Integer = clsDataBase.mCount(clsDataBase.TableName.IndexFile, "I_TYPE = 3")
        clsDataBase.Dispose()
        ' Past 43200 results the archive is not optional; any answer archives.
        WhenShown(Of frmDecisionAdvanced)(Sub(dlg) Tap(dlg.Controls.OfType(Of mGraphicButton)().First()))
        clsDataBase.InitBase()

        Assert.Single(Directory.GetFiles(Constans.strBackup_Path, "mPhotonBase2_archive_*.sdf"))
        Assert.Equal(intArchives + 1, clsDataBase.mCount(clsDataBase.TableName.IndexFile, "I_TYPE = 3"))
        Assert.Equal(1, clsDataBase.mCount(clsDataBase.TableName.Session))
        Assert.Equal(1, clsDataBase.mCount(clsDataBase.TableName.Result))
    End Sub

    <Fact>
    Public Sub LanguageImportedFromTheStickAndChosenChangesTheTexts()
        Dim strStick As String = Path.Combine(Path.GetTempPath(), "stick-" & Guid.NewGuid().ToString("N")) & "/"
        Directory.CreateDirectory(strStick & "mPhoton/import")
        File.WriteAllText(strStick & "mPhoton/import/slang_xx.lng", "txtLanguage||Xx" & vbCrLf & "frmMain_018||Aus" & vbCrLf)
        GlobalVariables.bolPenDrive = True
        GlobalVariables.strActiveUSB = strStick
        Try
            WhenShown(Of frmImageSelect2)(Sub(frm)
                                              Tap(frm.Controls("lblOperatorName_0"))
                                              WhenShown(Of mDecisionWindow)(Sub(dlg)
                                                                                TapOk(dlg)
                                                                                WhenShown(Of frmImageSelect2)(Sub(f) f.Close())
                                                                            End Sub)
                                              Tap(frm.Controls("btnClose"))
                                          End Sub)
            Dim frmSelect As New frmImageSelect2 With {.FileType_ = Constans.FileType.LangFile}
            frmSelect.ShowDialog()
            clsLang.Language_ReadAvailable()
            Assert.Contains(clsLang.arrLangAvailable, Function(l) l.marker = "xx" AndAlso l.name = "Xx")

            Assert.True(clsLang.Language_SetActive("xx"))
            clsLang.Language_LoadActive()
            Assert.Equal("Aus", GlobalVariables.arrLang("frmMain_018"))
            Assert.Equal("Yes", GlobalVariables.arrLang("txtYes"))
        Finally
            GlobalVariables.bolPenDrive = False
            clsLang.Language_SetActive("gb")
        End Try
    End Sub

    <Fact>
    Public Sub PowerKeyEndsTheProgramThroughItsShutdownWithTheWorkLogAndTheBackup()
        clsDataBase.Dispose()
        Using p As New RunningProgram("sensor 1 0 O2_ELCH Procent 2 4.00")
            Dim thProgram As Threading.Thread = Field(Of Threading.Thread)(p, "thProgram")
            WaitFor(Function() clsDataBase.mCount(clsDataBase.TableName.WorkLog, "W_EVENT = 0") = 1)
            File.AppendAllText(p.Dir & "input.txt", "key 1" & vbLf)
            WhenShown(Of mDecisionWindow)(AddressOf TapOk)
            WaitFor(Function() Not thProgram.IsAlive)
            WaitFor(Function() Not Field(Of Threading.Thread)(pCom, "irqThread").IsAlive)
            Assert.Contains("CS0 > 01 05 00 00 00", p.Log)
            ' Each dryer module is set to standby, the Peltier dryer (CS6) too.
            Assert.Contains("CS6 > 01 02 FF 00 00", p.Log)
            ' The automatic backup holds the run's closing row.
            GlobalVariables.bolWylaczProgram = False
            File.Copy(Constans.strDBAutoBackup_FilePath, Constans.strDB_FilePath, True)
            NoDialog(AddressOf clsDataBase.InitBase)
            Assert.Equal(1, clsDataBase.mCount(clsDataBase.TableName.WorkLog, "W_EVENT = 1"))
        End Using
    End Sub

    <Fact>
    Public Sub TimeSetOnTheCalendarShowsOnTheClockAndLeavesTheMachinesClock()
        GlobalVariables.ActiveUserID = 2
        LoadOperatorSettings(2)
        Dim strProbe As String = Constans.strHardDisk & "probe"
        Try
            WhenShown(Of frmTimeCalendar)(Sub(frm)
                                              Tap(frm.Controls("LabelHour"))
                                              Tap(Field(Of Control)(frm, "btnValueUp"))
                                              WhenShown(Of mDecisionWindow)(Sub(dlg)
                                                                                TapOk(dlg)
                                                                                WhenShown(Of frmTimeCalendar)(Sub(f) Tap(f.Controls("btnClose")))
                                                                            End Sub)
                                              Tap(frm.Controls("btnSave"))
                                          End Sub)
            Dim frmClock As New frmTimeCalendar
            frmClock.ShowDialog(True)
            frmClock.Dispose()

            GlobalVariables.Clock.RefreshTime()
            File.WriteAllText(strProbe, "")
            Dim dtMachine As Date = File.GetLastWriteTime(strProbe)
            Assert.Equal(dtMachine.AddHours(1).ToString("HH"), GlobalVariables.Clock.Text.Substring(0, 2))
            Assert.True(Math.Abs((Date.Now - dtMachine).TotalMinutes) > 50)
        Finally
            ' The panel's clock back on the machine's.
            File.WriteAllText(strProbe, "")
            Dim dt As Date = File.GetLastWriteTime(strProbe)
            Dim st As New SYSTEMTIME With {.Year = dt.Year, .Month = dt.Month, .Day = dt.Day, .Hour = dt.Hour, .Minute = dt.Minute, .Second = dt.Second}
            SetLocalTime(st)
        End Try
    End Sub
End Class
