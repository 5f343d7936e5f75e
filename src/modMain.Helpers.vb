Imports System.IO
Imports System.Threading
Imports Microsoft.WindowsCE.Forms

''' <summary>
''' Screen helpers every form calls: fonts, message and question boxes, text fitting, beeps,
''' snapshots, help, progress windows, time and name texts, and the failure log.
''' </summary>
Partial Public Module modMain

    ''' <summary>
    ''' Width and height read from a JPEG header; IsAccepted when the file is a JPEG no larger than
    ''' Constans.MaxImageWidth x MaxImageHeight.
    ''' </summary>
    Public Structure ImageDimensions
        Public Width As Integer
        Public Height As Integer
        Public IsAccepted As Boolean
    End Structure

    ''' <summary>
    ''' A frmProgressDialog shown while dlgToDo runs on its own thread. The window closes when
    ''' dlgToDo returns or, when there is none, when StopProgress is called from another thread.
    ''' </summary>
    Public Class ProgressObj
        Public dlgToDo As Dlg_NoArgs
        Private strTitle As String
        Private strText As String
        Private bolStop As Boolean

        Public Sub New(ByVal Title As String, ByVal Text As String)
            strTitle = Title
            strText = Text
        End Sub

        Public Sub ShowProgress()
            Dim frmProgress As New frmProgressDialog(strTitle, strText)
            Dim thWork As Thread = Nothing
            frmProgress.Show()
            If dlgToDo IsNot Nothing Then
                thWork = New Thread(AddressOf dlgToDo.Invoke)
                thWork.Start()
            End If
            ' The bar moves one step every 200 ms while the messages of this thread are pumped.
            Do Until bolStop OrElse (thWork IsNot Nothing AndAlso Not thWork.IsAlive)
                frmProgress.IncrementProgress()
                DoEvents()
                Thread.Sleep(200)
            Loop
            frmProgress.Close()
            frmProgress.Dispose()
        End Sub

        Public Sub StopProgress()
            bolStop = True
        End Sub
    End Class

    Private objLogLock As New Object

