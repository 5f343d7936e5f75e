Imports System.Diagnostics
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports System.Xml
Imports mPhoton_S
Imports mPhoton_S.Tests.SessionTests
Imports Xunit

''' <summary>
''' Printing with the program running: printouts of a template as page images, and receipts on the
''' Ixralor printer's stand-in.
''' </summary>
Public Class PrintTests

    ''' <summary>
    ''' Prints from the print window of a template type (as the print bars open it) and returns the
    ''' text of the page drawn, with its fields and values filled in.
    ''' </summary>
    Private Shared Function PrintPage(ByVal PrintType As FileType, ByVal intID As Integer) As String
        Dim intPrintouts As Integer = clsDataBase.mCount(clsDataBase.TableName.IndexFile, "I_TYPE=" & FileType.Printout)
        OnProgram(Sub() PrintOut(PrintType, intID))
        Dim frm As frmPrintout = OnForm(Of frmPrintout)(Sub(f) f.Focus())
        WaitFor(Function() prnSource.Loaded AndAlso frm.Enabled)
        Dim strPage As String = CType(GetType(clsPrintTemplate).GetField("nlPages", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(prnSource), XmlNodeList)(0).InnerText
        frm.BeginInvoke(New MethodInvoker(Sub() Tap(frm.Controls.OfType(Of clsButton)().Single())))
        Yes()
        frm.Invoke(New MethodInvoker(AddressOf frm.Close))
        Assert.Equal(intPrintouts + 1, clsDataBase.mCount(clsDataBase.TableName.IndexFile, "I_TYPE=" & FileType.Printout))
        Dim strPng As String = CStr(clsDataBase.mGetField(clsDataBase.TableName.IndexFile, "I_PATCH", "I_TYPE=" & FileType.Printout, "I_ID DESC"))
        Using fs As FileStream = File.OpenRead(strPng)
            Assert.Equal(Drawing.Imaging.ImageFormat.Png, Drawing.Image.FromStream(fs).RawFormat)
        End Using
        Return strPage
    End Function

    <Fact>
    Public Sub ResultsOfAnArchivedSessionPrintToAPageWithItsValues()
        Using p As New RunningProgram(O2, CO)
            Dim SID As Integer = RecordSession(2)
            OnProgram(Sub() clsGraph.loadSession(SID))
            WaitFor(Function() bolArchiveSession)
            Dim strPage As String = PrintPage(FileType.Tmpl_Results, 0)
            Assert.Contains("O220.9 %20.9 %", strPage)
            Assert.Contains("CO35 ppm35 ppm", strPage)
        End Using
    End Sub

    <Fact>
    Public Sub OperatorsRecordSheetPrintsWithTheOperatorsFields()
        Using p As New RunningProgram(O2)
            Dim intAddress As Integer = clsDataBase.mAddRecord(clsDataBase.TableName.Address, "A_STREET, A_CITY", "'Kiln Lane 4', 'Brno'")
            Dim intID As Integer = clsDataBase.mAddRecord(clsDataBase.TableName.Person, "P_FIRST_NAME, P_LAST_NAME, P_PHONE, P_ADDRESS, P_MODE", "'Ada', 'Stoker', '555 0101', " & intAddress & ", 1")
            Dim strPage As String = PrintPage(FileType.Tmpl_Person, intID)
            For Each strField As String In {"First name: Ada", "Last name: Stoker", "Phone: 555 0101", "Street: Kiln Lane 4", "City: Brno"}
                Assert.Contains(strField, strPage)
            Next
            ' Two more templates, one with a second (landscape) page and one whose file is gone: the preview keeps its size over the pages, and the window stays usable.
            Dim strPath As String = CStr(clsDataBase.mGetField(clsDataBase.TableName.IndexFile, "I_PATCH", "I_TYPE = @type", "", New Object() {"@type", CInt(FileType.Tmpl_Person)}))
            File.WriteAllText(strPath.Replace("tmplPerson", "tmplTwo"), File.ReadAllText(strPath).Replace("</pages>", "<page orientation=""Landscape"" format=""A4""><label x0=""15"" y0=""15"" font=""title"">Two</label></page></pages>"))
            For Each strName As String In {"Two", "Gone"}
                clsDataBase.mAddRecord(clsDataBase.TableName.IndexFile, "I_NAME, I_PATCH, I_TYPE", "@name, @path, @type", New Object() {"@name", strName, "@path", strPath.Replace("tmplPerson", "tmpl" & strName), "@type", CInt(FileType.Tmpl_Person)})
            Next
            OnProgram(Sub() PrintOut(FileType.Tmpl_Person, intID))
            Dim frm As frmPrintout = OnForm(Of frmPrintout)(Sub(f) f.Focus())
            WaitFor(Function() prnSource.Loaded AndAlso frm.Enabled)
            Dim cmb As ComboBox = CType(frm.Controls.Find("cmbTemplate", True)(0), ComboBox)
            Dim pic As Control = frm.Controls.Find("picPreview", True)(0)
            Dim btnNext As Control = frm.Controls.Find("btnScrollUp", True)(0)
            frm.Invoke(New MethodInvoker(Sub() cmb.SelectedIndex = cmb.Items.IndexOf("Two")))
            WaitFor(Function() prnSource.Loaded AndAlso frm.Enabled AndAlso btnNext.Enabled)
            Dim previewSize As Func(Of Drawing.Size) = Function() CType(frm.Invoke(New Func(Of Drawing.Size)(Function() pic.Size)), Drawing.Size)
            Dim szFirst As Drawing.Size = previewSize()
            frm.Invoke(New MethodInvoker(Sub() Tap(btnNext)))
            WaitFor(Function() prnSource.PageNo = 2 AndAlso frm.Enabled)
            frm.Invoke(New MethodInvoker(Sub() Tap(frm.Controls.Find("btnScrollDown", True)(0))))
            WaitFor(Function() prnSource.PageNo = 1 AndAlso frm.Enabled)
            Assert.Equal(szFirst, previewSize())
            frm.Invoke(New MethodInvoker(Sub() cmb.SelectedIndex = cmb.Items.IndexOf("Gone")))
            Dim bolUsable As Boolean = CBool(frm.Invoke(New Func(Of Boolean)(Function() frm.Enabled)))
            frm.Invoke(New MethodInvoker(Sub() Tap(frm.Controls.Find("btnClose", True)(0))))
            Assert.True(bolUsable)
        End Using
    End Sub

    <Fact>
    Public Sub ReceiptReachesTheIxralorPrinterAsEscP()
        Using p As New RunningProgram(O2, CO)
            Dim socat As Process = Process.Start(New ProcessStartInfo("socat", "pty,raw,echo=0,link=COM9.printer pty,raw,echo=0,link=printer") With {.WorkingDirectory = p.Dir, .UseShellExecute = False})
            Dim printer As Process = Nothing
            Try
                WaitFor(Function() File.Exists(p.Dir & "printer"))
                printer = Process.Start(New ProcessStartInfo("mono", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Ixralor.exe") & " printer paper.bin") With {.WorkingDirectory = p.Dir, .UseShellExecute = False})
                ' The printer is plugged in: its port appears as the FTDI driver names it.
                File.Move(p.Dir & "COM9.printer", p.Dir & "COM9")
                WaitFor(Function() clsComIxralor.bolIxralorConnected AndAlso cOccupiedPorts.Contains("COM9"))

                MainForm.Invoke(New MethodInvoker(AddressOf PrintOutIxralor))
                Dim enc As Text.Encoding = Text.Encoding.GetEncoding("iso-8859-1")
                WaitFor(Function() enc.GetString(File.ReadAllBytes(p.Dir & "paper.bin")).EndsWith(vbLf & vbLf & vbLf & vbLf))
                Dim strPaper As String = enc.GetString(File.ReadAllBytes(p.Dir & "paper.bin"))
                Assert.StartsWith(ChrW(27) & "@" & ChrW(27) & "!" & ChrW(14), strPaper)
                Assert.Contains(vbLf & "O2            20.90 %" & vbLf, strPaper)
                Assert.Contains(vbLf & "CO               35 ppm" & vbLf, strPaper)
            Finally
                For Each pr As Process In {printer, socat}
                    If pr IsNot Nothing AndAlso Not pr.HasExited Then pr.Kill()
                Next
            End Try
        End Using
    End Sub

End Class
