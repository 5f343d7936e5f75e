' Edits four stored work-cycle memories, M1 to M4, and draws the chosen one as coloured segments
' on a 25-hour bar. Each memory holds 25 start slots, each with an on/off flag and a time of day,
' plus one measuring time and one zeroing time in seconds. ShowDialog loads the single TimeCycle
' record into the working arrays and their "_start" copies, draws the hour scale once, and calls
' FormReload. Most handlers call FormReload again: it repaints labels from the arrays, recolours
' changed values through CheckParameterChange and redraws the bar through DrawCycle. Saving, from
' the save button or the close prompt, runs ParametersCheck and then SaveTime, which writes every
' memory in one update and reloads the record so the baselines match again.
Imports System.Data.SqlServerCe
Imports System

Public Class frmSchedulerWorkCycle

#Region "Global variable"

    ''' <summary>
    ''' Set in ShowDialog; used as the status bar text and as the title of every decision window
    ''' this form opens.
    ''' </summary>
    Private strFormTitle As String
    ''' <summary>
    ''' While this is not Nothing, the timer tick beeps, clears it and reloads. ClickTimeOn,
    ''' ClickMemory and a successful save clear it, and FormClose restarts the timer only while it
    ''' is set.
    ''' </summary>
    Private LabelSelect As clsLabel2
    ''' <summary>
    ''' Rebuilt by CheckParameterChange on every reload; it enables the save button and makes
    ''' FormClose ask before closing.
    ''' </summary>
    Private bolChange As Boolean
    Private bolMouseDown As Boolean
    Private bolValuePressChange As Boolean
    Private intTimeDelay As Integer = 400
    Private intTimeInterval As Integer = 70
    ''' <summary>
    ''' Interval in milliseconds given to TimerDelay in CreateForm, so a pending selection is
    ''' dropped after 5 seconds.
    ''' </summary>
    Private intTimeSelectOff As Integer = 5000
    ''' <summary>
    ''' Used as a one-shot: timerTick disables it before doing anything else.
    ''' </summary>
    Private WithEvents TimerDelay As Timer

    ''' <summary>
    ''' Memory number, 1 to 4, read from the record. FormReload activates memory button
    ''' intMemoryIndex - 1, so it must stay in that range.
    ''' </summary>
    Private intMemoryIndex As Integer
    ''' <summary>
    ''' Memory number at the last load. Any difference counts as a change, so switching memory alone
    ''' enables save, and saving stores the new index.
    ''' </summary>
    Private intMemoryIndex_start As Integer
    ''' <summary>
    ''' Visible page, 0 to 4. Page p shows slots p*5 to p*5+4; page 2, for example, shows slots 10
    ''' to 14, captioned T11 to T15.
    ''' </summary>
    Private intPage As Integer = 0
    ''' <summary>
    ''' First index is the memory, 1 to 4; load and save loops never touch row 0. Second index is
    ''' the slot, 0 to 24, shown as T1 to T25.
    ''' </summary>
    Private arrTimeOn(4, 24) As Boolean
    ''' <summary>
    ''' Measuring time of each memory in seconds; ParametersCheck compares it with
    ''' GlobalVariables.Zero2ZeroTime.
    ''' </summary>
    Private arrCyclicMeasurmentTime(4) As Integer
    ''' <summary>
    ''' Zeroing time of each memory in seconds; ClickValue steps it through 300, 600 and 900.
    ''' </summary>
    Private arrZeroingTime_cyclic(4) As Integer
    ''' <summary>
    ''' Only Hour and Minute are used for drawing and comparing. The date part comes from the record
    ''' or, after an edit, from Date.Today.
    ''' </summary>
    Private arrTimeTable(4, 24) As Date
    ''' <summary>
    ''' The "_start" arrays are the baseline LoadTimeCyclic copies after each load;
    ''' CheckParameterChange compares the working arrays against them.
    ''' </summary>
    Private arrTimeOn_start(4, 24) As Boolean
    Private arrCyclicFullCycleTime_start(4) As Integer
    Private arrCyclicMeasurmentTime_start(4) As Integer
    Private arrZeroingTime_cyclic_start(4) As Integer
    Private arrTimeTable_start(4, 24) As Date
    Private btnSave As mGraphicButton
    Private lblInfo As clsLabel2
    ''' <summary>
    ''' Six column headers. Their names end in 10 to 15, and those digits pick the hint text
    ''' GetLabelInfo shows.
    ''' </summary>
    Private arrFieldCaption(5) As clsLabel2
    ''' <summary>
    ''' Rows 0 to 4 show the five slots of the current page, row 5 is hidden, row 6 is the measuring
    ''' time and row 7 the zeroing time.
    ''' </summary>
    Private arrLabelCaption(7) As clsLabel2
    ''' <summary>
    ''' Hour and minute value labels, indexed like arrLabelCaption and placed inside the row of the
    ''' same index. Rows 6 and 7 show parts 1 and 2 of SecondToTime's result.
    ''' </summary>
    Private arrLabelH_value(7) As clsLabel2
    Private arrLabelM_value(7) As clsLabel2
    Private arrScrollTimeUp As clsButton
    Private arrScrollTimeDown As clsButton
    Private lblCycleBar As clsLabel2
    ''' <summary>
    ''' Button i selects memory i + 1 through its Index property.
    ''' </summary>
    Private arrButtonMemory(3) As clsButton
    ''' <summary>
    ''' One per visible row. Active mirrors arrTimeOn for the slot shown, and ClickValue ignores
    ''' edits in rows whose button is inactive.
    ''' </summary>
    Private arrButtonOnOff(4) As clsButton
    ''' <summary>
    ''' Small swatches in the measuring and zeroing rows, painted in the same colours as the bar
    ''' segments so they act as a legend.
    ''' </summary>
    Private arrColorValue(1) As clsLabel2

    Private Font1 As New System.Drawing.Font("Arial", 17, FontStyle.Regular)
    Private Font2 As New System.Drawing.Font("Arial", 12, FontStyle.Regular)
    Private Font4 As New System.Drawing.Font("Arial", 10, FontStyle.Regular)

    ''' <summary>
    ''' ClickValue only shows the hint for a value field with this back colour. FormReload paints
    ''' value fields with clrParametryTloEdit.
    ''' </summary>
    Private clrParametryTlo As Color = Color.FromArgb(170, 170, 170)
    Private clrParametryTloEdit As Color = Color.FromArgb(214, 220, 221)
    Private clrZeroing As System.Drawing.Color = Color.DodgerBlue
    Private clrMeasurment As System.Drawing.Color = Color.MediumSpringGreen
    Private clrStandBy As System.Drawing.Color = Color.MistyRose
    Private clrTextOn As Color = Color.Black
    Private clrTextOff As Color = Color.Gray
    ''' <summary>
    ''' The "_change" colours mark slot times that differ from the baseline; the On or Off variant
    ''' follows the slot's flag.
    ''' </summary>
    Private clrTextOn_change As Color = Color.Red
    Private clrTextOff_change As Color = Color.LightCoral

    ''' <summary>
    ''' Set for the length of FormReload so a reload triggered from inside it returns at once.
    ''' </summary>
    Private bolReloading As Boolean
#End Region

#Region "Base of form code"
    ''' <summary>
    ''' Builds the whole layout in code on a fixed 640x430 window placed at (0,50). KeyPreview lets
    ''' frmMain_KeyDown see keys before the focused control. No data is read here; ShowDialog does
    ''' that.
    ''' </summary>
    Public Sub New()
        ' to poprostu przekopiowane z wygenerowanego kodu pod tytułem InitializeComponent z tym 
        ' że nie dodajemy controlek

        ' Ta wywołanie jest wymagane do projektanta.
        InitializeComponent()

        ' Dodaj dowolny kod inicjujący po wywołaniu funkcji InitializeComponent.
        Me.SuspendLayout()
        Me.Size = New System.Drawing.Size(640, 430)
        Me.Location = New System.Drawing.Point(0, 50)
        Me.BackColor = Color.FromArgb(140, 174, 198)
        Me.KeyPreview = True
        CreateForm()
    End Sub