#Region "Fonts, text and picture sizes"
    ''' <summary>
    ''' Builds the Font a LogFont describes. A positive Height is the cell height in pixels, as in
    ''' Win32, so it is turned into the em height of the face; a face this machine lacks is
    ''' replaced by the one the font configuration matches to it.
    ''' </summary>
    Public Function FontFromLogFont(ByVal lf As LogFont) As Font
        Dim style As FontStyle = FontStyle.Regular
        If lf.Weight >= LogFontWeight.Bold Then style = style Or FontStyle.Bold
        If lf.Italic <> 0 Then style = style Or FontStyle.Italic
        If lf.Underline <> 0 Then style = style Or FontStyle.Underline
        Dim family As New FontFamily(lf.FaceName)
        Dim sngEm As Single = Math.Abs(lf.Height)
        If lf.Height > 0 Then sngEm = sngEm * family.GetEmHeight(FontStyle.Regular) / (family.GetCellAscent(FontStyle.Regular) + family.GetCellDescent(FontStyle.Regular))
        Return New Font(family, sngEm, style, GraphicsUnit.Pixel)
    End Function

    ''' <summary>
    ''' The opaque colour of a number &HRRGGBB. The panel's Color.FromArgb(Integer) drew such a
    ''' number opaque; here its alpha byte 0 makes the colour transparent.
    ''' </summary>
    Public Function ColorFromRgb(ByVal intRgb As Integer) As Color
        Return Color.FromArgb(255, Color.FromArgb(intRgb))
    End Function

    ''' <summary>
    ''' Breaks the text into lines no wider than intWidth pixels in the given font: at spaces, and
    ''' inside a word that alone is too wide. Existing line breaks stay.
    ''' </summary>
    Public Function textPart(ByVal strText As String, ByVal fnt As Font, ByVal intWidth As Integer) As String
        If strText Is Nothing Then Return ""
        Dim sbOut As New System.Text.StringBuilder
        Using bmp As New Bitmap(1, 1), g As Graphics = Graphics.FromImage(bmp)
            For Each strLine As String In strText.Replace(vbCrLf, vbLf).Split(CChar(vbLf))
                Dim strRow As String = ""
                For Each strWord As String In strLine.Split(" "c)
                    Dim strTry As String = strWord
                    If strRow <> "" Then
                        strTry = strRow & " " & strWord
                        If g.MeasureString(strTry, fnt).Width > intWidth Then
                            sbOut.Append(strRow).Append(vbCrLf)
                            strTry = strWord
                        End If
                    End If
                    Do While strTry.Length > 1 AndAlso g.MeasureString(strTry, fnt).Width > intWidth
                        Dim n As Integer = strTry.Length - 1
                        Do While n > 1 AndAlso g.MeasureString(strTry.Substring(0, n), fnt).Width > intWidth
                            n -= 1
                        Loop
                        sbOut.Append(strTry.Substring(0, n)).Append(vbCrLf)
                        strTry = strTry.Substring(n)
                    Loop
                    strRow = strTry
                Next
                sbOut.Append(strRow).Append(vbCrLf)
            Next
        End Using
        Return sbOut.ToString(0, sbOut.Length - 2)
    End Function

    ''' <summary>The size that fits the image into the box with its proportions kept; never larger than the image.</summary>
    Public Function ResizePictureBox(ByVal sizeImage As Size, ByVal sizeBox As Size) As Size
        Dim dblScale As Double = Math.Min(1, Math.Min(sizeBox.Width / sizeImage.Width, sizeBox.Height / sizeImage.Height))
        Return New Size(CInt(sizeImage.Width * dblScale), CInt(sizeImage.Height * dblScale))
    End Function

    ''' <summary>
    ''' The picture in a file, as New Bitmap(path) gave it on the panel: Mono's System.Drawing opens
    ''' the path itself, past MONO_IOMAP, so the program's "\Hard Disk\..." paths go through a stream.
    ''' </summary>
    Public Function BitmapFromFile(ByVal strPath As String) As Bitmap
        Using fs As New FileStream(strPath, FileMode.Open, FileAccess.Read), bmpFile As New Bitmap(fs)
            Return New Bitmap(bmpFile)
        End Using
    End Function

    ''' <summary>
    ''' Shows the picture in a file in box. bmpShown holds the bitmap from a file that box shows; the
    ''' one it replaces is disposed once box no longer shows it.
    ''' </summary>
    Public Sub ShowFileImage(ByVal box As PictureBox, ByRef bmpShown As Bitmap, ByVal strPath As String)
        Dim bmpOld As Bitmap = bmpShown
        bmpShown = BitmapFromFile(strPath)
        box.Image = bmpShown
        If bmpOld IsNot Nothing Then bmpOld.Dispose()
    End Sub

    ''' <summary>The file's Uri, as New Uri(path) gave it on the panel: Mono's Uri takes no "\" path.</summary>
    Public Function FileUri(ByVal strPath As String) As Uri
        Return New Uri(strPath.Replace("\"c, "/"c))
    End Function

    ''' <summary>
    ''' Application.DoEvents on a thread that runs a message loop or the main form (whose
    ''' MessageLoop Mono turns False once a modal dialog has closed). On the panel a worker thread's
    ''' DoEvents pumped its own empty queue; Mono's pumps the one X connection of every window,
    ''' racing the form's thread (its invalid areas changed under it end the program).
    ''' </summary>
    Public Sub DoEvents()
        If Application.MessageLoop OrElse (MainForm IsNot Nothing AndAlso MainForm.IsHandleCreated AndAlso Not MainForm.InvokeRequired) Then Application.DoEvents()
    End Sub
#End Region

#Region "Message boxes"
    ''' <summary>Shows a mDecisionWindow until a button is clicked; its ButtonClick leaves the answer in YesNoCancel.</summary>
    Private Function ShowDecision(ByVal Wariant As cDecisionWindow, ByVal ico As cDecisionIco, ByVal strTitle As String, ByVal strText As String) As Answer
        Dim frmDecision As New mDecisionWindow(Wariant, ico, strTitle, strText)
        frmDecision.ShowDialog()
        frmDecision.Dispose()
        Return YesNoCancel
    End Function

    Public Sub MyMsgBox(ByVal ico As cDecisionIco, ByVal strTitle As String, ByVal strText As String)
        ShowDecision(cDecisionWindow.MESSAGE_BOX, ico, strTitle, strText)
    End Sub

    Public Function QuestionBoxYN(ByVal strTitle As String, ByVal strText As String) As Answer
        Return ShowDecision(cDecisionWindow.YES_NO, cDecisionIco.QUESTION, strTitle, strText)
    End Function

    Public Function QuestionBoxYNC(ByVal strTitle As String, ByVal strText As String) As Answer
        Return ShowDecision(cDecisionWindow.YES_NO_CANCEL, cDecisionIco.QUESTION, strTitle, strText)
    End Function

    ''' <summary>Yes/no question with the bin icon; the caller reads the answer from YesNoCancel.</summary>
    Public Sub AskForDelete(ByVal strTitle As String, ByVal strText As String)
        ShowDecision(cDecisionWindow.YES_NO, cDecisionIco.RECYCLE, strTitle, strText)
    End Sub

    ''' <summary>
    ''' An information box that does not hold up the caller (the measuring loop): it is shown on a
    ''' pool thread.
    ''' </summary>
    Public Sub ShowMsgBox(ByVal strText As String, ByVal strTitle As String)
        ThreadPool.QueueUserWorkItem(AddressOf ShowMsgBoxThread, New String() {strTitle, strText})
    End Sub

    Private Sub ShowMsgBoxThread(ByVal state As Object)
        MyMsgBox(cDecisionIco.INFO, state(0), state(1))
    End Sub

    ''' <summary>Help button handler of every screen: the help page of strScreenName.</summary>
    Public Sub ShowScreenHelp(ByVal sender As Object, ByVal e As EventArgs)
        Dim frmHelp As New mInfoWindow(strScreenName)
        frmHelp.TopMost = True
        frmHelp.ShowDialog()
        frmHelp.Dispose()
    End Sub
