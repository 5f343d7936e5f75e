''' <summary>
''' Shows a month calendar with week numbers and, in edit mode, lets the user change the local
''' clock's date, time and a date-format choice before writing them back. ShowDialog reads the
''' system time into a working SYSTEMTIME and a start copy, and later actions change only the
''' working copy before calling FormReload. FormReload rebuilds the 42-cell day grid and then calls
''' UstawFormatki to repaint the side labels. Each repaint compares the working copy with the start
''' copy and records differences as bits in intChanged; Save is enabled while any bit is set. The
''' up/down buttons act on the selected side label, chosen by its Name, and SaveDateTime stores the
''' format, sets the clock and reloads both copies from it.
''' </summary>
Public Class frmTimeCalendar
    ''' <summary>
    ''' True when opened by ShowDialog(True), which enables day clicks, the time and format labels,
    ''' Save and the red change marks; False limits the form to browsing by month and year.
    ''' </summary>
    Private bolEdit As Boolean = False
    ''' <summary>
    ''' Working copy that every edit changes; SaveDateTime writes it to the clock as it stands.
    ''' </summary>
    Private stDateTime As SYSTEMTIME 'struktura API do odczytu i ustawiania czasu w systemie lokalnym
    ''' <summary>
    ''' Snapshot of the clock taken at open and after each save; change marks and intChanged bits
    ''' are computed against it, and ResetTime leaves it untouched.
    ''' </summary>
    Private stDateTimeStart As SYSTEMTIME
    Private arrDateFormat(2) As String
    ''' <summary>
    ''' intDateFormat is the index currently shown, wrapped to 0..2 by ValueUp and ValueDown;
    ''' intDateFormatStart is its value at open or after a save.
    ''' </summary>
    Private intDateFormat, intDateFormatStart As Integer
    ''' <summary>
    ''' Bit set of pending changes: 1 selected date differs from the start date, 2 year, 4 month, 8
    ''' date format, 16 hour, 32 minute, 64 second. Any nonzero value enables Save and makes
    ''' FormClose ask before closing.
    ''' </summary>
    Private intChanged As Byte
    ''' <summary>
    ''' Label that receives the up/down steps, or Nothing; in view mode ShowDialog sets it to
    ''' LabelMonth, and Label_Click never clears it there.
    ''' </summary>
    Private LabelSelect As mStretchPictbox
    ''' <summary>
    ''' Colour given back to a label when it loses the selection; UstawFormatki then repaints it red
    ''' where its value differs from the start.
    ''' </summary>
    Private LabelSelectColor As Color = Color.Black
    ''' <summary>
    ''' These starting fonts are replaced in CreateForm by FontFromLogFont values before anything is
    ''' shown.
    ''' </summary>
    Private FontLabelToday As New Font("Arial", 19, FontStyle.Bold)
    Private FontLabelDay As New Font("Arial", 16, FontStyle.Bold)
    Private FontLabelDaySelect As New Font("Arial", 18, FontStyle.Underline)
    Private FontLabelDayCaption As New Font("Arial", 15, FontStyle.Underline)
    Private FontLabelWeek As New Font("Arial", 19, FontStyle.Underline)
    Private FontLabelInfo As New Font("Arial", 10, FontStyle.Regular)
    Private FontTimeFormat_normal, FontTimeFormat_bold As Font
    ''' <summary>
    ''' Grey used for the previous and next months' days that fill the grid around the shown month.
    ''' </summary>
    Private clrDayPrevious As Color = Color.FromArgb(175, 184, 207)
    ''' <summary>
    ''' 42 day cells, six rows of seven from Monday to Sunday; a cell's index is column + row * 7.
    ''' </summary>
    Private arrLabelDay(41) As mStretchPictbox
    Private arrMonth(11) As String
    ''' <summary>
    ''' One week-number label for each grid row.
    ''' </summary>
    Private arrWeek(5) As mStretchPictbox
    Private LabelHour, LabelMinute, LabelSecond, LabelTimeFormat, LabelYear, LabelMonth As mStretchPictbox
    Private btnSave As New mGraphicButton
    Private lblInfo As clsLabel2
    Private btnReset As New clsButton
    Private btnValueUp As New clsButton
    Private btnValueDown As New clsButton
    ''' <summary>
    ''' Blocks a nested FormReload while one is already running.
    ''' </summary>
    Private bolReloading As Boolean

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        Me.Location = New Point(0, 50)
        Me.BackColor = Color.FromArgb(113, 147, 174)
        Me.KeyPreview = True
        ' Builds every control here, so that FormReload, first run from ShowDialog, finds
        ' arrLabelDay, arrWeek and the side labels in place.
        CreateForm()
    End Sub

    Private Sub FormReload()
        If bolReloading Then Exit Sub
        bolReloading = True
        Dim DaysInPreviousMonth, DaysInThisMonth, intActualWeek As Integer
        Me.SuspendLayout()
        'usunięcie wszystkich dni
        Dim intCount As Integer = 0
        ' Blanks every cell first; the three fill loops below then cover indices 0 to 41 again
        ' between them.
        Do Until intCount > 41
            arrLabelDay(intCount).MainText = ""
            intCount += 1
        Loop
        Dim datDate As New Date(stDateTime.Year, stDateTime.Month, 1)
        ' DayOfWeek gives Sunday as 0; mapping it to 7 makes Monday 1 through Sunday 7, so the
        ' month's first day lands in cell intDayOfWeek - 1 of the Monday-first grid.
        Dim intDayOfWeek As Integer = datDate.DayOfWeek
        If intDayOfWeek = 0 Then intDayOfWeek = 7
        ' Holds the previous month's number here, then its day count; January looks up December of
        ' the same year, which has 31 days in any year.
        DaysInPreviousMonth = IIf(stDateTime.Month = 1, 12, stDateTime.Month - 1)
        DaysInPreviousMonth = DateTime.DaysInMonth(stDateTime.Year, DaysInPreviousMonth)
        ' Leading cells 0 to intDayOfWeek - 2 end on the previous month's last day. Example: a
        ' month starting on Wednesday (3) after a 30-day month gives cells 0 and 1 the values 30 -
        ' 1 + 0 = 29 and 30. A month starting on Monday has no leading cells.
        If intDayOfWeek > 1 Then
            Dim intCount2 As Integer = 0
            For intCount = intCount2 To intDayOfWeek - 2
                arrLabelDay(intCount).MainText = DaysInPreviousMonth - (intDayOfWeek - 2) + intCount
                arrLabelDay(intCount).MainForeColor = clrDayPrevious
            Next
        End If
        DaysInThisMonth = DateTime.DaysInMonth(stDateTime.Year, stDateTime.Month)
        ' This month's days: with a Wednesday start and 31 days, cells 2 to 32 show 1 to 31. A
        ' Sunday start with 31 days ends at cell 36, so the month fits within the 42 cells.
        For intCount = intDayOfWeek - 1 To DaysInThisMonth + intDayOfWeek - 2
            arrLabelDay(intCount).MainText = intCount - (intDayOfWeek - 2)
            arrLabelDay(intCount).MainForeColor = Color.Black
        Next
        ' Trailing cells restart at 1 for the next month; in the Wednesday example cell 33 shows
        ' 33 - 34 + 2 = 1 and cell 41 shows 9.
        For intCount = DaysInThisMonth + intDayOfWeek - 1 To 41
            arrLabelDay(intCount).MainText = intCount - (DaysInThisMonth + intDayOfWeek) + 2
            arrLabelDay(intCount).MainForeColor = clrDayPrevious
        Next
        ' Marks the cell of stDateTime.Day. It turns green with the larger font when the whole
        ' date equals the start date, clearing bit value 1. Otherwise, in edit mode only, it turns
        ' red and sets bit value 1. Every other current-month cell gets the normal font back;
        ' leading and trailing cells keep theirs.
        For intCount = intDayOfWeek - 1 To DaysInThisMonth + intDayOfWeek - 2
            If Val(arrLabelDay(intCount).MainText) = stDateTime.Day Then
                If stDateTime.Day = stDateTimeStart.Day And stDateTime.Month = stDateTimeStart.Month And stDateTime.Year = stDateTimeStart.Year Then
                    arrLabelDay(intCount).MainForeColor = Color.MediumSeaGreen
                    arrLabelDay(intCount).MainFont = FontLabelToday
                    intChanged = intChanged And 254
                Else
                    If bolEdit Then
                        arrLabelDay(intCount).MainForeColor = Color.Red
                        arrLabelDay(intCount).MainFont = FontLabelToday
                        intChanged = intChanged Or 1
                    End If
                End If
            Else
                arrLabelDay(intCount).MainFont = FontLabelDay
            End If
        Next
        'weekend color
        For intCount = 6 To 41 Step 7
            If arrLabelDay(intCount).MainForeColor = Color.Black Then
                arrLabelDay(intCount).MainForeColor = Color.Chocolate
            End If
        Next
        'przypisanie dni tygodnia
        intActualWeek = DatePart("ww", datDate, FirstDayOfWeek.Monday, FirstWeekOfYear.Jan1)
        For intCount = 0 To 5
            arrWeek(intCount).MainText = intActualWeek + intCount
        Next
        ' In December the last rows can hold January days, which belong to week 1 of the next
        ' year. The first cell from index 28 with a value under 15 is January 1, because December
        ' days in those cells are at least 28 - 6 + 1 = 23. If it lies in row 4 (index under 35),
        ' rows 4 and 5 become weeks 1 and 2; otherwise row 5 becomes week 1.
        If stDateTime.Month = 12 Then
            For intCount = 28 To 41
                If Val(arrLabelDay(intCount).MainText) < 15 Then
                    If intCount < 35 Then
                        arrWeek(4).MainText = 1
                        arrWeek(5).MainText = 2
                    Else
                        arrWeek(5).MainText = 1
                    End If
                    Exit For
                End If
            Next
        End If
        'informacje o zmienianych elementach na belce informacyjnej
        UstawFormatki()
        ' Up and down stay disabled while nothing is selected, because ValueUp and ValueDown need
        ' LabelSelect.
        If LabelSelect IsNot Nothing Then
            btnValueUp.Disabled = False
            btnValueDown.Disabled = False
        Else
            btnValueUp.Disabled = True
            btnValueDown.Disabled = True
        End If
        ' The Today button shows only in view mode; its caption ends with today's date as
        ' yyyy-MM-dd, taken from the clock at this moment and not from stDateTime.
        btnReset.Visible = IIf(bolEdit, False, True)
        btnReset.Text = GlobalVariables.arrLang("frmTimeCal_021") & vbCrLf & Date.Now.ToString("yyyy") & "-" & Date.Now.ToString("MM") & "-" & Date.Now.ToString("dd")

        If bolEdit Then lblInfo.Text = textPart(GlobalVariables.arrLang("frmTimeCal_022"), lblInfo.Font, 375)
        Me.ResumeLayout()
        bolReloading = False
    End Sub

    ''' <summary>
    ''' Repaints the year, month, format and time labels from stDateTime and updates their
    ''' intChanged bits. Each block sets the text, then red plus the bit when the value differs from
    ''' the start, or black with the bit cleared. A selected label then turns blue with the larger
    ''' font, so the selection colour wins over red. With no selection all fonts return to normal; a
    ''' previous selection's font is reset by Label_Click instead.
    ''' </summary>
    Private Sub UstawFormatki()
        LabelYear.MainText = stDateTime.Year
        ' Year and month changes count only in edit mode; browsing in view mode always clears bits
        ' 2 and 4.
        If bolEdit And stDateTime.Year <> stDateTimeStart.Year Then
            LabelYear.MainForeColor = Color.Red
            intChanged = intChanged Or 2
        Else
            LabelYear.MainForeColor = Color.Black
            intChanged = intChanged And 253
        End If
        'pokazywanie powiekszenia dla wybranej labelki
        If LabelSelect Is Nothing Then
            LabelYear.MainFont = FontLabelDay
        Else
            If LabelSelect.Name = LabelYear.Name Then
                LabelYear.MainForeColor = Color.Blue
                LabelYear.MainFont = FontLabelDaySelect
            End If
        End If
        'miesiac
        LabelMonth.MainText = arrMonth(stDateTime.Month - 1)
        If bolEdit And stDateTime.Month <> stDateTimeStart.Month Then
            LabelMonth.MainForeColor = Color.Red
            intChanged = intChanged Or 4
        Else
            LabelMonth.MainForeColor = Color.Black
            intChanged = intChanged And 251
        End If
        'pokazywanie powiekszenia dla wybranej labelki
        If LabelSelect Is Nothing Then
            LabelMonth.MainFont = FontLabelDay
        Else
            If LabelSelect.Name = LabelMonth.Name Then
                LabelMonth.MainForeColor = Color.Blue
                LabelMonth.MainFont = FontLabelDaySelect
            End If
        End If
        ' In view mode the format and time labels and the Save button are left as they are.
        If bolEdit = False Then Exit Sub
        'format daty
        LabelTimeFormat.MainText = arrDateFormat(intDateFormat)
        If intDateFormat <> intDateFormatStart Then
            LabelTimeFormat.MainForeColor = Color.Red
            intChanged = intChanged Or 8
        Else
            LabelTimeFormat.MainForeColor = Color.Black
            ' Mask 7 clears bit 8 and also bits 16, 32 and 64; the hour, minute and second blocks
            ' below set those again, so this block must stay ahead of them.
            intChanged = intChanged And 7
        End If
        'pokazywanie powiekszenia dla wybranej labelki
        If LabelSelect Is Nothing Then
            LabelTimeFormat.MainFont = FontTimeFormat_normal
        Else
            If LabelSelect.Name = LabelTimeFormat.Name Then
                LabelTimeFormat.MainForeColor = Color.Blue
                LabelTimeFormat.MainFont = FontTimeFormat_bold
            End If
        End If
        'godziny
        LabelHour.MainText = IIf(stDateTime.Hour > 9, stDateTime.Hour, "0" & stDateTime.Hour)
        If stDateTime.Hour <> stDateTimeStart.Hour Then
            LabelHour.MainForeColor = Color.Red
            intChanged = intChanged Or 16
        Else
            LabelHour.MainForeColor = Color.Black
            intChanged = intChanged And 239
        End If
        'pokazywanie powiekszenia dla wybranej labelki
        If LabelSelect Is Nothing Then
            LabelHour.MainFont = FontLabelDay
        Else
            If LabelSelect.Name = LabelHour.Name Then
                LabelHour.MainForeColor = Color.Blue
                LabelHour.MainFont = FontLabelDaySelect
            End If
        End If
        'minuty
        LabelMinute.MainText = IIf(stDateTime.Minute > 9, stDateTime.Minute, "0" & stDateTime.Minute)
        If stDateTime.Minute <> stDateTimeStart.Minute Then
            LabelMinute.MainForeColor = Color.Red
            intChanged = intChanged Or 32
        Else
            LabelMinute.MainForeColor = Color.Black
            intChanged = intChanged And 223
        End If
        'pokazywanie powiekszenia dla wybranej labelki
        If LabelSelect Is Nothing Then
            LabelMinute.MainFont = FontLabelDay
        Else
            If LabelSelect.Name = LabelMinute.Name Then
                LabelMinute.MainForeColor = Color.Blue
                LabelMinute.MainFont = FontLabelDaySelect
            End If
        End If
        'sekundy
        LabelSecond.MainText = IIf(stDateTime.Second > 9, stDateTime.Second, "0" & stDateTime.Second)
        If stDateTime.Second <> stDateTimeStart.Second Then
            LabelSecond.MainForeColor = Color.Red
            intChanged = intChanged Or 64
        Else
            LabelSecond.MainForeColor = Color.Black
            intChanged = intChanged And 191
        End If
        'pokazywanie powiekszenia dla wybranej labelki
        If LabelSelect Is Nothing Then
            LabelSecond.MainFont = FontLabelDay
        Else
            If LabelSelect.Name = LabelSecond.Name Then
                LabelSecond.MainForeColor = Color.Blue
                LabelSecond.MainFont = FontLabelDaySelect
            End If
        End If
        'jezeli cos zostalo zmienione to sprawdzam czy odblokowac przycisk save
        If intChanged > 0 Then
            btnSave.Enabled = True
        Else
            btnSave.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Selection handler for the side labels. In view mode only LabelMonth and LabelYear can be
    ''' selected, and clicking the current selection does nothing, so clicking cannot clear it. In
    ''' edit mode, clicking the selected label deselects it and clicking another label moves the
    ''' selection.
    ''' </summary>
    Private Sub Label_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.SuspendLayout()
        Dim LabelClick As mStretchPictbox = sender
        If bolEdit = False Then
            ' In view mode LabelSelect was set by ShowDialog and this handler cannot clear it
            ' there, so Name is read without a Nothing check.
            If LabelClick.Name = LabelSelect.Name Then
                Me.ResumeLayout()
                Exit Sub
            ElseIf LabelClick.Name <> "LabelMonth" And LabelClick.Name <> "LabelYear" Then
                Me.ResumeLayout()
                Exit Sub
            End If
        End If
        BeepShort()
        ' The old selection goes back to the normal font and black; UstawFormatki below repaints
        ' it red if its value differs from the start.
        If LabelSelect IsNot Nothing Then
            LabelSelect.MainFont = FontLabelDay
            LabelSelect.MainForeColor = LabelSelectColor
        End If
        ' Toggle: the same label clears the selection, and a different label takes it.
        If LabelSelect IsNot Nothing Then
            If LabelSelect.Name = LabelClick.Name Then
                LabelClick.MainFont = FontLabelDay
                LabelClick.MainForeColor = LabelSelectColor
                LabelSelect = Nothing
            Else
                LabelClick.MainFont = FontLabelDaySelect
                LabelClick.MainForeColor = Color.Blue
                LabelSelect = LabelClick
            End If
        Else
            LabelClick.MainFont = FontLabelDaySelect
            LabelClick.MainForeColor = Color.Blue
            LabelSelect = LabelClick
        End If
        UstawFormatki()
        If LabelSelect IsNot Nothing Then
            btnValueUp.Disabled = False
            btnValueDown.Disabled = False
        Else
            btnValueUp.Disabled = True
            btnValueDown.Disabled = True
        End If
        Me.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Day-cell click, edit mode only: sets stDateTime.Day to the number shown and redraws. Month
    ''' and year stay as they are, whichever cell is clicked.
    ''' </summary>
    Private Sub LabelKey_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        'Dzienne ikonki
        If bolEdit = False Then Exit Sub
        BeepShort()
        Me.SuspendLayout()
        If Val(CType(sender, mStretchPictbox).MainText) = 0 Then Exit Sub
        stDateTime.Day = Val(CType(sender, mStretchPictbox).MainText)
        FormReload()
    End Sub

    ''' <summary>
    ''' Reads the user's stored date-format index. The person row's P_SETTINGS gives the settings
    ''' row id, and that row's PS_DATA_FORMAT is returned; with no settings record it returns
    ''' YYYYMMDD. The return type is Object and is converted by the caller's assignment.
    ''' </summary>
    Private Function DateFormatRead()
        Dim colNew As New Collection
        Dim intID As Integer = clsDataBase.mGetField(clsDataBase.TableName.Person, "P_SETTINGS", "P_ID = " & GlobalVariables.ActiveUserID.ToString, "")
        colNew = clsDataBase.mGetRecord(clsDataBase.TableName.PersonSettings, "PS_DATA_FORMAT", "PS_ID=" & intID.ToString, "")
        If colNew IsNot Nothing Then
            Return colNew.Item("PS_DATA_FORMAT")
        Else
            Return Constans.Date_Format.YYYYMMDD
        End If
    End Function

    Private Sub SaveDateTime(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim bolAns As Boolean
        Dim intID As Integer = clsDataBase.mGetField(clsDataBase.TableName.Person, "P_SETTINGS", "P_ID = " & GlobalVariables.ActiveUserID.ToString, "")
        ' The format index is written first, and PS_TIME_FORMAT as the 24-hour format the globals
        ' take below. The clock is set only after that, so a failing SetLocalTime leaves the new
        ' format in the table while the globals keep the old one.
        bolAns = clsDataBase.mSaveRecord(clsDataBase.TableName.PersonSettings, "PS_DATA_FORMAT,PS_TIME_FORMAT", intDateFormat & "," & CInt(Constans.Time_Format.Format24H), "PS_ID=" & intID.ToString)
        ' SetLocalTime returns nonzero on success; the globals change only when both the database
        ' write and the clock call succeed. stDateTime is written as held: the clock as read at
        ' open or reset, plus the user's edits.
        If bolAns And SetLocalTime(stDateTime) > 0 Then
            ' Rebuilds the global format strings from the new index. The long time format is the
            ' time format plus :ss, and the date-time format joins the date and time formats with
            ' a space.
            GlobalVariables.DateFormat = intDateFormat
            GlobalVariables.strDateFormat = GetDateFormatString(GlobalVariables.DateFormat)
            GlobalVariables.strTimeFormat = GetTimeFormatString(Constans.Time_Format.Format24H)
            GlobalVariables.strLongTimeFormat = GlobalVariables.strTimeFormat & ":ss"
            GlobalVariables.strDateTimeFormat = GlobalVariables.strDateFormat & " " & GlobalVariables.strTimeFormat
            Dim frmDec As New mDecisionWindow(cDecisionWindow.MESSAGE_BOX, cDecisionIco.INFO, GlobalVariables.arrLang("frmTimeCal_001"), GlobalVariables.arrLang("frmTimeCal_026"), False, clsLabel2.TextAlignType.MiddleCenter, Nothing, Nothing)
            frmDec.ShowDialog()
            frmDec.Dispose()
            intChanged = 0
            btnSave.Enabled = False
        Else
            Dim frmDec As New mDecisionWindow(cDecisionWindow.MESSAGE_BOX, cDecisionIco.EXCLAMATION, GlobalVariables.arrLang("frmTimeCal_001"), GlobalVariables.arrLang("frmTimeCal_027"), False, clsLabel2.TextAlignType.MiddleCenter, Nothing, Nothing)
            frmDec.ShowDialog()
            frmDec.Dispose()
        End If
        ' On either outcome both copies are read again from the clock and the format index from
        ' the database. The reload below therefore finds no differences, clears every intChanged
        ' bit and disables Save; the selection is dropped as well.
        GetLocalTime(stDateTime)
        stDateTimeStart = stDateTime
        intDateFormat = DateFormatRead()
        intDateFormatStart = intDateFormat
        LabelSelect = Nothing
        FormReload()
    End Sub

    ''' <summary>
    ''' Screenshot button; the PrintScreen key in mTemp_KeyDown passes pendrive instead of device.
    ''' </summary>
    Private Sub SnapShotMe(ByVal sender As Object, ByVal e As System.EventArgs)
        SnapShot("device", Nothing)
    End Sub

    ''' <summary>
    ''' Close button handler. With pending changes it asks Yes/No/Cancel and reads the answer from
    ''' GlobalVariables.YesNoCancel once the dialog has closed. Yes saves and then closes even if
    ''' the save fails, No closes without saving, and Cancel keeps the form open.
    ''' </summary>
    Public Sub FormClose(ByVal sender As Object, ByVal e As System.EventArgs)
        If intChanged > 0 Then
            Dim frmDec As New mDecisionWindow(cDecisionWindow.YES_NO_CANCEL, cDecisionIco.EXCLAMATION, GlobalVariables.StatusBar.Text, GlobalVariables.arrLang("frmUserPar_025"), False, clsLabel2.TextAlignType.MiddleCenter, Nothing, Nothing)
            frmDec.ShowDialog()
            frmDec.Dispose()
            Select Case GlobalVariables.YesNoCancel
                Case Constans.Answer.YES : SaveDateTime(sender, e)
                Case Constans.Answer.NO
                Case Constans.Answer.CANCEL : Exit Sub
            End Select
        End If
        ' Restores the quick menu icon that ShowDialog hid.
        GlobalVariables.StatusBar.ShowQuickMenuIco()
        GlobalVariables.StatusBar.Text = ""
        Me.Close()
    End Sub

    ''' <summary>
    ''' Entry point used in place of Form.ShowDialog: it sets the mode, loads the clock and format,
    ''' draws, then blocks in the base ShowDialog until FormClose closes the form. True opens the
    ''' editor and False the calendar view.
    ''' </summary>
    Public Overloads Sub ShowDialog(Optional ByVal bolEditDateTime As Boolean = False)
        bolEdit = bolEditDateTime
        If bolEdit Then
            btnSave.Visible = True
            btnSave.Enabled = False
            ' Moves Save from its created position at x 50 to x 390.
            btnSave.Left = 390
            GlobalVariables.StatusBar.Text = GlobalVariables.arrLang("frmTimeCal_024")
            lblInfo.BackgroundImg = clsResources.getBitmap("bg_naviBar_1_5")
        Else
            btnSave.Visible = False
            GlobalVariables.StatusBar.Text = GlobalVariables.arrLang("frmTimeCal_025")
            lblInfo.BackgroundImg = clsResources.getBitmap("bg_naviBar_1_4")
        End If
        ' Preselects the month in view mode, so the up and down buttons step months at once and
        ' Label_Click starts with a selection.
        If bolEdit = False Then LabelSelect = LabelMonth
        ' One clock read fills both copies, so nothing counts as changed at open.
        GetLocalTime(stDateTime)
        stDateTimeStart = stDateTime
        ' intDateFormat indexes this array, and the same number is saved as PS_DATA_FORMAT and
        ' passed to GetDateFormatString, so the entries follow Constans.Date_Format's order.
        arrDateFormat(0) = "YYYY-MM-DD"
        arrDateFormat(1) = "MM-DD-YYYY"
        arrDateFormat(2) = "DD-MM-YYYY"
        ' Here the index comes from the globals; after a save it comes from the database through
        ' DateFormatRead.
        intDateFormat = GlobalVariables.DateFormat
        intDateFormatStart = intDateFormat
        ' The format strings must be filled before this reload, because UstawFormatki reads
        ' arrDateFormat in edit mode.
        FormReload()
        GlobalVariables.StatusBar.HideQuickMenuIco()
        Me.TopMost = True
        MyBase.ShowDialog()
    End Sub

    ''' <summary>
    ''' Gets keys before the child controls because the constructor sets KeyPreview.
    ''' </summary>
    Private Sub mTemp_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.Snapshot : SnapShot("pendrive", Nothing)
        End Select
    End Sub

    ''' <summary>
    ''' Steps the selected value up by one with wraparound and redraws: hour 23 becomes 0, minute
    ''' and second 59 become 0, format index 2 becomes 0, and year 2020 becomes 2000. Month 12
    ''' becomes 1 and also moves the year on with the same wrap, and the day is then clamped to the
    ''' new month's length.
    ''' </summary>
    Private Sub ValueUp(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim temp As Integer
        Me.SuspendLayout()
        lblInfo.Text = ""
        ' With nothing selected it shows Error 1 on the info bar and skips the reload.
        If LabelSelect Is Nothing Then
            lblInfo.Text = "Error 1"
            Exit Sub
        End If
        ' Dispatch goes by Name, so these strings must match the Name values set in CreateForm.
        Select Case LabelSelect.Name
            Case "LabelHour"
                temp = stDateTime.Hour
                temp += 1
                If temp > 23 Then temp = 0
                stDateTime.Hour = temp
            Case "LabelMinute"
                temp = stDateTime.Minute
                temp += 1
                If temp > 59 Then temp = 0
                stDateTime.Minute = temp
            Case "LabelSecond"
                temp = stDateTime.Second
                temp += 1
                If temp > 59 Then temp = 0
                stDateTime.Second = temp
            Case "LabelMonth"
                temp = stDateTime.Month
                temp += 1
                If temp > 12 Then
                    temp = 1
                    stDateTime.Year += 1
                    If stDateTime.Year > 2020 Then stDateTime.Year = 2000
                End If
                stDateTime.Month = temp
                ' Clamp example: day 31 moved into a 30-day month becomes 30.
                If stDateTime.Day > DateTime.DaysInMonth(stDateTime.Year, stDateTime.Month) Then stDateTime.Day = DateTime.DaysInMonth(stDateTime.Year, stDateTime.Month)
            Case "LabelYear"
                temp = stDateTime.Year
                temp += 1
                If temp > 2020 Then
                    temp = 2000
                End If
                stDateTime.Year = temp
            Case "LabelTimeFormat"
                temp = intDateFormat
                temp += 1
                If temp > 2 Then temp = 0
                intDateFormat = temp
            ' Reached when the selected label's Name matches no case; the reload still runs.
            Case Else
                lblInfo.Text = "error ValueUp"
        End Select
        'trzeba przeliczyc dni wyswietlanego miesiaca
        FormReload()
    End Sub

    ''' <summary>
    ''' Today button handler: reloads only the working copy from the clock, so the grid returns to
    ''' the current month while the start copy stays as it was.
    ''' </summary>
    Private Sub ResetTime(ByVal sender As Object, ByVal e As System.EventArgs)
        'zresetuj czas
        GetLocalTime(stDateTime)
        'od nowa przeliczyc i zaladowac tablice dni
        FormReload()
    End Sub

    ''' <summary>
    ''' Mirror of ValueUp: hour 0 becomes 23, minute and second 0 become 59, format 0 becomes 2, and
    ''' year 2000 becomes 2020. Month 1 becomes 12 and moves the year back with the same wrap, then
    ''' the day is clamped.
    ''' </summary>
    Private Sub ValueDown(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim temp As Integer
        Me.SuspendLayout()
        lblInfo.Text = ""
        If LabelSelect Is Nothing Then
            lblInfo.Text = "Error 1"
            Exit Sub
        End If
        Select Case LabelSelect.Name
            Case "LabelHour"
                temp = stDateTime.Hour
                temp -= 1
                If temp < 0 Then temp = 23
                stDateTime.Hour = temp
            Case "LabelMinute"
                temp = stDateTime.Minute
                temp -= 1
                If temp < 0 Then temp = 59
                stDateTime.Minute = temp
            Case "LabelSecond"
                temp = stDateTime.Second
                temp -= 1
                If temp < 0 Then temp = 59
                stDateTime.Second = temp
            Case "LabelMonth"
                temp = stDateTime.Month
                temp -= 1
                If temp < 1 Then
                    temp = 12
                    stDateTime.Year -= 1
                    If stDateTime.Year < 2000 Then stDateTime.Year = 2020
                End If
                stDateTime.Month = temp
                If stDateTime.Day > DateTime.DaysInMonth(stDateTime.Year, stDateTime.Month) Then stDateTime.Day = DateTime.DaysInMonth(stDateTime.Year, stDateTime.Month)
            Case "LabelYear"
                temp = stDateTime.Year
                temp -= 1
                If temp < 2000 Then temp = 2020
                stDateTime.Year = temp
            Case "LabelTimeFormat"
                temp = intDateFormat
                temp -= 1
                If temp < 0 Then temp = 2
                intDateFormat = temp
            Case Else
                lblInfo.Text = "error ValueDown"
        End Select
        FormReload()
    End Sub

    ''' <summary>
    ''' Creates all controls once, from the constructor. Fonts from FontFromLogFont replace the
    ''' field initialisers, captions and month names come from the language table, and all click
    ''' handlers are attached here.
    ''' </summary>
    Private Sub CreateForm()
        Me.SuspendLayout()
        Dim strWeekCaption(6) As String
        Dim btnClose As mGraphicButton
        Dim btnScrollDown, btnScrollUp, btnHelpShow, btnSnapShot As mGraphicButton
        Dim bmpTemp As System.Drawing.Image = clsResources.getBitmap("frm_DateTime_lblDay")
        Dim bmpTempDayCaption As System.Drawing.Image = clsResources.getBitmap("frm_DateTime_lblDayCaption")
        Dim bmpTempWeek As System.Drawing.Image = clsResources.getBitmap("frm_DateTime_lblWeek")
        FontLabelToday = FontFromLogFont(GlobalVariables.Font_24px_bold)
        FontLabelDay = FontFromLogFont(GlobalVariables.Font_24px_normal)
        FontLabelDaySelect = FontFromLogFont(GlobalVariables.Font_28px_bold)
        FontLabelDayCaption = FontFromLogFont(GlobalVariables.Font_24px_bold)
        FontLabelWeek = FontFromLogFont(GlobalVariables.Font_24px_bold)
        FontLabelInfo = FontFromLogFont(GlobalVariables.Font_14px_bold)
        FontTimeFormat_normal = FontFromLogFont(GlobalVariables.Font_24px_normal)
        FontTimeFormat_bold = FontFromLogFont(GlobalVariables.Font_24px_bold)
        strWeekCaption(0) = GlobalVariables.arrLang("frmTimeCal_002")
        strWeekCaption(1) = GlobalVariables.arrLang("frmTimeCal_003")
        strWeekCaption(2) = GlobalVariables.arrLang("frmTimeCal_004")
        strWeekCaption(3) = GlobalVariables.arrLang("frmTimeCal_005")
        strWeekCaption(4) = GlobalVariables.arrLang("frmTimeCal_006")
        strWeekCaption(5) = GlobalVariables.arrLang("frmTimeCal_007")
        strWeekCaption(6) = GlobalVariables.arrLang("frmTimeCal_008")
        ' arrMonth(0) is shown for month 1, as read in UstawFormatki.
        arrMonth(0) = GlobalVariables.arrLang("frmTimeCal_009")
        arrMonth(1) = GlobalVariables.arrLang("frmTimeCal_010")
        arrMonth(2) = GlobalVariables.arrLang("frmTimeCal_011")
        arrMonth(3) = GlobalVariables.arrLang("frmTimeCal_012")
        arrMonth(4) = GlobalVariables.arrLang("frmTimeCal_013")
        arrMonth(5) = GlobalVariables.arrLang("frmTimeCal_014")
        arrMonth(6) = GlobalVariables.arrLang("frmTimeCal_015")
        arrMonth(7) = GlobalVariables.arrLang("frmTimeCal_016")
        arrMonth(8) = GlobalVariables.arrLang("frmTimeCal_017")
        arrMonth(9) = GlobalVariables.arrLang("frmTimeCal_018")
        arrMonth(10) = GlobalVariables.arrLang("frmTimeCal_019")
        arrMonth(11) = GlobalVariables.arrLang("frmTimeCal_020")
        '******************************
        Dim intGridNumber As Integer
        'The calendar
        For intColumn As Integer = 0 To 6
            ' Seven columns, each with a weekday caption at y 11 and six day cells below it, on a
            ' 55-pixel pitch (a 50-pixel cell plus a 5-pixel gap) from x 244, y 45. Example:
            ' column 2, row 3 is index 23 at (354, 210).
            Dim LabelDayCaption As New mStretchPictbox
            LabelDayCaption.Name = "LabelDayCaption_" & intColumn.ToString
            LabelDayCaption.MainText = strWeekCaption(intColumn)
            LabelDayCaption.MainFont = FontLabelDayCaption
            LabelDayCaption.TextAlign = mStretchPictbox.TextAlignType.MiddleCenter
            LabelDayCaption.MarginLeft = 0
            LabelDayCaption.Size = New System.Drawing.Size(50, 29)
            LabelDayCaption.Location = New System.Drawing.Point(244 + 55 * intColumn, 11)
            LabelDayCaption.Image = bmpTempDayCaption
            Me.Controls.Add(LabelDayCaption)


            For intRow As Integer = 0 To 5
                intGridNumber = intColumn + (intRow * 7)
                arrLabelDay(intGridNumber) = New mStretchPictbox
                arrLabelDay(intGridNumber).Name = "LabelDay_" & intGridNumber.ToString
                ' Placeholder text; FormReload overwrites every cell before the form is shown.
                arrLabelDay(intGridNumber).MainText = "s" & intGridNumber.ToString
                arrLabelDay(intGridNumber).MainFont = FontLabelDay
                arrLabelDay(intGridNumber).TextAlign = mStretchPictbox.TextAlignType.MiddleCenter
                arrLabelDay(intGridNumber).MarginLeft = 0
                arrLabelDay(intGridNumber).Size = New System.Drawing.Size(50, 50)
                arrLabelDay(intGridNumber).Location = New System.Drawing.Point(244 + 55 * intColumn, 45 + 55 * intRow)
                arrLabelDay(intGridNumber).Image = bmpTemp
                AddHandler arrLabelDay(intGridNumber).Click, AddressOf LabelKey_Click
                Me.Controls.Add(arrLabelDay(intGridNumber))
            Next
        Next
        'numery tygodni
        For intCount As Integer = 0 To 5
            ' Week labels sit in the column at x 189, one beside each grid row; FormReload
            ' replaces these placeholder numbers.
            arrWeek(intCount) = New mStretchPictbox
            arrWeek(intCount).Name = "LabelWeekCaption_" & intCount.ToString
            arrWeek(intCount).MainText = intCount + 1
            arrWeek(intCount).MainFont = FontLabelWeek
            arrWeek(intCount).TextAlign = mStretchPictbox.TextAlignType.MiddleCenter
            arrWeek(intCount).MarginLeft = 0
            arrWeek(intCount).Size = New System.Drawing.Size(50, 50)
            arrWeek(intCount).Location = New System.Drawing.Point(189, 45 + 55 * intCount)
            arrWeek(intCount).Image = bmpTempWeek
            arrWeek(intCount).Visible = True
            Me.Controls.Add(arrWeek(intCount))
        Next
        'labele wyboru
        btnReset.Location = New System.Drawing.Point(17, 45)
        ' The Today button covers the hour, minute, second and format labels. Because it is added
        ' before them, it is drawn above them, and FormReload hides it in edit mode to reveal
        ' them. Its caption is rewritten by each FormReload.
        btnReset.Size = New System.Drawing.Size(166, 105)
        btnReset.Text = "Dzisiaj"
        btnReset.Font = FontLabelDay
        btnReset.IMG_Normal = clsResources.getBitmap("frm_DateTime_btnReset_Up")
        btnReset.IMG_Normal_over = clsResources.getBitmap("frm_DateTime_btnReset_Down")

        AddHandler btnReset.Click, AddressOf ResetTime
        Me.Controls.Add(btnReset)
        'godziny
        LabelHour = New mStretchPictbox
        ' This Name is what Label_Click, ValueUp, ValueDown and UstawFormatki compare against.
        LabelHour.Name = "LabelHour"
        LabelHour.MainText = 12
        LabelHour.MainFont = FontLabelDay
        LabelHour.TextAlign = mStretchPictbox.TextAlignType.MiddleCenter
        LabelHour.Size = New System.Drawing.Size(50, 50)
        LabelHour.Location = New System.Drawing.Point(17, 45)
        LabelHour.Image = clsResources.getBitmap("frm_DateTime_lblDay")
        AddHandler LabelHour.Click, AddressOf Label_Click
        Me.Controls.Add(LabelHour)
        'minuty
        LabelMinute = New mStretchPictbox
        LabelMinute.Name = "LabelMinute"
        LabelMinute.MainText = 12
        LabelMinute.MainFont = FontLabelDay
        LabelMinute.TextAlign = mStretchPictbox.TextAlignType.MiddleCenter
        LabelMinute.Size = New System.Drawing.Size(50, 50)
        LabelMinute.Location = New System.Drawing.Point(75, 45)
        LabelMinute.Image = clsResources.getBitmap("frm_DateTime_lblDay")
        AddHandler LabelMinute.Click, AddressOf Label_Click
        Me.Controls.Add(LabelMinute)
        'sekundy
        LabelSecond = New mStretchPictbox
        LabelSecond.Name = "LabelSecond"
        LabelSecond.MainText = 12
        LabelSecond.MainFont = FontLabelDay
        LabelSecond.TextAlign = mStretchPictbox.TextAlignType.MiddleCenter
        LabelSecond.Size = New System.Drawing.Size(50, 50)
        LabelSecond.Location = New System.Drawing.Point(133, 45)
        LabelSecond.Image = clsResources.getBitmap("frm_DateTime_lblDay")
        AddHandler LabelSecond.Click, AddressOf Label_Click
        Me.Controls.Add(LabelSecond)
        'format daty
        LabelTimeFormat = New mStretchPictbox
        LabelTimeFormat.Name = "LabelTimeFormat"
        LabelTimeFormat.MainText = "Format daty"
        LabelTimeFormat.MainFont = FontLabelDay
        LabelTimeFormat.TextAlign = mStretchPictbox.TextAlignType.MiddleCenter
        LabelTimeFormat.Size = New System.Drawing.Size(166, 50)
        LabelTimeFormat.Location = New System.Drawing.Point(17, 100)
        LabelTimeFormat.Image = clsResources.getBitmap("frm_DateTime_lblFormat")
        AddHandler LabelTimeFormat.Click, AddressOf Label_Click
        Me.Controls.Add(LabelTimeFormat)
        'labela roku
        LabelYear = New mStretchPictbox
        LabelYear.Name = "LabelYear"
        LabelYear.MainText = "Rok"
        LabelYear.MainFont = FontLabelDay
        LabelYear.TextAlign = mStretchPictbox.TextAlignType.MiddleCenter
        LabelYear.Size = New System.Drawing.Size(166, 50)
        LabelYear.Location = New System.Drawing.Point(17, 155)
        LabelYear.Image = clsResources.getBitmap("frm_DateTime_lblFormat")
        AddHandler LabelYear.Click, AddressOf Label_Click
        Me.Controls.Add(LabelYear)
        'labela miesiac
        LabelMonth = New mStretchPictbox
        LabelMonth.Name = "LabelMonth"
        LabelMonth.MainText = "Miesiac"
        LabelMonth.MainFont = FontLabelDay
        LabelMonth.TextAlign = mStretchPictbox.TextAlignType.MiddleCenter
        LabelMonth.Size = New System.Drawing.Size(166, 50)
        LabelMonth.Location = New System.Drawing.Point(17, 210)
        LabelMonth.Image = clsResources.getBitmap("frm_DateTime_lblFormat")
        AddHandler LabelMonth.Click, AddressOf Label_Click
        Me.Controls.Add(LabelMonth)
        '**********************************
        'przyciski 
        '**********************************
        btnValueUp.Location = New System.Drawing.Point(17, 265)
        btnValueUp.Size = New System.Drawing.Size(166, 50)
        btnValueUp.IMG_Normal = clsResources.getBitmap("frm_DateTime_btnUp_Up")
        btnValueUp.IMG_Normal_over = clsResources.getBitmap("frm_DateTime_btnUp_Down")
        btnValueUp.IMG_Disabled = clsResources.getBitmap("frm_DateTime_btnUp_Disabled")
        btnValueUp.Disabled = True
        AddHandler btnValueUp.Click, AddressOf ValueUp
        Me.Controls.Add(btnValueUp)
        'przycisk w dol
        btnValueDown.Location = New System.Drawing.Point(17, 320)
        btnValueDown.Size = New System.Drawing.Size(166, 50)
        btnValueDown.IMG_Normal = clsResources.getBitmap("frm_DateTime_btnDown_Up")
        btnValueDown.IMG_Normal_over = clsResources.getBitmap("frm_DateTime_btnDown_Down")
        btnValueDown.IMG_Disabled = clsResources.getBitmap("frm_DateTime_btnDown_Disabled")
        btnValueDown.Disabled = True
        AddHandler btnValueDown.Click, AddressOf ValueDown
        Me.Controls.Add(btnValueDown)
        'close buton przechodeni ego do poprzedniego screenu
        btnClose = New mGraphicButton
        btnClose.Name = "btnClose"
        btnClose.Text = ""
        btnClose.Location = New System.Drawing.Point(0, 380)
        btnClose.Size = New System.Drawing.Size(50, 50)
        btnClose.PlacementType = PlacementType.ONLY_ICO
        btnClose.IcoFilePath = "btn_46x46_cancel"
        Me.Controls.Add(btnClose)
        AddHandler btnClose.Click, AddressOf FormClose
        'save button
        btnSave.Name = "btnSave"
        btnSave.Text = ""
        btnSave.Location = New System.Drawing.Point(50, 380)
        btnSave.Size = New System.Drawing.Size(50, 50)
        btnSave.PlacementType = PlacementType.ONLY_ICO
        btnSave.IcoFilePath = "btn_Save"
        btnSave.GreyedIcoFilePath = "ico_46x46_save_OFF"
        btnSave.Enabled = False
        AddHandler btnSave.Click, AddressOf SaveDateTime
        Me.Controls.Add(btnSave)
        'przycisk scroll up
        btnScrollUp = New mGraphicButton
        ' The two scroll buttons are created disabled and get no click handler.
        btnScrollUp.Name = "btnScrollUp"
        btnScrollUp.Text = ""
        btnScrollUp.Location = New System.Drawing.Point(590, 380)
        btnScrollUp.Size = New System.Drawing.Size(50, 50)
        btnScrollUp.PlacementType = PlacementType.ONLY_ICO
        btnScrollUp.IcoFilePath = "ico_46x46_up"
        btnScrollUp.GreyedIcoFilePath = "ico_46x46_up_OFF"
        btnScrollUp.Enabled = False
        Me.Controls.Add(btnScrollUp)
        'przycisk scroll down
        btnScrollDown = New mGraphicButton
        btnScrollDown.Name = "btnScrollDown"
        btnScrollDown.Text = ""
        btnScrollDown.Location = New System.Drawing.Point(540, 380)
        btnScrollDown.Size = New System.Drawing.Size(50, 50)
        btnScrollDown.PlacementType = PlacementType.ONLY_ICO
        btnScrollDown.IcoFilePath = "ico_46x46_down"
        btnScrollDown.GreyedIcoFilePath = "ico_46x46_down_OFF"
        btnScrollDown.Enabled = False
        Me.Controls.Add(btnScrollDown)
        'przycisk scrennshot
        btnSnapShot = New mGraphicButton
        btnSnapShot.Name = "btnSnapShot"
        btnSnapShot.Text = ""
        btnSnapShot.Location = New System.Drawing.Point(490, 380)
        btnSnapShot.Size = New System.Drawing.Size(50, 50)
        btnSnapShot.PlacementType = PlacementType.ONLY_ICO
        btnSnapShot.IcoFilePath = "ico_46x46_snapshot"
        Me.Controls.Add(btnSnapShot)
        AddHandler btnSnapShot.Click, AddressOf SnapShotMe
        'przycisk do helpa
        btnHelpShow = New mGraphicButton
        btnHelpShow.Name = "btnHelpShow"
        btnHelpShow.Text = ""
        btnHelpShow.Location = New System.Drawing.Point(440, 380)
        btnHelpShow.Size = New System.Drawing.Size(50, 50)
        btnHelpShow.PlacementType = PlacementType.ONLY_ICO
        btnHelpShow.IcoFilePath = "ico_46x46_help"
        AddHandler btnHelpShow.Click, AddressOf ShowScreenHelp
        Me.Controls.Add(btnHelpShow)
        'lblInfo
        lblInfo = New clsLabel2
        ' Info bar across the bottom strip at y 380, the same strip the buttons use; ShowDialog
        ' swaps its background image according to the mode.
        lblInfo.Name = "lblInfo"
        lblInfo.Text = ""
        lblInfo.Font = FontFromLogFont(GlobalVariables.Font_12px_bold)
        lblInfo.TextAlign = clsLabel2.TextAlignType.TopLeft
        lblInfo.TextMarginLeft = 55
        lblInfo.TextMarginTop = 3
        lblInfo.Size = New System.Drawing.Size(640, 50)
        lblInfo.Location = New System.Drawing.Point(0, 380)
        lblInfo.BackgroundImg = clsResources.getBitmap("bg_naviBar_1_4")
        lblInfo.BringToFront()
        Me.Controls.Add(lblInfo)
        'kropki
        Dim LabelDot As New mStretchPictbox
        ' Two separator images placed in the 8-pixel gaps between the hour, minute and second
        ' labels, at x 67 to 75 and x 125 to 133.
        LabelDot.Name = "Kropki1"
        LabelDot.Location = New System.Drawing.Point(68, 60)
        LabelDot.Size = New System.Drawing.Size(6, 22)
        LabelDot.Image = clsResources.getBitmap("frm_DateTime_Dot")
        Me.Controls.Add(LabelDot)
        LabelDot = New mStretchPictbox
        LabelDot.Name = "Kropki2"
        LabelDot.Location = New System.Drawing.Point(126, 60)
        LabelDot.Size = New System.Drawing.Size(6, 22)
        LabelDot.Image = clsResources.getBitmap("frm_DateTime_Dot")
        Me.Controls.Add(LabelDot)
    End Sub
End Class