#End Region

#Region "Form & Form Event"

    'Wyrysowanie cyklu
    Private Sub DrawCycle()
        Dim x As Integer = 0
        Dim x2 As Integer = 0
        Dim i, a, b, intH, intLenZero, intLenMeasure, intPosNewZero As Integer
        Dim arrEvento() As Boolean
        Dim timeTmp As DateTime
        Dim cont As Control

        ' Usable bar width is the label width minus 11 px, and acc is pixels per minute over 25
        ' hours. With the 629 px bar this gives 618 / 1500 = 0.412 px per minute.
        Dim intLenCSS As Integer = lblCycleBar.Width - 11
        Dim acc As Single = (intLenCSS / (25 * 60))
        intH = 25
        b = 20
        a = 5
        ' Seconds are turned into minutes and then pixels. For example, a zeroing time of 300 s
        ' gives 5 × 0.412 = 2.06, stored as 2 px.
        intLenZero = (arrZeroingTime_cyclic(intMemoryIndex) / 60) * acc
        intLenMeasure = (arrCyclicMeasurmentTime(intMemoryIndex) / 60) * acc

        Dim dtime As DateTime
        Dim dtimeFirst As Integer = 100
        Dim dtimeLast As Integer = 100
        ' Marks slots already drawn, so every enabled slot is drawn once however many passes run.
        ReDim arrEvento(24)

        ' The old segments are disposed, not just detached, before the bar is rebuilt from the
        ' arrays.
        lblCycleBar.SendToBack()
        For i = lblCycleBar.Controls.Count - 1 To 0 Step -1
            lblCycleBar.Controls(i).Dispose()
        Next
        lblCycleBar.Controls.Clear()
        ' Finds the first enabled slot. If it stays at the sentinel 100, no slot is drawn and only
        ' the standby background is added.
        For i = 0 To 24
            If arrTimeOn(intMemoryIndex, i) = True Then
                dtimeFirst = i
                Exit For
            End If
        Next
        If dtimeFirst <> 100 Then
            ' Runs 25 - dtimeFirst passes, at least as many as there are enabled slots. Each pass
            ' takes one unused enabled slot, because the first one scanned always passes the test
            ' against midnight.
            For k = dtimeFirst To 24
                dtimeLast = 100
                dtime = Now
                timeTmp = New System.DateTime(Now.Year, Now.Month, Now.Day, 0, 0, 0)
                For j2 = 0 To 24
                    If arrEvento(j2) = False Then
                        If arrTimeOn(intMemoryIndex, j2) = True Then
                            ' A slot is taken when both its hour and its minute are at least those
                            ' of the slot last taken in this pass. With 08:30 and 10:15, the first
                            ' pass takes 08:30 and rejects 10:15 (15 < 30), so 10:15 is drawn in
                            ' the next pass.
                            If arrTimeTable(intMemoryIndex, j2).Hour >= timeTmp.Hour And arrTimeTable(intMemoryIndex, j2).Minute >= timeTmp.Minute Then
                                timeTmp = arrTimeTable(intMemoryIndex, j2)
                                dtimeLast = j2
                            End If
                        End If
                    End If
                Next j2
                If dtimeLast <> 100 Then
                    arrEvento(dtimeLast) = True
                    ' Start position is minutes since midnight times acc: 08:30 gives 510 × 0.412
                    ' = 210.12, stored as 210 px from the left inset a = 5.
                    intPosNewZero = (timeTmp.Hour * 60 + timeTmp.Minute) * acc
                    x2 = intPosNewZero
                    intLenZero = (arrZeroingTime_cyclic(intMemoryIndex) / 60) * acc
                    intLenMeasure = (arrCyclicMeasurmentTime(intMemoryIndex) / 60) * acc
                    If intLenZero > 0 Then
                        ' Segments that would run past the right end of the bar are cut at
                        ' intLenCSS. The lengths are recomputed for each slot, so a cut does not
                        ' carry over to later slots.
                        If x2 + intLenZero > intLenCSS Then
                            intLenZero = intLenCSS - x2
                        End If
                        cont = CreateField(a + x2, b, intLenZero, intH, clrZeroing, "")
                        lblCycleBar.Controls.Add(cont)
                        x2 = x2 + intLenZero
                    End If
                    If intLenMeasure > 0 Then
                        If x2 + intLenMeasure > intLenCSS Then
                            intLenMeasure = intLenCSS - x2
                        End If
                        cont = CreateField(a + x2, b, intLenMeasure, intH, clrMeasurment, "")
                        lblCycleBar.Controls.Add(cont)
                        x2 = x2 + intLenMeasure
                    End If
                    ' Subtracting both lengths moves x2 back to the slot start, so the black tick
                    ' and the "T" caption mark the start time. The caption is 20 px wide for T1 to
                    ' T9 and 27 px for two digits.
                    cont = CreateField(a + x2 - (intLenZero + intLenMeasure), b - 15, 1, 15, Color.Black, "")
                    lblCycleBar.Controls.Add(cont)
                    cont = CreateField(a + x2 + 1 - (intLenZero + intLenMeasure), b - 15, IIf(dtimeLast < 9, 20, 27), 12, Color.FromArgb(140, 174, 198), "T" & dtimeLast + 1)
                    lblCycleBar.Controls.Add(cont)
                End If
            Next k
        End If
        ' Added last so that, in WinForms z-order, it lies beneath every segment and fills the
        ' gaps between them as standby time.
        cont = CreateField(a, b, intLenCSS, intH, clrStandBy, "")
        lblCycleBar.Controls.Add(cont)

        '-----To powoduje pokrycie wszystkiego, co znjduje się za kontrolkami --------
        lblCycleBar.BringToFront()
        lblCycleBar.Refresh()
    End Sub

    ''' <summary>
    ''' Repaints every visible value from the arrays for the current memory and page. It then
    ''' recolours changes, redraws the bar, and sets the scroll and save buttons.
    ''' </summary>
    Private Sub FormReload(Optional ByVal bolReloadAll As Boolean = True)
        ' Zabezpieczenie prawada przed samo-odświeżaniem się formatki
        If bolReloading = True Then
            Exit Sub
        End If 

        Dim intTime() As Integer
        bolReloading = True
        Me.SuspendLayout()
        '----- Ramka --------
        For i = 0 To 4
            ' Captions follow the page: row 0 on page 1 reads "T 6".
            arrLabelCaption(i).Text = "T " & (i + intPage * 5 + 1)
        Next
        'Eco
        arrLabelCaption(6).Text = GlobalVariables.arrLang("frmWorkCycle_002")
        'Zero2Zero
        arrLabelCaption(7).Text = GlobalVariables.arrLang("frmWorkCycle_003")
        'Godziny pracy włączenie
        '------------------------------------------------------------------------------------
        arrFieldCaption(0).Text = GlobalVariables.arrLang("frmWorkPeriod_001")
        arrFieldCaption(1).Text = "HH"
        arrFieldCaption(2).Text = "MM"
        'Godziny pracy wyłączenie
        '------------------------------------------------------------------------------------
        arrFieldCaption(3).Text = GlobalVariables.arrLang("frmWorkPeriod_002")
        arrFieldCaption(4).Text = "HH"
        arrFieldCaption(5).Text = "MM"
        '----- Etykiety parametrów ---------
        For i = 0 To 7
            arrLabelH_value(i).BackColor = clrParametryTloEdit
            arrLabelM_value(i).BackColor = clrParametryTloEdit
        Next
        arrColorValue(0).BackColor = clrMeasurment
        arrColorValue(1).BackColor = clrZeroing


        '----- Wartości godzin pracy ---------------
        For i = 0 To 4
            'Hour on/off exists
            If arrTimeOn(intMemoryIndex, i + intPage * 5) = True Then
                arrLabelH_value(i).ForeColor = clrTextOn
                arrLabelM_value(i).ForeColor = clrTextOn
                arrButtonOnOff(i).Active = True
            Else
                arrLabelH_value(i).ForeColor = clrTextOff
                arrLabelM_value(i).ForeColor = clrTextOff
                arrButtonOnOff(i).Active = False
            End If
        Next i

        '--- Memory button
        For i = 0 To 3
            arrButtonMemory(i).ForeColor = Color.Black
            arrButtonMemory(i).Active = False
        Next
        ' Only the button of the current memory is shown pressed; memory 1 maps to button 0.
        arrButtonMemory(intMemoryIndex - 1).Active = True

        For i = 0 To 4
            '--- Wartości godzin pracy od do -----
            arrLabelH_value(i).Text = Format(arrTimeTable(intMemoryIndex, i + intPage * 5).Hour, "#00")
            arrLabelM_value(i).Text = Format(arrTimeTable(intMemoryIndex, i + intPage * 5).Minute, "#00")

        Next

        '-------- Pomiar, Zerowanie -------
        intTime = SecondToTime(arrCyclicMeasurmentTime(intMemoryIndex))
        arrLabelH_value(6).Text = Format(intTime(1), "#00")
        arrLabelM_value(6).Text = Format(intTime(2), "#00")
        intTime = SecondToTime(arrZeroingTime_cyclic(intMemoryIndex))
        arrLabelH_value(7).Text = Format(intTime(1), "#00")
        arrLabelM_value(7).Text = Format(intTime(2), "#00")

        ' Must run after the texts are set and before btnSave.Enabled, because it is what sets
        ' bolChange.
        CheckParameterChange()
        DrawCycle()

        '--------- Scrolling ---------
        If intPage > 0 Then
            arrScrollTimeUp.Disabled = False
        Else
            arrScrollTimeUp.Disabled = True
        End If

        If intPage < 4 Then
            arrScrollTimeDown.Disabled = False
        Else
            arrScrollTimeDown.Disabled = True
        End If

        '-------- save button
        btnSave.Enabled = IIf(bolChange = True, True, False)


        ' Moves the save button from its creation position at x=50 to x=390, next to the help
        ' button at 440.
        btnSave.Left = 390
        btnSave.Visible = True

        If GlobalVariables.StatusBar.Text <> strFormTitle Then GlobalVariables.StatusBar.Text = strFormTitle
        TopMost = True
       
        Me.BringToFront()

        Me.ResumeLayout()
        bolReloading = False
    End Sub

    'Odleglosc czasowa w ktorej mozna zmieniac parametry bez blokady
    Private Function WorkCycleEdit() As Boolean
        Dim bolOK As Boolean

        If GlobalVariables.WorkMode = Constans.Work_Mode.TimeTable Then
            bolOK = False
        Else
            bolOK = True
        End If
        Return bolOK
    End Function

    ''' <summary>
    ''' Works on two scopes. The measuring, zeroing and five visible slot times of the current
    ''' memory are coloured against the baseline. Then all four memories are compared in full,
    ''' including on/off flags, and a memory's button turns red if anything in it differs.
    ''' </summary>
    Private Sub CheckParameterChange()
        Dim c1, c2 As Date
        Dim bolCycleChange(4) As Boolean

        ' bolChange is rebuilt from scratch on each call. Both the per-field colours and the
        ' memory-button colours depend only on comparing the current arrays with their "_start"
        ' copies; a memory index other than at load also sets bolChange.
        bolChange = False
        If intMemoryIndex <> intMemoryIndex_start Then bolChange = True
        '-- Sprawdzenie czy nastąpiła zmiana któregokolwiek z parametrów
        If arrCyclicMeasurmentTime(intMemoryIndex) <> arrCyclicMeasurmentTime_start(intMemoryIndex) Then
            arrLabelH_value(6).ForeColor = Color.Red
            arrLabelM_value(6).ForeColor = Color.Red
            bolChange = True
        Else
            arrLabelH_value(6).ForeColor = Color.Black
            arrLabelM_value(6).ForeColor = Color.Black
        End If

        If arrZeroingTime_cyclic(intMemoryIndex) <> arrZeroingTime_cyclic_start(intMemoryIndex) Then
            arrLabelH_value(7).ForeColor = Color.Red
            arrLabelM_value(7).ForeColor = Color.Red
            bolChange = True
        Else
            arrLabelH_value(7).ForeColor = Color.Black
            arrLabelM_value(7).ForeColor = Color.Black
        End If


        For i = 0 To 4
            ' Only hour and minute are compared, so a slot whose stored date differs from the date
            ' ValueUpdate writes is not counted as changed.
            If arrTimeTable(intMemoryIndex, i + intPage * 5).Hour <> arrTimeTable_start(intMemoryIndex, i + intPage * 5).Hour _
      Or arrTimeTable(intMemoryIndex, i + intPage * 5).Minute <> arrTimeTable_start(intMemoryIndex, i + intPage * 5).Minute Then
                arrLabelH_value(i).ForeColor = IIf(arrTimeOn(intMemoryIndex, i + intPage * 5), clrTextOn_change, clrTextOff_change)
                arrLabelM_value(i).ForeColor = IIf(arrTimeOn(intMemoryIndex, i + intPage * 5), clrTextOn_change, clrTextOff_change)
                 bolChange = True
            Else
                arrLabelH_value(i).ForeColor = IIf(arrTimeOn(intMemoryIndex, i + intPage * 5), clrTextOn, clrTextOff)
                arrLabelM_value(i).ForeColor = IIf(arrTimeOn(intMemoryIndex, i + intPage * 5), clrTextOn, clrTextOff)
            End If
        Next i

        For cycle = 1 To 4
            If arrCyclicMeasurmentTime(cycle) <> arrCyclicMeasurmentTime_start(cycle) Then
                bolCycleChange(cycle) = True
            End If
            If arrZeroingTime_cyclic(cycle) <> arrZeroingTime_cyclic_start(cycle) Then
                bolCycleChange(cycle) = True
            End If

            ' Stops at the first difference found. Testing before and after the time check skips
            ' the flag comparison once a time already differs.
            For i = 0 To 24
                If bolCycleChange(cycle) Then Exit For
                If arrTimeTable(cycle, i).Hour <> arrTimeTable_start(cycle, i).Hour _
          Or arrTimeTable(cycle, i).Minute <> arrTimeTable_start(cycle, i).Minute Then
                    bolCycleChange(cycle) = True
                End If
                If bolCycleChange(cycle) Then Exit For
                If arrTimeOn(cycle, i) <> arrTimeOn_start(cycle, i) Then
                    bolCycleChange(cycle) = True
                End If
            Next

            If bolCycleChange(cycle) Then
                arrButtonMemory(cycle - 1).ForeColor = Color.Red
                bolChange = True
            Else
                arrButtonMemory(cycle - 1).ForeColor = Color.Black
            End If
        Next
    End Sub

#End Region

#Region "Database access"

    ' wczytuje tabele parametrów
    Private Sub LoadTimeCyclic()
        Dim dbTMP As Collection
        Dim i, j As Integer
        Dim setDateTimeValue As DateTime
        ' Reads the one TimeCycle record as a keyed collection. Keys are built from memory and
        ' slot: memory 2, slot 7 gives "T_PERIOD_M2_7_SET" and "T_PERIOD_M2_7_VALUE".
        dbTMP = clsDataBase.mGetRecord(clsDataBase.TableName.TimeCycle, "*", "", "")
        intMemoryIndex = dbTMP("T_PERIOD_MEMORY_INDEX")
        intMemoryIndex_start = intMemoryIndex
        For i = 1 To 4
            arrCyclicMeasurmentTime(i) = dbTMP("T_PERIOD_M" & i & "_MEASURMENT_TIME")
            arrZeroingTime_cyclic(i) = dbTMP("T_PERIOD_M" & i & "_ZEROING_TIME_PERIOD")
        Next i

        For i = 1 To 4
            For j = 0 To 24
                arrTimeOn(i, j) = dbTMP("T_PERIOD_M" & i & "_" & j & "_SET")
                arrTimeTable(i, j) = dbTMP("T_PERIOD_M" & i & "_" & j & "_VALUE")
            Next j
        Next i

        ' Copies the loaded values into the baselines. Running this again after a successful save
        ' makes CheckParameterChange clear bolChange and the red colours.
        For i = 1 To 4
            arrCyclicMeasurmentTime_start(i) = arrCyclicMeasurmentTime(i)
            arrZeroingTime_cyclic_start(i) = arrZeroingTime_cyclic(i)
        Next i

        For i = 1 To 4
            For j = 0 To 24
                arrTimeOn_start(i, j) = arrTimeOn(i, j)
                arrTimeTable_start(i, j) = arrTimeTable(i, j)
            Next
        Next
    End Sub


#End Region

#Region "Control click event"

    'Przycisk przesuniecia cyclu godzin pracy w gore
    Private Sub ClickScrollUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Only the page changes; the memory and all unsaved edits stay in the arrays, and
        ' FormReload shows the new five slots.
        If intPage > 0 Then
            intPage = intPage - 1
            FormReload(True)
        End If
    End Sub

    'Przycisk przesuniecia cyclu godzin pracy w dol
    Private Sub ClickScrollDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If intPage < 4 Then
            intPage = intPage + 1
            FormReload(True)
        End If
    End Sub

    Private Sub ClickBeep(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Beeps only for the left mouse button.
        If e.Button = MouseButtons.Left Then
            BeepShort()
        End If
    End Sub

    Private Sub ClickTimeOn(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim strNameControl As String = CType(sender, Control).Name
        Dim intNumberControl As Integer
        ' The row number comes from the last two characters of the name: "arrButtonOnOff 3" gives
        ' " 3", and Val turns that into 3. Row 3 on page 1 toggles slot 8, captioned T9.
        intNumberControl = Val(Microsoft.VisualBasic.Right(strNameControl, 2))

        arrTimeOn(intMemoryIndex, intNumberControl + intPage * 5) = Not arrTimeOn(intMemoryIndex, intNumberControl + intPage * 5)
        ' Switching a slot off also drops any pending selection and stops the timer.
        If arrTimeOn(intMemoryIndex, intNumberControl + intPage * 5) = False Then
            LabelSelect = Nothing
            TimerDelay.Enabled = False
        End If

        FormReload(True)
    End Sub

    Private Sub ClickLabel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' The hint shown in the info bar depends only on the last two characters of the clicked
        ' control's name.
        Dim strNameControl As String = CType(sender, Control).Name
        lblInfo.Text = GetLabelInfo(strNameControl)
    End Sub

    ' Funkcja ustawia komunikat w zależności od parametru
    Private Function GetLabelInfo(ByVal strControlName As String, Optional ByVal bolTextPartLine As Boolean = True) As String
        Dim strText As String = "---"
        Dim strTmp As String

        ' Every bar segment and scale mark is named "CycleBar_element". They are mapped to a name
        ' ending in 30, the same suffix as "lblCycleBar 30", so they show the bar's hint.
        If InStr(strControlName, "CycleBar_element") > 0 Then
            strControlName = "costamcostam 30"
        End If
        ' Trim drops the space left by a one-digit suffix: "arrLabelH_value 6" gives the key
        ' "frmWorkPeriod_Info_6". The text is wrapped by textPart to 322 px in lblInfo's font.
        strTmp = "frmWorkPeriod_Info_" & Trim(Microsoft.VisualBasic.Right(strControlName, 2))
        If bolTextPartLine = True Then
            strText = textPart(GlobalVariables.arrLang(strTmp), lblInfo.Font, 322)
        Else
            strText = textPart(GlobalVariables.arrLang(strTmp), lblInfo.Font, 322)
        End If
        Return strText
    End Function

    Private Sub ClickMemory(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim cont As clsButton

        ' Switching memory is refused in TimeTable work mode.
        If WorkCycleEdit = False Then
            Exit Sub
        End If

        cont = sender
        ' Buttons 0 to 3 select memories 1 to 4. The page resets to 0, and edits made in other
        ' memories stay in the arrays and keep their buttons red.
        intMemoryIndex = cont.Index + 1
        intPage = 0
        LabelSelect = Nothing
        FormReload(True)
    End Sub

    Private Sub ClickValue(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' ta procedura obsługuje edycje wartości, wyświetla klawiaturę oraz tyle 
        ' ile trzeba wyświetlajac komunikat zaleznie od kontrolki
        'instead of ClickLabel condition

        Dim strNameControl, strTime, strControlInfo, socketInfo As String
        Dim empty As clsLabel2 = Nothing
        Dim strControlIndex As String
        Dim returnNumber As New NumKbdResult
        Dim x As clsLabel2


        returnNumber.canceled = True
        x = CType(sender, clsLabel2)
        strNameControl = x.Name


        ' Row index from the name's last two characters: "arrLabelM_value 6" gives 6, the
        ' measuring row.
        strControlIndex = Val(Microsoft.VisualBasic.Right(strNameControl, 2))
        strControlInfo = GetLabelInfo(strNameControl, False)

        lblInfo.Text = ""
        ' Slot rows 0 to 4 can be edited only while their slot is switched on.
        If strControlIndex < 5 Then
            If arrButtonOnOff(strControlIndex).Active = False Then
                Exit Sub
            End If
        End If

        ' The last two characters of these strings, 11 or 12, choose the hint for the hour or
        ' minute field of a slot.
        If strControlIndex < 5 Then
            If InStr(strNameControl, "LabelH") > 0 Then
                strControlInfo = GetLabelInfo("frmWorkPeriod_Info_11", False)
            Else
                strControlInfo = GetLabelInfo("frmWorkPeriod_Info_12", False)
            End If
        End If

        ' Jeżeli wybrana kontrola jest nieaktywna
        If x.BackColor = clrParametryTlo Then
            ClickLabel(sender, e)
            Exit Sub
        End If

        ' The zeroing row opens no keypad. Each click steps the array value 300 → 600 → 900 → 300
        ' s, and any other value becomes 300. canceled stays True, so ValueUpdate is skipped and
        ' FormReload shows the new value.
        If strControlIndex = 7 Then
            Select Case arrZeroingTime_cyclic(intMemoryIndex)
                Case 300
                    arrZeroingTime_cyclic(intMemoryIndex) = 600
                Case 600
                    arrZeroingTime_cyclic(intMemoryIndex) = 900
                Case 900
                    arrZeroingTime_cyclic(intMemoryIndex) = 300
                Case Else
                    arrZeroingTime_cyclic(intMemoryIndex) = 300
            End Select

        ElseIf InStr(strNameControl, "LabelH") > 0 Then
            ' Hour keypad limited to 0 to 23, titled with the row caption; the measuring row uses
            ' the same path.
            returnNumber = frmKeybordNum.EditNumber(CType(sender, clsLabel2).Text.ToString(), 0, 23, arrLabelCaption(strControlIndex).Text, "h", "", True, True, strControlInfo)

        ElseIf InStr(strNameControl, "LabelM") > 0 Then
            ' Minute keypad accepts 0 to 60. ValueUpdate carries 60 minutes into the next hour.
            returnNumber = frmKeybordNum.EditNumber(CType(sender, clsLabel2).Text.ToString(), 0, 60, arrLabelCaption(strControlIndex).Text, "min", "", True, True, strControlInfo)
        End If

        ' The accepted number is written into the clicked label first, because ValueUpdate reads
        ' the values back from the label texts.
        If returnNumber.canceled = False Then
            CType(sender, clsLabel2).Text = returnNumber.number
            ValueUpdate()
        End If

        FormReload(True)
    End Sub

    ''' <summary>
    ''' Reads the page back from the label texts into the arrays of the current memory, as
    ''' frmWorkCycle's ValueUpdate does: the five start times shown (on today's date; only hour and
    ''' minute are read) and the measuring and zeroing times.
    ''' </summary>
    Private Sub ValueUpdate()
        For i As Integer = 0 To 4
            ' Hour and minute are added to today's date, so labels "07" and "60" store 08:00. All
            ' five visible slots are rewritten from their labels, switched-off ones included.
            arrTimeTable(intMemoryIndex, i + intPage * 5) = Date.Today.AddHours(Val(arrLabelH_value(i).Text)).AddMinutes(Val(arrLabelM_value(i).Text))
        Next
        ' Rows 6 and 7 are converted back to seconds; the zeroing value read here is the one
        ' FormReload last displayed.
        arrCyclicMeasurmentTime(intMemoryIndex) = TimeToSecond(Val(arrLabelH_value(6).Text), Val(arrLabelM_value(6).Text), 0)
        arrZeroingTime_cyclic(intMemoryIndex) = TimeToSecond(Val(arrLabelH_value(7).Text), Val(arrLabelM_value(7).Text), 0)
        lblInfo.Text = ""
    End Sub

    Private Sub timerTick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimerDelay.Tick
        ' Disabled first so each start of the timer gives at most one tick.
        TimerDelay.Enabled = False
        If Not (LabelSelect Is Nothing) Then
            BeepShort()
            LabelSelect = Nothing
            FormReload(True)
        End If
    End Sub