#End Region

#Region "Beeps"
    ' The panel's buzzer is driven by its PC104 controller: pattern, length, repeat count.
    Public Sub BeepShort()
        If pCom IsNot Nothing Then pCom.PC104_Beep(0, 1, 1)
    End Sub

    Public Sub BeepLong()
        If pCom IsNot Nothing Then pCom.PC104_Beep(0, 5, 1)
    End Sub

    Public Sub BeepTriple()
        If pCom IsNot Nothing Then pCom.PC104_Beep(0, 1, 3)
    End Sub
#End Region

#Region "Snapshot"
    ''' <summary>
    ''' Saves the screen (or the area of ctrlSource) as a JPEG: "device" into the printscreen folder
    ''' with its IndexFile row, "pendrive" into the same folder on the USB stick.
    ''' </summary>
    Public Sub SnapShot(ByVal strTarget As String, Optional ByVal ctrlSource As Control = Nothing)
        Dim strPath As String = Constans.strData_Printscreen_Path
        If strTarget = "pendrive" Then
            If Not bolPenDrive Then
                MyMsgBox(cDecisionIco.EXCLAMATION, arrLang("frmStatus_044"), arrLang("frmExport_012"))
                Exit Sub
            End If
            strPath = Replace(strPath, Constans.strHardDisk, strActiveUSB)
        End If
        Dim rectArea As Rectangle = Screen.PrimaryScreen.Bounds
        If ctrlSource IsNot Nothing Then rectArea = ctrlSource.RectangleToScreen(ctrlSource.ClientRectangle)
        Dim strName As String = "PrtScr_" & Date.Now.ToString("yyyyMMdd_HHmmss") & ".jpg"
        Try
            Directory.CreateDirectory(strPath)
            Using fs As New FileStream(strPath & strName, FileMode.Create)
                SaveScreen(rectArea, fs)
            End Using
            If strTarget <> "pendrive" Then
                clsDataBase.mAddRecord2(TableName.IndexFile, "I_NAME, I_PATCH, I_TYPE, I_MODE", "@name, @path, @type, 1", New Object() {"@name", strName, "@path", strPath & strName, "@type", CInt(FileType.PrintScreen)})
            End If
        Catch ex As Exception
            MyMsgBox(cDecisionIco.EXCLAMATION, arrLang("mDecision_016"), ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The screen as a JPEG in snapShotStream, which the TCP server sends as its file -1.
    ''' </summary>
    Public Sub RemoteSnapShot()
        Dim msScreen As New MemoryStream
        SaveScreen(Screen.PrimaryScreen.Bounds, msScreen)
        snapShotStream = msScreen
    End Sub

    Private Sub SaveScreen(ByVal rectArea As Rectangle, ByVal stream As Stream)
        Using bmpScreen As New Bitmap(rectArea.Width, rectArea.Height), g As Graphics = Graphics.FromImage(bmpScreen)
            g.CopyFromScreen(rectArea.Location, Point.Empty, rectArea.Size)
            bmpScreen.Save(stream, Imaging.ImageFormat.Jpeg)
        End Using
    End Sub
#End Region

#Region "Network"
    ''' <summary>
    ''' Part intPart (1 to 4) of a dotted address such as "192.168.0.1"; "" when it has fewer.
    ''' </summary>
    Public Function GetAddressPart(ByVal strAddress As String, ByVal intPart As Integer) As String
        Dim arrParts() As String = Split(strAddress, ".")
        If intPart > arrParts.Length Then Return ""
        Return arrParts(intPart - 1)
    End Function
#End Region

#Region "Times and names"
    ''' <summary>Hours, minutes and seconds of a number of seconds at indexes 1 to 3.</summary>
    Public Function SecondToTime(ByVal intSeconds As Integer) As Integer()
        Return New Integer() {0, intSeconds \ 3600, (intSeconds Mod 3600) \ 60, intSeconds Mod 60}
    End Function

    Public Function TimeToSecond(ByVal intHours As Integer, ByVal intMinutes As Integer, ByVal intSeconds As Integer) As Integer
        Return intHours * 3600 + intMinutes * 60 + intSeconds
    End Function

    ''' <summary>The default fuels are named by language keys (fuel_name_001...); other names show as they are.</summary>
    Public Function FuelName(ByVal F_NAME As Object) As String
        Dim strName As String = Convert.ToString(F_NAME)
        If arrLang.ContainsKey(strName) Then Return CStr(arrLang(strName))
        Return strName
    End Function

    Public Function GetDateFormatString(ByVal format As Date_Format) As String
        Select Case format
            Case Date_Format.DDMMYYYY : Return "dd-MM-yyyy"
            Case Date_Format.MMDDYYYY : Return "MM-dd-yyyy"
            Case Else : Return "yyyy-MM-dd"
        End Select
    End Function

    Public Function GetTimeFormatString(ByVal format As Time_Format) As String
        If format = Time_Format.Format12H Then Return "h:mm"
        Return "HH:mm"
    End Function

    ''' <summary>Where the flue gas temperature comes from: analyser, dryer, or one of them first.</summary>
    Public Function GetMainTgasSensName(ByVal sens As Main_Temp_Sens) As String
        Select Case sens
            Case Main_Temp_Sens.Analyser : Return CStr(arrLang("frmStatus_053"))
            Case Main_Temp_Sens.Dryer : Return CStr(arrLang("frmStatus_054"))
            Case Main_Temp_Sens.AnalyserFirst : Return arrLang("frmStatus_053") & " / " & arrLang("frmStatus_054")
            Case Else : Return arrLang("frmStatus_054") & " / " & arrLang("frmStatus_053")
        End Select
    End Function

    Public Function GetMainTambSensName(ByVal sens As Main_Temp_Sens) As String
        Return GetMainTgasSensName(sens)
    End Function

    Public Function GetAnalyserProbeTypeName(ByVal probe As Analyser_Probe_Type) As String
        Select Case probe
            Case Analyser_Probe_Type.K__Ni_CrNi : Return CStr(arrLang("mMenuStr_089"))
            Case Analyser_Probe_Type.E__NiCr_Ni : Return CStr(arrLang("mMenuStr_090"))
            Case Analyser_Probe_Type.S__PtRh_Pt : Return CStr(arrLang("mMenuStr_091"))
            Case Analyser_Probe_Type.J__Fe_CuNi : Return CStr(arrLang("mMenuStr_092"))
            Case Else : Return "---"
        End Select
    End Function

    ''' <summary>The dryer's probe types have the analyser's values.</summary>
    Public Function GetDryerProbeTypeName(ByVal probe As Dryer_Probe_Type) As String
        Return GetAnalyserProbeTypeName(CType(probe, Analyser_Probe_Type))
    End Function

    ''' <summary>Reads the size from the JPEG's start-of-frame segment without decoding the picture.</summary>
    Public Function JPEGImageDimensions(ByVal strPath As String) As ImageDimensions
        Dim imgDim As ImageDimensions
        Try
            Using br As New BinaryReader(File.OpenRead(strPath))
                If br.ReadByte() <> &HFF OrElse br.ReadByte() <> &HD8 Then Return imgDim
                ' Each segment is FF, its marker and a big-endian length that counts itself.
                Do While br.ReadByte() = &HFF
                    Dim bytMarker As Byte = br.ReadByte()
                    Dim intLength As Integer = br.ReadByte() * 256 + br.ReadByte()
                    ' C0 to CF are the start-of-frame markers, except C4 (DHT), C8 (JPG) and CC (DAC).
                    If bytMarker >= &HC0 AndAlso bytMarker <= &HCF AndAlso bytMarker <> &HC4 AndAlso bytMarker <> &HC8 AndAlso bytMarker <> &HCC Then
                        br.ReadByte()
                        imgDim.Height = br.ReadByte() * 256 + br.ReadByte()
                        imgDim.Width = br.ReadByte() * 256 + br.ReadByte()
                        imgDim.IsAccepted = imgDim.Width <= Constans.MaxImageWidth AndAlso imgDim.Height <= Constans.MaxImageHeight
                        Exit Do
                    End If
                    br.BaseStream.Seek(intLength - 2, SeekOrigin.Current)
                Loop
            End Using
        Catch ex As Exception
            Debug.WriteLine("JPEGImageDimensions ex: " & ex.Message)
        End Try
        Return imgDim
    End Function
#End Region

#Region "Failure log"
    ''' <summary>Appends a dated line to the failure log, which stays open until closeLog.</summary>
    Public Sub writeLog(ByVal strText As String)
        SyncLock objLogLock
            Try
                If Not bolLogFileOpened Then
                    LogStream = New FileStream(Constans.strFailurelogPath, FileMode.Append)
                    LogWriter = New StreamWriter(LogStream)
                    bolLogFileOpened = True
                End If
                LogWriter.WriteLine("[" & Date.Now.ToString("yyyy-MM-dd HH:mm:ss") & "] " & strText)
                LogWriter.Flush()
            Catch ex As Exception
                Debug.WriteLine("writeLog ex: " & ex.Message)
            End Try
        End SyncLock
    End Sub

    Public Sub closeLog()
        SyncLock objLogLock
            If bolLogFileOpened Then
                LogWriter.Close()
                bolLogFileOpened = False
            End If
        End SyncLock
    End Sub
#End Region

End Module
