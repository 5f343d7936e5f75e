Imports System.Drawing
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports mPhoton_S
Imports Xunit

''' <summary>
''' Sessions and the USB stick with the program running: recording, the archive, the export to the
''' stick, screenshots and the document files.
''' </summary>
Public Class SessionTests
    Public Const O2 As String = "sensor 1 0 O2_ELCH Procent 2 20.90"
    Public Const CO As String = "sensor 3 0 CO_ELCH ppm 0 35"
    Private Shared ReadOnly handled As New HashSet(Of Form)

    ''' <summary>Runs act on the program's thread, without waiting, once a new form of type T shows.</summary>
    Friend Shared Function OnForm(Of T As Form)(ByVal act As Action(Of T)) As T
        Dim frm As T = Nothing
        WaitFor(Function()
                    frm = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(f) f.Visible AndAlso f.IsHandleCreated AndAlso Not handled.Contains(f))
                    Return frm IsNot Nothing
                End Function)
        ' As a finger would, only once the window's modal loop runs.
        Threading.Thread.Sleep(300)
        handled.Add(frm)
        frm.BeginInvoke(New MethodInvoker(Sub() act(frm)))
        Return frm
    End Function

    ''' <summary>Answers the next message or question box with its first button (OK, Yes).</summary>
    Friend Shared Sub Yes()
        OnForm(Of mDecisionWindow)(Sub(d) Tap(d.Controls.OfType(Of mGraphicButton)().First(Function(b) b.Code = 90)))
    End Sub

    Friend Shared Sub OnProgram(ByVal act As MethodInvoker)
        MainForm.BeginInvoke(act)
    End Sub

    ''' <summary>A session recorded with the save button of the main screen, over intResults rows.</summary>
    Friend Shared Function RecordSession(ByVal intResults As Integer) As Integer
        ' The save button shows once the start's zeroing is over.
        Measuring()
        OnProgram(Sub() Tap(NaviBar.BtnTable(5)))
        Yes()
        WaitFor(Function() session_1ID > 0)
        Dim SID As Integer = session_1ID
        WaitFor(Function() clsDataBase.mCount(clsDataBase.TableName.Result, "R_SESSION_1=" & SID) >= intResults)
        OnProgram(Sub() Tap(NaviBar.BtnTable(5)))
        Yes()
        WaitFor(Function() session_1ID = 0)
        ' StopRecording clears it first; StoreSessionToDB writes S_COUNT and S_DURATION after it, on the program's thread.
        MainForm.Invoke(New MethodInvoker(Sub() Assert.Equal(0, session_1ID)))
        Return SID
    End Function

    ''' <summary>
    ''' The stick: a folder the USB-disk storage profile names, made while the program runs (after
    ''' the one an earlier test named is gone).
    ''' </summary>
    Friend Shared Function PlugStick(ByVal p As RunningProgram) As String
        Registry.LocalMachine.DeleteSubKey("System\StorageManager\Profiles\USBHDProfile", False)
        WaitFor(Function() Not bolPenDrive)
        Registry.LocalMachine.CreateSubKey("System\StorageManager\Profiles\USBHDProfile").SetValue("Folder", p.Dir.Trim("/"c) & "/stick")
        Directory.CreateDirectory(p.Dir & "stick")
        WaitFor(Function() bolPenDrive)
        Return p.Dir & "stick/"
    End Function

    <Fact>
    Public Sub RecordedSessionHoldsTheValuesAndItsExportToTheStickToo()
        Using p As New RunningProgram(O2, CO)
            Dim strStick As String = PlugStick(p)
            Dim SID As Integer = RecordSession(3)

            Dim rec As Collection = clsDataBase.mGetRecord(clsDataBase.TableName.Session, "*", "S_ID=" & SID)
            Assert.True(CInt(rec("S_COUNT")) >= 3)
            Assert.Equal(CInt(FindSessionTime(SID).TotalSeconds), CInt(rec("S_DURATION")))
            Dim res As Collection = clsDataBase.mGetRecord(clsDataBase.TableName.Result, "*", "R_SESSION_1=" & SID, "R_ID DESC")
            Assert.Equal(2090, CInt(res("R_0_VALUE")))
            Assert.Equal(35, CInt(res("R_5_VALUE")))

            ' The CSV button of the session's bar (the newest first) on the sessions level of the quick menu.
            OnProgram(Sub()
                          Tap(StatusBar)
                          Tap(QuickMenu.Controls.OfType(Of mGraphicButton)().First(Function(b) b.Number = 5))
                          TapExtra(Bar(PhotonMenu.SessionsLevelStart), 0)
                      End Sub)
            Dim frm As frmExport = OnForm(Of frmExport)(Sub(f) Tap(f.Controls("btnExport")))
            Yes()
            ' Its close button closes and disposes the window; the program goes on.
            frm.BeginInvoke(New MethodInvoker(Sub() Tap(frm.Controls("btnClose"))))
            WaitFor(Function() frm.IsDisposed)
            OnScreen(Sub() Assert.True(bolMenuVisible))
            Dim strCsv As String = File.ReadAllText(Directory.GetFiles(strStick & "mPhoton/results/", "session_" & SID & "_*.csv").Single())
            Assert.Contains("""20,9"";""%"";""35"";""ppm"";", strCsv)

            ' As a 3XL session (cycle 2 on its rows), its RP export lands on the stick with the mode byte &H20 + the cycle.
            clsDataBase.mSaveRecord(clsDataBase.TableName.Session, "S_TYPE", "@type", "S_ID = @id", New Object() {"@type", CInt(Constans.Work_Mode._3XL), "@id", SID})
            clsDataBase.mSaveRecord(clsDataBase.TableName.Result, "R_CYCLE_NUMBER", "@cycle", "R_SESSION_1 = @id", New Object() {"@cycle", 2, "@id", SID})
            OnProgram(Sub()
                          Tap(StatusBar)
                          Tap(QuickMenu.Controls.OfType(Of mGraphicButton)().First(Function(b) b.Number = 5))
                          TapExtra(Bar(PhotonMenu.SessionsLevelStart), 0)
                      End Sub)
            frm = OnForm(Of frmExport)(Sub(f)
                                           CType(f.Controls("cbFileType"), ComboBox).SelectedIndex = 1
                                           Tap(f.Controls("btnExport"))
                                       End Sub)
            Yes()
            ' CSV chosen back before the close, as the window keeps its last file type (registry) for the next export.
            frm.BeginInvoke(New MethodInvoker(Sub()
                                                  CType(frm.Controls("cbFileType"), ComboBox).SelectedIndex = 0
                                                  Tap(frm.Controls("btnClose"))
                                              End Sub))
            WaitFor(Function() frm.IsDisposed)
            Dim bytRp As Byte() = File.ReadAllBytes(Assert.Single(Directory.GetFiles(strStick & "mPhoton/results/", "session_" & SID & "_*.rp")))
            Assert.Equal(&H22, CInt(bytRp(2)))
        End Using
    End Sub

    <Fact>
    Public Sub ArchivedSessionShowsOnTheResultScreensUntilTheLeftButton()
        Using p As New RunningProgram(O2, CO)
            Dim SID As Integer = RecordSession(2)
            AVRtime = 2
            File.WriteAllLines(p.Dir & "input.txt", {O2.Replace("20.90", "15.00")})
            WaitFor(Function() pBuffers.getLastValue(0) = 1500)

            OnProgram(Sub() clsGraph.loadSession(SID))
            WaitFor(Function() bolArchiveSession)
            Assert.Equal(2090, pBuffers_tmp.getSessionAVR(0))
            WaitFor(Function() disp11.Controls.OfType(Of clsLabel2)().Any(Function(l) l.Text = "20.90"))
            WaitFor(Function() mGraph.graph_.LinesPoints(0) IsNot Nothing)

            MainForm.Invoke(New MethodInvoker(Sub() Tap(NaviBar.BtnTable(LeftBtn.ExitOffline))))
            Assert.False(bolArchiveSession)

            ' A session at 21.00 % after a first row at 20.00 %: on the graph screen its average, near the top, is labelled there (from 82), not at the bottom (267).
            File.WriteAllLines(p.Dir & "input.txt", {O2.Replace("20.90", "20.00")})
            WaitFor(Function() pBuffers.getLastValue(0) = 2000)
            OnProgram(Sub() Tap(NaviBar.BtnTable(5)))
            Yes()
            WaitFor(Function() session_1ID > 0 AndAlso clsDataBase.mCount(clsDataBase.TableName.Result, "R_SESSION_1=" & session_1ID) >= 1)
            Dim SID2 As Integer = session_1ID
            File.WriteAllLines(p.Dir & "input.txt", {O2.Replace("20.90", "21.00")})
            WaitFor(Function() clsDataBase.mCount(clsDataBase.TableName.Result, "R_SESSION_1=" & SID2) >= 10, 40)
            OnProgram(Sub() Tap(NaviBar.BtnTable(5)))
            Yes()
            WaitFor(Function() session_1ID = 0)
            OnProgram(Sub() clsGraph.loadSession(SID2))
            WaitFor(Function() bolArchiveSession)
            OnProgram(Sub() Tap(NaviBar.BtnTable(8)))
            WaitFor(Function() bigGraph.labMinVal.Text = "20.00")
            OnScreen(Sub() Assert.InRange(bigGraph.labAvr.Top, 82, 150))
        End Using
    End Sub

    <Fact>
    Public Sub ScreenshotsLandOnTheDeviceAndOnTheStickWhichComesAndGoes()
        Using p As New RunningProgram(O2)
            Dim strStick As String = PlugStick(p)
            Assert.True(Directory.Exists(strStick & "mPhoton/data/printscreen"))
            MainForm.Invoke(New MethodInvoker(Sub() Tap(NaviBar.BtnTable(7))))
            Dim strShot As String = Directory.GetFiles(Constans.strData_Printscreen_Path).Single()
            Assert.Equal(1, clsDataBase.mCount(clsDataBase.TableName.IndexFile, "I_TYPE=" & FileType.PrintScreen))
            Using fs As FileStream = File.OpenRead(strShot)
                Assert.Equal(Screen.PrimaryScreen.Bounds.Size, Image.FromStream(fs).Size)
            End Using
            MainForm.Invoke(New MethodInvoker(Sub() GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(MainForm, {New KeyEventArgs(Keys.PrintScreen)})))
            Assert.Single(Directory.GetFiles(strStick & "mPhoton/data/printscreen"))

            Directory.Delete(strStick, True)
            WaitFor(Function() Not bolPenDrive AndAlso strActiveUSB = "")
        End Using
    End Sub

    <Fact>
    Public Sub TheDatabaseAndAScreenshotCopiedToTheStickArriveThere()
        Using p As New RunningProgram(O2)
            Dim strStick As String = PlugStick(p)
            MainForm.Invoke(New MethodInvoker(Sub() Tap(NaviBar.BtnTable(7))))
            Dim strShot As String = Path.GetFileName(Directory.GetFiles(Constans.strData_Printscreen_Path).Single())
            ' The current database from the data recovery level, then the screenshot from its list;
            ' each says it is copied once it is there.
            OnProgram(Sub()
                          OpenMenu(111)
                          Tap(Bar(115))
                      End Sub)
            Yes()
            Assert.True(File.Exists(strStick & "mPhoton/database/" & Constans.strDB_File))
            WaitFor(Function() Not Application.OpenForms.OfType(Of mDecisionWindow)().Any())
            OnProgram(Sub()
                          OpenMenu(102)
                          Tap(Bar(105))
                          TapExtra(Bar(PhotonMenu.PrintScrFilesLevelStart), 3)
                      End Sub)
            Yes()
            Assert.True(File.Exists(strStick & strShot))
        End Using
    End Sub

    <Fact>
    Public Sub ImageImportedFromTheStickIsListedAndDeleted()
        Using p As New RunningProgram(O2)
            Dim strStick As String = PlugStick(p)
            Using bmp As New Bitmap(120, 90)
                bmp.Save(strStick & "mPhoton/import/boiler.jpg", Imaging.ImageFormat.Jpeg)
            End Using
            ' The add bar of the images level (mMenu.AddNewImageFile) opens the import window.
            OnProgram(Sub()
                          Dim frmSelect As New frmImageSelect2 With {.FileType_ = FileType.Image}
                          frmSelect.ShowDialog()
                          frmSelect.Dispose()
                      End Sub)
            Dim frm As frmImageSelect2 = OnForm(Of frmImageSelect2)(Sub(f)
                                                                        Tap(f.Controls("lblOperatorName_0"))
                                                                        Tap(f.Controls("btnClose"))
                                                                    End Sub)
            Yes()
            frm.BeginInvoke(New MethodInvoker(Sub() Tap(frm.Controls("btnCancel"))))
            Dim strFile As String = Constans.strData_Image_Path & "boiler.jpg"
            Assert.True(File.Exists(strFile))

            ' Listed on the images level; its bar's delete button asks, deletes and says so.
            PhotonMenu.CreateImageListLevel()
            Dim intIndex As Integer = Array.FindIndex(PhotonMenu.ImageFilesList, Function(r) CStr(r("I_NAME")) = "boiler.jpg")
            OnProgram(Sub()
                          Dim bar As New mMenuBar(PhotonMenu.ImageFilesLevelStart + intIndex) With {.ValueData = PhotonMenu.ImageFilesList(intIndex)("I_ID")}
                          GetType(mMenuBar).GetMethod("DeleteFile", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(bar, {CInt(bar.ValueData), "boiler.jpg", True})
                      End Sub)
            Yes()
            Yes()
            WaitFor(Function() Not File.Exists(strFile) AndAlso clsDataBase.mCount(clsDataBase.TableName.IndexFile, "I_NAME='boiler.jpg'") = 0)
        End Using
    End Sub

End Class