#End Region

#Region "Form creating"

    'Usuwa niepotrzebne controlki
    Private Sub ControlClear()
        Dim c As Control
        ' Reaches only controls placed directly on the form, the scale drawn by Draw24hours. The
        ' bar's own segments are children of lblCycleBar. The loop runs backwards because Remove
        ' shrinks the collection.
        For i As Integer = Me.Controls.Count - 1 To 0 Step -1
            c = Me.Controls(i)
            If InStr(c.Name, "CycleBar_element") > 0 Then
                Me.Controls.Remove(c)
                c.Dispose()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Builds one coloured label for the bar or the scale; the caller adds it to a parent. The
    ''' fixed name lets GetLabelInfo show the bar hint and ControlClear find scale marks.
    ''' </summary>
    Private Function CreateField(ByVal intLeft As Integer, ByVal intTop As Integer, ByVal intWidht As Integer, _
ByVal intHeight As Integer, ByVal colColor As Color, ByVal strText As String) As Control
        Dim Field As New clsLabel2
        Field.Name = "CycleBar_element"
        Field.BackColor = colColor
        Field.Text = strText
        Field.Font = Font4
        Field.TransparentBackground = False
        Field.TextAlign = clsLabel2.TextAlignType.MiddleCenter
        Field.Size = New System.Drawing.Size(intWidht, intHeight)
        Field.Location = New System.Drawing.Point(intLeft, intTop)
        AddHandler Field.MouseUp, AddressOf Me.ClickLabel
        Return Field
    End Function

    ''' <summary>
    ''' Draws the static hour scale under the bar, directly on the form, once per ShowDialog. It
    ''' uses the same acc as DrawCycle, so the ticks line up with segment positions.
    ''' </summary>
    Private Sub Draw24hours()
        Dim Field As Control
        Dim intLenCSS As Integer = lblCycleBar.Width - 11
        Dim acc As Single = (intLenCSS / (25 * 60))
        Dim i As Integer
        'Rysowanie razów zakłocenia
        For i = 0 To 24
            'Liczby pionowe
            Field = CreateField(lblCycleBar.Left + 5 + (i * 60 * acc) + 1, lblCycleBar.Top + lblCycleBar.Height + 10, 20, 11, Color.FromArgb(140, 174, 198), Format(IIf(i = 24, 0, i), "#00"))
            Me.Controls.Add(Field)
            'mała pionowa kreska
            Field = CreateField(lblCycleBar.Left + 5 + (i * 60 * acc), lblCycleBar.Top + lblCycleBar.Height + 10 + 11, 20, 1, Color.Black, "")
            Me.Controls.Add(Field)
            'Duza kreska
            Field = CreateField(lblCycleBar.Left + 5 + (i * 60 * acc), lblCycleBar.Top + lblCycleBar.Height - 5, 1, 26, Color.Black, "")
            Me.Controls.Add(Field)
        Next

        'Duza kreska jeszcze prawa
        Field = CreateField(lblCycleBar.Left + 5 + (25 * 60 * acc), lblCycleBar.Top + 20, 1, 52, Color.Black, "")
        Me.Controls.Add(Field)
    End Sub
    ' sprawdza po wyjsciu z formularza czy aby nie przekroczony został czas pracy urzadzenia 
    '  Może  przekroczyć czas pracy w czasie zmiany długości pomiaru tylko
    Private Function ParametersCheck() As Boolean
        Dim i As Integer
        Dim strInfo As String
        Dim bolToLong(4) As Boolean
        Dim bolOK As Boolean = False
        Dim bolAka As Boolean = False
        ' przypadek gdzie czasu pracy jest przekroczony czasowo
        For i = 1 To 4
            bolToLong(i) = False
            If arrCyclicMeasurmentTime(i) > GlobalVariables.Zero2ZeroTime Then
                bolAka = True
                bolToLong(i) = True
            End If
        Next
        ' wyświetlenie komunikatu zależnie od tego jakie wartości zostały ukazane 
        If bolAka = True Then
            Dim DWToZero As mDecisionWindow

            strInfo = GlobalVariables.arrLang("frmWorkCycle_007") & " " & GlobalVariables.Zero2ZeroTime.ToString() & ". " & vbCrLf & _
                    GlobalVariables.arrLang("frmWorkCycle_010") & ": "
            For i = 1 To 4
                ' Lists the exceeding memories: with M1 and M3 the text ends "M1, M3, ", and the
                ' next step cuts the last two characters and adds a full stop, giving "M1, M3.".
                strInfo = strInfo & IIf(bolToLong(i), "M" & i & ", ", "")

            Next i
            strInfo = Microsoft.VisualBasic.Left(strInfo, strInfo.Length - 2) & "."
            DWToZero = New mDecisionWindow(cDecisionWindow.YES_NO, cDecisionIco.EXCLAMATION, strFormTitle, strInfo & vbCrLf & _
                                            GlobalVariables.arrLang("frmWorkCycle_009"), False, clsLabel2.TextAlignType.MiddleCenter, Nothing, Nothing)
            DWToZero.ShowDialog()
            DWToZero.Dispose()
            ' YES lowers every exceeding measuring time to Zero2ZeroTime and returns True. NO
            ' returns False, and nothing is saved. Any other answer also ends with True.
            Select Case GlobalVariables.YesNoCancel
                Case Constans.Answer.YES
                    For i = 1 To 4
                        If arrCyclicMeasurmentTime(i) > GlobalVariables.Zero2ZeroTime Then arrCyclicMeasurmentTime(i) = GlobalVariables.Zero2ZeroTime
                    Next
                Case Constans.Answer.NO
                    Return False

            End Select
        End If

        bolOK = True

        Return bolOK
    End Function

    Private Sub SaveData(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Save button handler; nothing is written unless ParametersCheck returns True.
        If ParametersCheck() Then
            SaveTime()
        End If
    End Sub

    ''' <summary>
    ''' Writes all four memories, not only the current one, in a single update. Column and value
    ''' lists are built in separate loops.
    ''' </summary>
    Private Function SaveTime() As Boolean
        Dim bolOK As Boolean
        Dim strHead, strValue As String
        Dim i, j As Integer

        strHead = ""
        strValue = ""
        bolOK = False
        '---Dane typu puls
        For i = 1 To 4
            strHead += "T_PERIOD_M" & i & "_MEASURMENT_TIME" & ", "
            strHead += "T_PERIOD_M" & i & "_ZEROING_TIME_PERIOD" & ", "
        Next i

        '---Dane typu bool i data
        For i = 1 To 4
            For j = 0 To 24
                strHead += "T_PERIOD_M" & i & "_" & j & "_SET" & ", "
                strHead += "T_PERIOD_M" & i & "_" & j & "_VALUE" & ", "
            Next j
        Next i

        For i = 1 To 4
            strValue += arrCyclicMeasurmentTime(i) & ", "
            strValue += arrZeroingTime_cyclic(i) & ", "
        Next i

        For i = 1 To 4
            For j = 0 To 24
                ' Flags are written as 1 or 0. Times are quoted and use Visual Basic's default
                ' Date-to-string conversion.
                strValue += IIf(arrTimeOn(i, j), "1", "0") & ", "
                strValue += "'" & arrTimeTable(i, j) & "', "
            Next j
        Next i
        ' Cuts the trailing ", " left by the last item of each list.
        strHead = Microsoft.VisualBasic.Left(strHead, Len(strHead) - 2)
        strValue = Microsoft.VisualBasic.Left(strValue, Len(strValue) - 2)

        ' Updates the row matching T_ID=1, with the memory index as first column and value.
        bolOK = clsDataBase.mSaveRecord(clsDataBase.TableName.TimeCycle, "T_PERIOD_MEMORY_INDEX, " & strHead, intMemoryIndex & ", " & strValue, "T_ID=1")

        ' On failure arrays and baselines are left as they were, so bolChange stays True and the
        ' save can be tried again.
        If bolOK = False Then

            lblInfo.Text = textPart(GlobalVariables.arrLang("txtSave_err"), lblInfo.Font, 322)
        Else 'Zapisane poprawnie

            ' The current memory becomes the active period settings in GlobalVariables.
            GlobalVariables.PeriodMeasurmentTime = arrCyclicMeasurmentTime(intMemoryIndex)
            GlobalVariables.PeriodZeroingTime = arrZeroingTime_cyclic(intMemoryIndex)
            For i = 0 To 24
                GlobalVariables.PeriodTimeOn(i) = arrTimeOn(intMemoryIndex, i)
                GlobalVariables.PeriodTimeTable(i) = arrTimeTable(intMemoryIndex, i)
            Next i

            lblInfo.Text = textPart(GlobalVariables.arrLang("txtSave_ok"), lblInfo.Font, 322)
            LabelSelect = Nothing

            ' Reloading re-baselines, so the FormReload that follows clears bolChange, the red
            ' colours and the save button.
            LoadTimeCyclic()

            FormReload(True)
            ' Kasowanie całego cyklu

            If (GlobalVariables.TimeTable Is Nothing) = False Then
                For i = 0 To GlobalVariables.TimeTable.Length - 1
                    GlobalVariables.TimeTable(i) = Nothing
                Next
                GlobalVariables.TimeTable = Nothing
                Debug.WriteLine("TimeTable wyczyszczona")
            End If
            bolOK = True
        End If
        Return bolOK
    End Function

#End Region

#Region "Display form"
    Private Sub SnapShotMe(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Takes a screenshot with the "device" target; the Print Screen key uses "pendrive"
        ' instead.
        SnapShot("device", Nothing)
    End Sub

    'Zamyka okno
    Sub FormClose(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim strInfo As String
        Dim DWSaveChanges As mDecisionWindow
        Dim bolOK As Boolean

        If TimerDelay.Enabled Then TimerDelay.Enabled = False

        If bolChange = True Then
            strInfo = GlobalVariables.arrLang("frmUserPar_025")
            DWSaveChanges = New mDecisionWindow(cDecisionWindow.YES_NO_CANCEL, cDecisionIco.EXCLAMATION, strFormTitle, strInfo, False, clsLabel2.TextAlignType.MiddleCenter, Nothing, Nothing)
            DWSaveChanges.ShowDialog()
            DWSaveChanges.Dispose()
            Select Case GlobalVariables.YesNoCancel
                Case Constans.Answer.YES
                    ' Krok pod zapis godzin pracy

                    bolOK = ParametersCheck()
                    ' A declined check or a failed save keeps the form open and restarts the timer
                    ' only while a selection is pending.
                    If bolOK = False Then
                        If (LabelSelect Is Nothing) = False Then
                            TimerDelay.Enabled = True
                        End If

                        Exit Sub
                    End If

                    bolOK = SaveTime()
                    If bolOK = False Then ' Gdy zapis nie udał się

                        DWSaveChanges = New mDecisionWindow(cDecisionWindow.MESSAGE_BOX, cDecisionIco.EXCLAMATION, strFormTitle, GlobalVariables.arrLang("txtSave_err"), False, clsLabel2.TextAlignType.MiddleCenter, Nothing, Nothing)
                        DWSaveChanges.ShowDialog()
                        DWSaveChanges.Dispose()
                        If (LabelSelect Is Nothing) = False Then
                            TimerDelay.Enabled = True
                        End If

                        Exit Sub
                    End If
                Case Constans.Answer.NO
                    ' Nie zapisujemy
                Case Constans.Answer.CANCEL
                    Exit Sub
            End Select
        End If
        ' Removes the scale marks placed directly on the form before closing.
        ControlClear()

        GlobalVariables.StatusBar.Text = ""
        Me.Close()
    End Sub

    ''' <summary>
    ''' Hides the base ShowDialog to load the data first. Draw24hours needs lblCycleBar, which the
    ''' constructor already created, and FormReload needs the arrays and intMemoryIndex set by
    ''' LoadTimeCyclic.
    ''' </summary>
    Public Overloads Sub ShowDialog()
        strFormTitle = GlobalVariables.arrLang("frmWorkPeriod_000")
        GlobalVariables.StatusBar.Text = strFormTitle

        LoadTimeCyclic()
        Draw24hours()
        FormReload(True)

        Me.TopMost = True

        MyBase.ShowDialog()
    End Sub

    Private Sub CreateForm()
        Me.SuspendLayout() ' blokuje odswiezanie okna dopóki wszystko nie zostanie zrobione

        ' Dodajemy obsługę timera
        TimerDelay = New Timer
        ' Set once here; each start of the timer gives one tick after 5 seconds.
        TimerDelay.Interval = intTimeSelectOff

        '--- Fonts create
        Font1 = FontFromLogFont(GlobalVariables.Font_24px_normal)
        Font2 = FontFromLogFont(GlobalVariables.Font_24px_normal)
        Font4 = FontFromLogFont(GlobalVariables.Font_14px_bold)

        '---- Close button
        Dim btnBtnClose As New mGraphicButton
        btnBtnClose.Name = "btnClose"
        btnBtnClose.Text = ""
        btnBtnClose.Location = New System.Drawing.Point(0, 380)
        btnBtnClose.Size = New System.Drawing.Size(50, 50)
        btnBtnClose.PlacementType = PlacementType.ONLY_ICO
        btnBtnClose.IcoFilePath = "btn_46x46_cancel"
        Me.Controls.Add(btnBtnClose)
        ' Bottom-row buttons are 50x50 at y=380: close at 0, save at 50 (moved later), help at
        ' 440, snapshot at 490.
        AddHandler btnBtnClose.Click, AddressOf Me.FormClose

        btnSave = New mGraphicButton
        btnSave.Name = "btnSave"
        btnSave.Text = ""
        btnSave.Location = New System.Drawing.Point(50, 380)
        btnSave.Size = New System.Drawing.Size(50, 50)
        btnSave.PlacementType = PlacementType.ONLY_ICO
        btnSave.IcoFilePath = "btn_Save"
        btnSave.GreyedIcoFilePath = "ico_46x46_save_OFF"
        ' Starts disabled; FormReload enables it from bolChange.
        btnSave.Enabled = False
        Me.Controls.Add(btnSave)
        AddHandler btnSave.Click, AddressOf Me.SaveData

        Dim btnScrollUp As New mGraphicButton
        btnScrollUp.Name = "btnScrollUp"
        btnScrollUp.Text = ""
        btnScrollUp.Location = New System.Drawing.Point(590, 380)
        btnScrollUp.Size = New System.Drawing.Size(50, 50)
        btnScrollUp.PlacementType = PlacementType.ONLY_ICO
        btnScrollUp.IcoFilePath = "ico_46x46_up"
        btnScrollUp.GreyedIcoFilePath = "ico_46x46_up_OFF"
        btnScrollUp.Enabled = False
        Me.Controls.Add(btnScrollUp)

        Dim btnScrollDown As New mGraphicButton
        btnScrollDown.Name = "btnScrollDown"
        btnScrollDown.Text = ""
        btnScrollDown.Location = New System.Drawing.Point(540, 380)
        btnScrollDown.Size = New System.Drawing.Size(50, 50)
        btnScrollDown.PlacementType = PlacementType.ONLY_ICO
        btnScrollDown.IcoFilePath = "ico_46x46_down"
        btnScrollDown.GreyedIcoFilePath = "ico_46x46_down_OFF"
        btnScrollDown.Enabled = False
        Me.Controls.Add(btnScrollDown)

        '---- SnapShot
        Dim btnBtnSnapShot As New mGraphicButton
        btnBtnSnapShot.Name = "btnSnapShot"
        btnBtnSnapShot.Text = ""
        btnBtnSnapShot.Location = New System.Drawing.Point(490, 380)
        btnBtnSnapShot.Size = New System.Drawing.Size(50, 50)
        btnBtnSnapShot.PlacementType = PlacementType.ONLY_ICO
        btnBtnSnapShot.IcoFilePath = "ico_46x46_snapshot"
        Me.Controls.Add(btnBtnSnapShot)
        AddHandler btnBtnSnapShot.Click, AddressOf Me.SnapShotMe

        '---- Help button
        Dim btnBtnHelp As New mGraphicButton
        btnBtnHelp.Name = "btnHelpShow"
        btnBtnHelp.Text = ""
        btnBtnHelp.Location = New System.Drawing.Point(440, 380)
        btnBtnHelp.Size = New System.Drawing.Size(50, 50)
        btnBtnHelp.PlacementType = PlacementType.ONLY_ICO
        btnBtnHelp.IcoFilePath = "ico_46x46_help"
        AddHandler btnBtnHelp.Click, AddressOf ShowScreenHelp
        Me.Controls.Add(btnBtnHelp)

        '-----pasek info----
        lblInfo = New clsLabel2
        lblInfo.Name = "lblInfo"
        lblInfo.Text = ""
        lblInfo.Font = FontFromLogFont(GlobalVariables.Font_12px_bold)
        lblInfo.TextAlign = clsLabel2.TextAlignType.TopLeft
        lblInfo.TextMarginLeft = 53
        lblInfo.Size = New System.Drawing.Size(640, 50)
        lblInfo.Location = New System.Drawing.Point(0, 380)
        lblInfo.BackgroundImg = clsResources.getBitmap("bg_naviBar_1_5")
        Me.Controls.Add(lblInfo)


        ''------------------------------------------------------------------------------------
        '-----Godziny pracy włączenie

        Dim i, j As Integer

        ' Header names end in 10 to 15. The positions set after the loop place headers 1, 2 over
        ' the slot hour and minute fields (absolute x 124, 183) and 4, 5 over the right-side
        ' fields (530, 589).
        For i = 0 To 5
            arrFieldCaption(i) = New clsLabel2
            arrFieldCaption(i).Name = "arrFieldCaption(i) " & 10 + i
            arrFieldCaption(i).Text = "c " & i
            arrFieldCaption(i).TextAlign = clsLabel2.TextAlignType.MiddleCenter
            arrFieldCaption(i).Font = Font2
            arrFieldCaption(i).Size = New System.Drawing.Size(50, 29)
            arrFieldCaption(i).Location = New System.Drawing.Point(60 + 58 * i, 4)
            arrFieldCaption(i).BackgroundImg = clsResources.getBitmap("frm_DateTime_lblDayCaption")
            arrFieldCaption(i).BeepON = True
            Me.Controls.Add(arrFieldCaption(i))
            AddHandler arrFieldCaption(i).MouseUp, AddressOf Me.ClickLabel
        Next i
        arrFieldCaption(1).Location = New System.Drawing.Point(120, 4)
        arrFieldCaption(2).Location = New System.Drawing.Point(178, 4)
        arrFieldCaption(3).Location = New System.Drawing.Point(235, 4)
        arrFieldCaption(4).Location = New System.Drawing.Point(527, 4)
        arrFieldCaption(5).Location = New System.Drawing.Point(584, 4)

        ' Slot rows sit at y 36, 88, 140, 192 and 244. Their hour field, minute field and on/off
        ' button are children of the row at x 64, 123 and 177.
        For i = 0 To 4 'etykiety paranetrów + przyciski on/of
            '-----Etykiety nazwy parametrów
            arrLabelCaption(i) = New clsLabel2
            arrLabelCaption(i).Name = "controlParameters " & i
            arrLabelCaption(i).Text = "T " & i
            arrLabelCaption(i).TextMarginLeft = 5
            arrLabelCaption(i).TextAlign = clsLabel2.TextAlignType.MiddleLeft
            arrLabelCaption(i).BackColor = clrParametryTloEdit
            arrLabelCaption(i).Font = Font1
            arrLabelCaption(i).Size = New System.Drawing.Size(225, 50)
            arrLabelCaption(i).Location = New System.Drawing.Point(60, 36 + 52 * i)
            arrLabelCaption(i).BackgroundImg = clsResources.getBitmap("field_225x50")
            arrLabelCaption(i).BeepON = True
            Me.Controls.Add(arrLabelCaption(i))
            AddHandler arrLabelCaption(i).MouseUp, AddressOf Me.ClickLabel

            '-----Etykiety wartości parametrów
            arrLabelH_value(i) = New clsLabel2
            arrLabelH_value(i).Name = "arrLabelH_value " & i
            arrLabelH_value(i).Text = "h" & i
            arrLabelH_value(i).TextAlign = clsLabel2.TextAlignType.MiddleCenter
            arrLabelH_value(i).BackColor = clrParametryTloEdit
            arrLabelH_value(i).Font = Font1
            arrLabelH_value(i).Size = New System.Drawing.Size(40, 40)
            arrLabelH_value(i).Location = New System.Drawing.Point(64, 5)
            arrLabelH_value(i).BeepON = True
            arrLabelH_value(i).TransparentBackground = False
            arrLabelCaption(i).Controls.Add(arrLabelH_value(i))
            AddHandler arrLabelH_value(i).MouseUp, AddressOf Me.ClickValue

            arrLabelM_value(i) = New clsLabel2
            arrLabelM_value(i).Name = "arrLabelM_value " & i
            arrLabelM_value(i).Text = "m" & i
            arrLabelM_value(i).TextAlign = clsLabel2.TextAlignType.MiddleCenter
            arrLabelM_value(i).BackColor = clrParametryTloEdit
            arrLabelM_value(i).Font = Font1
            arrLabelM_value(i).Size = New System.Drawing.Size(40, 40)
            arrLabelM_value(i).Location = New System.Drawing.Point(123, 5)
            arrLabelM_value(i).BeepON = True
            arrLabelM_value(i).TransparentBackground = False
            arrLabelCaption(i).Controls.Add(arrLabelM_value(i))
            AddHandler arrLabelM_value(i).MouseUp, AddressOf Me.ClickValue

            arrButtonOnOff(i) = New clsButton
            arrButtonOnOff(i).Name = "arrButtonOnOff " & i
            arrButtonOnOff(i).Location = New System.Drawing.Point(177, 2)
            arrButtonOnOff(i).Size = New System.Drawing.Size(46, 46)
            arrButtonOnOff(i).IMG_Active = clsResources.getBitmap("frm_Dryer_turnoff_Down")
            arrButtonOnOff(i).IMG_Normal = clsResources.getBitmap("frm_Dryer_turnoff_Up")
            arrButtonOnOff(i).IMG_Disabled = clsResources.getBitmap("frm_Dryer_turnoff_Up")
            arrButtonOnOff(i).Monostable = False
            arrLabelCaption(i).Controls.Add(arrButtonOnOff(i))
            AddHandler arrButtonOnOff(i).MouseUp, AddressOf Me.ClickTimeOn

        Next i


        ''------------------------------------------------------------------------------------
        '-----Przyciski przesuwania
        arrScrollTimeUp = New clsButton
        arrScrollTimeUp.Name = "arrScrollTimeUp " & 51
        arrScrollTimeUp.Size = New System.Drawing.Size(50, 50)
        arrScrollTimeUp.Location = New System.Drawing.Point(5, 36)
        arrScrollTimeUp.IMG_Normal = clsResources.getBitmap("btn_50x50_up_Down")
        arrScrollTimeUp.IMG_Normal_over = clsResources.getBitmap("btn_50x50_up_press")
        arrScrollTimeUp.IMG_Disabled = clsResources.getBitmap("btn_50x50_up_Disabled")
        Me.Controls.Add(arrScrollTimeUp)
        AddHandler arrScrollTimeUp.MouseUp, AddressOf Me.ClickScrollUp

        arrScrollTimeDown = New clsButton
        arrScrollTimeDown.Name = "arrScrollTimeDown " & 51
        arrScrollTimeDown.Size = New System.Drawing.Size(50, 50)
        arrScrollTimeDown.Location = New System.Drawing.Point(5, 244)
        arrScrollTimeDown.IMG_Normal = clsResources.getBitmap("btn_50x50_down_Down")
        arrScrollTimeDown.IMG_Normal_over = clsResources.getBitmap("btn_50x50_down_press")
        arrScrollTimeDown.IMG_Disabled = clsResources.getBitmap("btn_50x50_down_Disabled")
        Me.Controls.Add(arrScrollTimeDown)
        AddHandler arrScrollTimeDown.MouseUp, AddressOf Me.ClickScrollDown

        ''------------------------------------------------------------------------------------
        '-----Parametry zggodnie z opisamy----
        For i = 5 To 7
            '-----Etykiety nazwy parametrów
            arrLabelCaption(i) = New clsLabel2
            arrLabelCaption(i).Name = "controlParameters " & i
            arrLabelCaption(i).Text = "parametr " & i
            arrLabelCaption(i).TextMarginLeft = 13
            arrLabelCaption(i).TextAlign = clsLabel2.TextAlignType.MiddleLeft
            arrLabelCaption(i).BackColor = clrParametryTloEdit
            arrLabelCaption(i).Font = Font1
            arrLabelCaption(i).Size = New System.Drawing.Size(335, 50)
            arrLabelCaption(i).Location = New System.Drawing.Point(299, 36 + 52 * (i - 5))
            arrLabelCaption(i).BackgroundImg = clsResources.getBitmap("field_335x50_2")
            arrLabelCaption(i).BeepON = True
            Me.Controls.Add(arrLabelCaption(i))
            AddHandler arrLabelCaption(i).MouseUp, AddressOf Me.ClickLabel

            '-----Etykiety wartości parametrów
            arrLabelH_value(i) = New clsLabel2
            arrLabelH_value(i).Name = "arrLabelH_value " & i
            arrLabelH_value(i).Text = "h " & i
            arrLabelH_value(i).TextAlign = clsLabel2.TextAlignType.MiddleCenter
            arrLabelH_value(i).BackColor = clrParametryTloEdit
            arrLabelH_value(i).Font = Font1
            arrLabelH_value(i).Size = New System.Drawing.Size(40, 40)
            arrLabelH_value(i).Location = New System.Drawing.Point(231, 5)
            arrLabelH_value(i).BeepON = True
            arrLabelH_value(i).TransparentBackground = False
            arrLabelCaption(i).Controls.Add(arrLabelH_value(i))
            AddHandler arrLabelH_value(i).MouseUp, AddressOf Me.ClickValue

            arrLabelM_value(i) = New clsLabel2
            arrLabelM_value(i).Name = "arrLabelM_value " & i
            arrLabelM_value(i).Text = "m " & i
            arrLabelM_value(i).TextAlign = clsLabel2.TextAlignType.MiddleCenter
            arrLabelM_value(i).BackColor = clrParametryTloEdit
            arrLabelM_value(i).Font = Font1
            arrLabelM_value(i).Size = New System.Drawing.Size(40, 40)
            arrLabelM_value(i).Location = New System.Drawing.Point(290, 5)
            arrLabelM_value(i).BeepON = True
            arrLabelM_value(i).TransparentBackground = False
            arrLabelCaption(i).Controls.Add(arrLabelM_value(i))
            AddHandler arrLabelM_value(i).MouseUp, AddressOf Me.ClickValue

        Next i
        ' Row 5 is hidden. Zeroing moves to the top position at y 36 and measuring sits below it
        ' at y 88.
        arrLabelCaption(5).Visible = False
        arrLabelCaption(7).Location = New System.Drawing.Point(299, 36)
        arrLabelCaption(6).Location = New System.Drawing.Point(299, 88)

        ' Swatch names end in 21 and 22, which choose their hints; FormReload paints them in the
        ' measuring and zeroing colours.
        arrColorValue(0) = New clsLabel2
        arrColorValue(0).Name = "arrColorValue " & 21
        arrColorValue(0).BackColor = Color.Gainsboro
        arrColorValue(0).Size = New System.Drawing.Size(5, 40)
        arrColorValue(0).Location = New System.Drawing.Point(5, 5)
        arrColorValue(0).BeepON = True
        arrLabelCaption(6).Controls.Add(arrColorValue(0))
        AddHandler arrColorValue(0).MouseUp, AddressOf Me.ClickLabel

        arrColorValue(1) = New clsLabel2
        arrColorValue(1).Name = "arrColorValue " & 22
        arrColorValue(1).BackColor = Color.Gainsboro
        arrColorValue(1).Size = New System.Drawing.Size(5, 40)
        arrColorValue(1).Location = New System.Drawing.Point(5, 5)
        arrColorValue(1).BeepON = True
        arrLabelCaption(7).Controls.Add(arrColorValue(1))
        AddHandler arrColorValue(1).MouseUp, AddressOf Me.ClickLabel


        ''------------------------------------------------------------------------------------
        '---memory button
        For i = 0 To 3
            '-----Etykiety nazwy parametrów
            arrButtonMemory(i) = New clsButton
            arrButtonMemory(i).Name = "arrButtonMemory " & i
            ' Index is what ClickMemory reads to pick memory Index + 1.
            arrButtonMemory(i).Index = i
            arrButtonMemory(i).Text = "M" & i + 1
            arrButtonMemory(i).Font = Font1
            arrButtonMemory(i).Size = New System.Drawing.Size(50, 50)
            arrButtonMemory(i).IMG_Active = clsResources.getBitmap("btn_50x50_Down")
            arrButtonMemory(i).IMG_Normal = clsResources.getBitmap("btn_50x50_Up")
            arrButtonMemory(i).IMG_Disabled = clsResources.getBitmap("btn_50x50_Disabled")
            arrButtonMemory(i).Monostable = False
            Me.Controls.Add(arrButtonMemory(i))
            AddHandler arrButtonMemory(i).MouseUp, AddressOf Me.ClickMemory
        Next i

        ' Memory buttons form a 2x2 grid at x 420/474 and y 192/244.
        arrButtonMemory(0).Location = New System.Drawing.Point(420, 192)
        arrButtonMemory(0).Refresh()
        arrButtonMemory(1).Location = New System.Drawing.Point(474, 192)
        arrButtonMemory(1).Refresh()
        arrButtonMemory(2).Location = New System.Drawing.Point(420, 244)
        arrButtonMemory(2).Refresh()
        arrButtonMemory(3).Location = New System.Drawing.Point(474, 244)
        arrButtonMemory(3).Refresh()

        '------------------------------------------------------------------------------------
        '-----Linia wizualizacja cyklu
        lblCycleBar = New clsLabel2
        lblCycleBar.Name = "lblCycleBar " & 30
        ' A width of 629 gives DrawCycle and Draw24hours a usable length of 618 px. The suffix 30
        ' in the name picks the bar's hint.
        lblCycleBar.Size = New System.Drawing.Size(629, 50)
        lblCycleBar.Location = New System.Drawing.Point(5, 300)
        lblCycleBar.BackgroundImg = clsResources.getBitmap("field_629x50")
        Me.Controls.Add(lblCycleBar)
        AddHandler lblCycleBar.MouseUp, AddressOf Me.ClickLabel
        lblCycleBar.SendToBack()

    End Sub
#End Region

#Region "Keyboard event"

    ''' <summary>
    ''' Receives keys first because KeyPreview is set. Print Screen saves a screenshot with the
    ''' "pendrive" target.
    ''' </summary>
    Private Sub frmMain_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown


        Dim key As System.Windows.Forms.Keys = e.KeyCode
        Select Case key

            Case System.Windows.Forms.Keys.Snapshot ' print screen

                SnapShot("pendrive", Nothing)

        End Select

    End Sub
#End Region
End Class
