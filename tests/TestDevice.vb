Imports System.Diagnostics
Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports mPhoton_S
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The device a test runs on. NewDisk: a fresh temporary device disk ("\Hard Disk\") with the
''' folders the panel had and every Constans path rebuilt from it. NewDiskWithDatabase: the same
''' with a copy of the database that the program's own start steps (frmMain.StartBase) made once
''' per test run. NoDialog: runs code that must not put up a modal dialog. Tap and WhenShown: a
''' finger's tap, and a form driven as soon as it is shown. RunningProgram: the
''' program started in-process as Sub Main starts it, with the analyser stand-in on COM2.
''' </summary>
Public Module TestDevice
    Private strDatabasePath As String

    Public Function NewDisk() As String
        Dim root As String = Path.Combine(Path.GetTempPath(), "mphoton-" & Guid.NewGuid().ToString("N")) & "/"
        Directory.CreateDirectory(root & "Tools")
        Directory.CreateDirectory(root & "mPhoton/data/language")
        Directory.CreateDirectory(root & "mPhoton/data/ixralor")
        Constans.strHardDisk = root
        clsResources.InitFolders()
        Return root
    End Function

    Public Function NewDiskWithDatabase() As String
        ' Made once a run: run-tests.sh names a folder (TESTS_DATABASE) that its test processes share.
        Dim strShared As String = Environment.GetEnvironmentVariable("TESTS_DATABASE")
        If strDatabasePath Is Nothing AndAlso strShared <> "" AndAlso File.Exists(strShared & Constans.strDBmirror_File) Then strDatabasePath = strShared
        If strDatabasePath Is Nothing Then
            NewDisk()
            NoDialog(AddressOf frmMain.StartBase)
            clsDataBase.Dispose()
            strDatabasePath = Constans.strDB_Path
            If strShared <> "" Then
                File.Copy(strDatabasePath & Constans.strDB_File, strShared & Constans.strDB_File)
                File.Copy(strDatabasePath & Constans.strDBmirror_File, strShared & Constans.strDBmirror_File)
            End If
        End If
        Dim root As String = NewDisk()
        Directory.CreateDirectory(Constans.strDB_Path)
        File.Copy(strDatabasePath & Constans.strDB_File, Constans.strDB_FilePath)
        File.Copy(strDatabasePath & Constans.strDBmirror_File, Constans.strDBmirror_FilePath)
        Return root
    End Function

    ''' <summary>Runs act and fails, instead of hanging, when the program's error paths put up a modal dialog meanwhile.</summary>
    Public Sub NoDialog(ByVal act As Action)
        Dim strShown As String = Nothing
        Using tmr As New System.Windows.Forms.Timer With {.Interval = 300}
            AddHandler tmr.Tick, Sub()
                                     For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
                                         If f.Modal Then strShown &= f.GetType().Name & " " & f.Text & "; " : f.Close()
                                     Next
                                 End Sub
            tmr.Start()
            act()
        End Using
        Assert.Null(strShown)
    End Sub

    ''' <summary>Waits up to intSeconds for condition, then asserts it.</summary>
    Public Sub WaitFor(ByVal condition As Func(Of Boolean), Optional ByVal intSeconds As Integer = 20)
        Dim dtEnd As DateTime = DateTime.Now.AddSeconds(intSeconds)
        While Not Holds(condition) AndAlso DateTime.Now < dtEnd
            Thread.Sleep(20)
        End While
        Assert.True(condition())
    End Sub

    ''' <summary>The condition; not yet while the program's thread changes the forms it looks through.</summary>
    Private Function Holds(ByVal condition As Func(Of Boolean)) As Boolean
        Try
            Return condition()
        Catch ex As InvalidOperationException
            Return False
        End Try
    End Function

    ''' <summary>A private field of obj, as its own class reads it.</summary>
    Public Function Field(Of T)(obj As Object, strName As String) As T
        Return CType(obj.GetType().GetField(strName, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(obj), T)
    End Function

    ''' <summary>A tap: MouseDown, MouseUp and Click, as the control would get them.</summary>
    Public Sub Tap(ByVal ctl As Control)
        Dim args As New MouseEventArgs(MouseButtons.Left, 1, 1, 1, 0)
        For Each strName As String In {"OnMouseDown", "OnMouseUp", "OnClick"}
            GetType(Control).GetMethod(strName, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(ctl, New Object() {args})
        Next
    End Sub

    ''' <summary>Runs act once, on the UI thread, as soon as a form of type T is shown.</summary>
    Public Sub WhenShown(Of T As Form)(ByVal act As Action(Of T))
        Dim tim As New System.Windows.Forms.Timer With {.Interval = 100}
        AddHandler tim.Tick, Sub()
                                 Dim frm As T = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(f) f.Visible)
                                 If frm Is Nothing Then Return
                                 tim.Stop()
                                 act(frm)
                             End Sub
        tim.Start()
    End Sub

    ''' <summary>The continuous mode's zeroing after the warm-up brought to its end: it measures.</summary>
    Public Sub Measuring()
        GlobalVariables.ZeroingTime = 0
        GlobalVariables.ContinousZeroingTimeEnd = Date.Now
        WaitFor(Function() GlobalVariables.ContinousPhase = Constans.Continous.Measurements, 60)
    End Sub

    ''' <summary>
    ''' The program as Sub Main runs it, on a thread of its own, in a disk with the shared database,
    ''' with the registry keys the panel had, COM2 a pty pair in the disk's folder (the working
    ''' directory meanwhile) and the analyser stand-in on its other end, reading the given input
    ''' lines (input.txt; its log is orders.log). It returns once an operator, the first of the
    ''' select form, is chosen and the main screen is up. Dispose stops the job loop, waits for the
    ''' jobs that run, closes the program, ends its job loop through its own shutdown and ends the stand-ins.
    ''' </summary>
    Public Class RunningProgram
        Implements IDisposable

        Public ReadOnly Dir As String
        Private ReadOnly strOldDir As String = Environment.CurrentDirectory
        Private ReadOnly processes As New List(Of Process)
        Private thProgram As Thread

        Public Sub New(ByVal ParamArray inputLines As String())
            Dir = NewDiskWithDatabase()
            File.WriteAllLines(Dir & "input.txt", inputLines)
            Launch()
        End Sub

        ''' <summary>The program closed and started again on the same disk, as after switching the device off and on.</summary>
        Public Sub Restart()
            Dispose()
            Launch()
        End Sub

        ''' <summary>The analyser stand-in ended: nothing answers on COM2 any more.</summary>
        Public Sub StopAnalyser()
            processes(1).Kill()
            processes(1).WaitForExit()
        End Sub

        Private Sub Launch()
            processes.Clear()
            For Each strFile As String In {"COM2", "COM2.analyser", "orders.log"}
                File.Delete(Dir & strFile)
            Next
            Start("socat", "pty,raw,echo=0,link=COM2 pty,raw,echo=0,link=COM2.analyser")
            WaitFor(Function() File.Exists(Dir & "COM2.analyser"))
            Start("mono", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Analyser.exe") & " COM2.analyser input.txt orders.log")
            WaitFor(Function() File.Exists(Dir & "orders.log") AndAlso Log.Contains("listening"))
            Registry.LocalMachine.CreateSubKey("Drivers\Active\02").SetValue("Name", "COM2:")
            Environment.CurrentDirectory = Dir
            GlobalVariables.MainForm = Nothing
            GlobalVariables.OperatorSelect = Nothing
            ' The work mode as a new process has it: the first job pass starts the continuous mode.
            GlobalVariables.WorkMode = Nothing
            GlobalVariables.ContinousPhase = Nothing
            GlobalVariables.TestMode = False
            thProgram = New Thread(AddressOf frmMain.Main)
            thProgram.Start()
            WaitFor(Function() GlobalVariables.OperatorSelect IsNot Nothing AndAlso GlobalVariables.OperatorSelect.Visible AndAlso GlobalVariables.OperatorSelect.IsHandleCreated)
            GlobalVariables.OperatorSelect.Invoke(New MethodInvoker(
                Sub()
                    Tap(GlobalVariables.OperatorSelect.Controls("lblOperatorName_0"))
                    Tap(GlobalVariables.OperatorSelect.Controls("btnClose"))
                End Sub))
            WaitFor(Function() GlobalVariables.ActiveUserID > 0 AndAlso GlobalVariables.bolTimerEnabled)
            ' The first job pass has started the continuous mode (and logged the start).
            WaitFor(Function() GlobalVariables.WorkMode <> Constans.Work_Mode.Idle)
        End Sub


        ''' <summary>What the analyser stand-in logged so far.</summary>
        Public ReadOnly Property Log As String
            Get
                Using r As New StreamReader(New FileStream(Dir & "orders.log", FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
                    Return r.ReadToEnd()
                End Using
            End Get
        End Property

        Private Sub Start(ByVal strFile As String, ByVal strArgs As String)
            processes.Add(Process.Start(New ProcessStartInfo(strFile, strArgs) With {.WorkingDirectory = Dir, .UseShellExecute = False}))
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            GlobalVariables.bolTimerEnabled = False
            ' The running jobs and a zeroing (its own pool thread) end with their serial orders. After a zeroing, job 16 reads
            ' every module's 1024 flash pages again (UpdateCRCinSensors): up to about a minute here, longer under load.
            WaitFor(Function() GlobalVariables.intBusyThreads = 0 AndAlso Not GlobalVariables.SendCO2ZeroLevel, 300)
            ' Application.Exit, as the program's own shutdown ends it (frmMain.vb:499), with the quick menu hidden first:
            ' its hide timer, pending for 6 s after the start, would tick on the closed status bar.
            ' Mono posts that quit to the main form's window and drops it once the window's destroy has been handled; the thread
            ' would idle on in its loop and handle the next started program's windows too (the invalid areas of a window changed
            ' by two threads: Mono's X11 race). So the quit also goes, through Mono's internal PostMessage, to a window of the
            ' thread that stands, each second until the thread has left Sub Main.
            If GlobalVariables.MainForm IsNot Nothing AndAlso GlobalVariables.MainForm.IsHandleCreated Then
                Dim keeper As Control = Nothing
                GlobalVariables.MainForm.Invoke(New MethodInvoker(Sub()
                                                                     GlobalVariables.QuickMenu.Hide()
                                                                     keeper = New Control
                                                                     keeper.CreateControl()
                                                                     Application.Exit()
                                                                 End Sub))
                Dim post As MethodInfo = GetType(Control).Assembly.GetType("System.Windows.Forms.XplatUI").GetMethods(BindingFlags.NonPublic Or BindingFlags.Static).Single(Function(m) m.Name = "PostMessage" AndAlso m.GetParameters().Length = 4)
                Dim quit As Object() = {keeper.Handle, [Enum].ToObject(post.GetParameters()(1).ParameterType, &H12), IntPtr.Zero, IntPtr.Zero} ' WM_QUIT
                For i As Integer = 1 To 30
                    If thProgram.Join(1000) Then Exit For
                    post.Invoke(Nothing, quit)
                Next
            End If
            Assert.False(thProgram.IsAlive)
            ' Then the job loop ends through the program's own shutdown, as Yes to the power key's question sets it
            ' (frmMain.ShowShutDownWnd): it closes the serial line, the servers, the database and the skin, and leaves its loop.
            Dim thTimTick As Thread = If(GlobalVariables.MainForm Is Nothing, Nothing, Field(Of Thread)(GlobalVariables.MainForm, "thTimTick"))
            If thTimTick IsNot Nothing AndAlso thTimTick.IsAlive Then
                GlobalVariables.bolShuttingDownWndOpen = True
                GlobalVariables.bolShuttingDownConfirmed = True
                GlobalVariables.bolWylaczProgram = True
                GlobalVariables.bolTimerEnabled = True
                Assert.True(thTimTick.Join(60000))
            End If
            ' As a new process has them: the database works again, a later start asks before it shuts down.
            GlobalVariables.bolWylaczProgram = False
            GlobalVariables.bolShuttingDownWndOpen = False
            GlobalVariables.bolShuttingDownConfirmed = False
            clsDataBase.Dispose()
            Environment.CurrentDirectory = strOldDir
            For Each p As Process In Enumerable.Reverse(processes) ' the analyser before its pty, which it leaves when the pty goes
                If Not p.HasExited Then p.Kill()
                p.WaitForExit()
            Next
        End Sub
    End Class
End Module
