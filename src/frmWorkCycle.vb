' Edits four stored cyclic work-cycle memories, M1 to M4, and saves them to one database record
' together with the selected memory index. Each memory holds a full cycle time, a measurement
' time, a zeroing time and an end time. ShowDialog loads the record into the working arrays and
' copies them into the _start arrays, draws the 24-hour axis once, then calls FormReload. Value
' edits, memory selection, the first-cycle toggle and a successful save all finish in FormReload,
' which normalises the arrays, refills the labels, marks changes in red and redraws the cycle bar.
' Changes are found by comparing the working arrays with the _start copies; bolChange then enables
' Save and makes FormClose ask whether to save.
Partial Public Class frmWorkCycle

    'formularz - kontrolki
    Private strFormTitle As String  'tytu³ formularza

    ''' <summary>
    ''' Recomputed on every FormReload by CheckParameterChange; it enables btnSave and makes
    ''' FormClose ask before closing.
    ''' </summary>
    Private bolChange As Boolean 'czy by³a jakakolwiek zmiana
    '---------------------------------------
    Private arrCyclicFullCycleTime(4) As Integer 'zakres: 1-4 !!!!!!!!!!!!!!!!!!!!!!!!!
    Private arrCyclicMeasurmentTime(4) As Integer 'zakres: 1-4 !!!!!!!!!!!!!!!!!!!!!!!!!
    Private arrZeroingTime_cyclic(4) As Integer 'zakres: 1-4 !!!!!!!!!!!!!!!!!!!!!!!!!
    ''' <summary>
    ''' Only the hour and minute of these dates are shown, compared and used for the drawing shift;
    ''' ValueUpdate stamps them with today's date.
    ''' </summary>
    Private arrDCyclicFullCycleTimeEnd(4) As Date
    '---------------------------------------
    Private arrCyclicFullCycleTime_start(4) As Integer 'wartoœæ pocz¹kowa na wypadek anulacji: zakres: 1-4 !!!!!!!!!!!!!!!!!!!!!!!!!
    Private arrCyclicMeasurmentTime_start(4) As Integer 'wartoœæ pocz¹kowa na wypadek anulacji: zakres: 1-4 !!!!!!!!!!!!!!!!!!!!!!!!!
    Private arrZeroingTime_cyclic_start(4) As Integer 'wartoœæ pocz¹kowa na wypadek anulacji: zakres: 1-4 !!!!!!!!!!!!!!!!!!!!!!!!!
    Private arrDCyclicFullCycleTimeEnd_start(4) As Date 'wartoœæ pocz¹kowa na wypadek anulacji
    '---------------------------------------

    Private DCyclicSwitch_start As Boolean 'D: Zezwolenie na za³¹czenie cyklu cyklicznego po pierwszym cyklu

    ''' <summary>
    ''' Holds the selected memory number 1..4 as a string and is used directly as an index into the
    ''' 1..4 arrays through implicit conversion. It is set by LoadTimeCyclic from the database and
    ''' by ClickMemory from the button index plus one.
    ''' </summary>
    Private intMemoryIndex As String 'numer aktualnej pamiêci
    Private intMemoryIndex_start As String 'numer aktualnej pamiêci na wypadek anulacji


    Private btnSave As mGraphicButton
    Private lblInfo As clsLabel2

    Private btnFirstCycleSwitch As clsButton
    Private lblLabelH As clsLabel2 'opis lblLabelH
    Private lblLabelM As clsLabel2 'opis lblLabelM
    Private arrLabelCaption(3) As clsLabel2
    Private arrLabelH_value(3) As clsLabel2
    Private arrLabelM_value(3) As clsLabel2
    Private lblCycleBar As clsLabel2
    Private arrButtonMemory(3) As clsButton
    Private arrColorValue(1) As clsLabel2

    'Font
    Private Font1 As New Font("Arial", 17, FontStyle.Regular)
    Private Font2 As New Font("Arial", 12, FontStyle.Regular)
    Private Font4 As New Font("Arial", 10, FontStyle.Regular)
    Private clrParametryTlo As Color = Color.FromArgb(170, 170, 170)
    Private clrParametryTloEdit As Color = Color.FromArgb(214, 220, 221)
    Private clrZeroing As Color = Color.DodgerBlue
    Private clrMeasurement As Color = Color.MediumSpringGreen
    Private clrStandBy As Color = Color.MistyRose

    ''' <summary>
    ''' Re-entry guard for FormReload, so that events raised while labels and buttons are being
    ''' updated cannot start a second reload.
    ''' </summary>
    Private bolReloading As Boolean

    ''' <summary>
    ''' The form is built entirely in code by CreateForm. KeyPreview is set so that frmMain_KeyDown
    ''' sees key presses even when a child control has focus.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call.
        Me.SuspendLayout()
        ' Fixed 640x430 layout; every coordinate in CreateForm and the button positions in
        ' FormReload assume this size.
        Me.Size = New System.Drawing.Size(640, 430)
        Me.Location = New System.Drawing.Point(0, 50)
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(140, Byte), Integer), CType(CType(174, Byte), Integer), CType(CType(198, Byte), Integer))
        '----- KeyUp, KeuDown, KeyPress -----
        Me.KeyPreview = True
        '----- KeyUp, KeuDown, KeyPress -----
        Call CreateForm()
    End Sub

    ''' <summary>
    ''' Builds one plain coloured label used both for the timeline axis and for the phase blocks.
    ''' The shared name "CycleBar_element" lets ControlClear find these labels, and it makes
    ''' GetLabelInfo show the cycle bar's help text (id 30) when any of them is clicked.
    ''' </summary>
    Private Function CreateField(ByVal intLeft As Integer, ByVal intTop As Integer, ByVal intWidht As Integer, ByVal intHeight As Integer, ByVal colColor As Color, ByVal strText As String) As Control
        Dim lblField As New clsLabel2
        lblField.Name = "CycleBar_element"
        lblField.BackColor = colColor
        lblField.Text = strText
        lblField.Font = Font4
        lblField.TransparentBackground = False
        lblField.TextAlign = clsLabel2.TextAlignType.MiddleCenter
        lblField.Size = New Size(intWidht, intHeight)
        lblField.Location = New Point(intLeft, intTop)
        AddHandler lblField.MouseUp, AddressOf ClickLabel
        Return lblField
    End Function 'CreateField - metoda

    ''' <summary>
    ''' Draws the time axis under the cycle bar once, as form-level controls. The bar spans 1500
    ''' minutes (25 hours), so one hour is 60*dblKoefX pixels. With a 629-pixel bar, dbbWidth = 618,
    ''' dblKoefX = 0.412 and an hour is about 24.7 pixels.
    ''' </summary>
    Private Sub Draw24hours()
        Dim dbbWidth As Integer
        Dim dblKoefX As Single
        Dim lblField As Control
        Dim i As Integer

        ' Leaves a margin inside the bar; the drawing starts 5 pixels in, and DrawCycle uses the
        ' same width and the same 5-pixel offset so the phases line up with the ticks.
        dbbWidth = lblCycleBar.Width - 11 'margines
        dblKoefX = dbbWidth / 1500

        ' 25 ticks, i = 0..24. Tick 24 is labelled "00" again, so the axis shows midnight to the
        ' next midnight plus one hour.
        For i = 0 To 24
            ' Hour caption under the bar. The extra +1 pixel centres the text slightly right of
            ' the tick. Example: i = 1 gives 5+5+24.72+1 = 35.72, which rounds to 36 on conversion
            ' to the Integer parameter.
            lblField = CreateField(lblCycleBar.Left + 5 + i * 60 * dblKoefX + 1, lblCycleBar.Top + lblCycleBar.Height + 10, 20, 11, Color.FromArgb(140, 174, 198), Format(IIf(i = 24, 0, i), "#00"))
            Me.Controls.Add(lblField)
            ' Thin 1-pixel horizontal line just below each hour caption.
            lblField = CreateField(lblCycleBar.Left + 5 + i * 60 * dblKoefX, lblCycleBar.Top + lblCycleBar.Height + 10 + 11, 20, 1, Color.Black, "")
            Me.Controls.Add(lblField)
            ' Vertical tick that starts 5 pixels above the bar's bottom edge and runs 26 pixels
            ' down, through the caption area.
            lblField = CreateField(lblCycleBar.Left + 5 + i * 60 * dblKoefX, lblCycleBar.Top + lblCycleBar.Height - 5, 1, 26, Color.Black, "")
            Me.Controls.Add(lblField)
        Next i
        ' Closing line at 1500*dblKoefX, the right end of the 25-hour span, running down from just
        ' inside the bar top.
        lblField = CreateField(lblCycleBar.Left + 5 + 1500 * dblKoefX, lblCycleBar.Top + 5, 1, 67, Color.Black, "")
        Me.Controls.Add(lblField)
    End Sub


    ''' <summary>
    ''' Walks the form's controls at close time and picks out the axis elements made by Draw24hours,
    ''' which are recognised by the name set in CreateField.
    ''' </summary>
    Private Sub ControlClear()
        'kasowanie tylko prostok¹ci
        Dim ctl As Control  ' kontrolka pomocnicza wybierana w Dim 
        ' The axis elements live in the form's Controls, while the phase blocks are children of
        ' lblCycleBar, so only form-level elements are matched here.
        For Each ctl In Controls ' dla wszystkich kontrolek w ramach Form1
            If InStr(ctl.Name, "CycleBar_element") > 0 Then
                ctl = Nothing
            End If
        Next
    End Sub 'ControlClear - metoda

    ''' <summary>
    ''' Draws the phases of the selected memory as coloured blocks inside lblCycleBar, in seconds,
    ''' across a 90000-second (25-hour) span that matches the axis. Each cycle draws zeroing, then
    ''' measurement, then standby, one after the other. Cycles repeat until a block would start past
    ''' the right edge or has to be clipped there.
    ''' </summary>
    Private Sub DrawCycle()

        Dim counter As Boolean = True

        Dim lblField As Control
        Dim intWidth As Integer
        Dim intKoefX As Single
        Dim intKoefX_5 As Single
        Dim intPrecision As Integer
        Dim intPrecision_5 As Integer
        Dim intFrom As Integer
        Dim intZeroing As Integer
        Dim intTo As Integer
        Dim intLenght As Integer
        Dim temp As Integer
        Dim shift As Integer

        Dim intFullCycleTime As Integer
        Dim intPhaseMeasurment As Integer
        Dim intPhaseZeroing As Integer
        Dim intPhaseStandBy As Integer
        Dim intMemoryIndex_local As Integer

        ' Same usable width and margin as in Draw24hours; intKoefX_5 converts seconds to pixels.
        ' Example: width 618 gives about 0.006867 pixels per second.
        intWidth = lblCycleBar.Width - 11 'margines
        intKoefX = CSng(intWidth / 1500)
        intKoefX_5 = CSng(intWidth / 90000) 'przeliczenie na sekundy

        temp = 0
        intTo = 40
        intZeroing = 40
        intLenght = 90000
        ' Number of cycles per 24 hours. Above 30 the blocks would be too thin, so the bar shows a
        ' single message field instead. Example: 2400 s gives 36, so the text is shown; 3600 s
        ' gives 24, so the blocks are drawn. Rounding is done by CInt.
        intMemoryIndex_local = CInt(86400 / arrCyclicFullCycleTime(intMemoryIndex))
        intFrom = 5 'temp
        ' Seconds from midnight to the end time (hour and minute only). Example: 06:30 gives 23400
        ' s.
        shift = arrDCyclicFullCycleTimeEnd(intMemoryIndex).Hour * 60 * 60 + arrDCyclicFullCycleTimeEnd(intMemoryIndex).Minute * 60

        intFullCycleTime = arrCyclicFullCycleTime(intMemoryIndex)
        intPhaseZeroing = arrZeroingTime_cyclic(intMemoryIndex)
        intPhaseMeasurment = arrCyclicMeasurmentTime(intMemoryIndex)
        ' Standby is whatever remains of the cycle. FormReload has already stretched the full
        ' cycle to at least zeroing plus measurement, so this is not negative.
        intPhaseStandBy = intFullCycleTime - intPhaseZeroing - intPhaseMeasurment


        '-------------------------------------------------------------

        lblCycleBar.SendToBack()
        ' Phase blocks are children of the bar, so clearing them here makes each redraw start
        ' fresh without touching the axis, which lives on the form.
        lblCycleBar.Controls.Clear()
        '-------------------------------------------------------------
        '-------------------------------------------------------------
        If intMemoryIndex_local > 30 Then
            lblField = CreateField(intFrom, 5, intWidth, intTo, Color.MistyRose, GlobalVariables.arrLang("frmWorkCycle_011"))
            lblCycleBar.Controls.Add(lblField)
            Exit Sub
        End If

        intMemoryIndex_local = 0
        counter = True

        ' With the first-cycle option on, a leading standby block as wide as the end-time offset
        ' is drawn, and every cycle starts after it. Example: a shift of 23400 s is about 161
        ' pixels. With the option off, cycles start at zero.
        If GlobalVariables.DCyclicSwitch = True Then 'jeœli pierwszy cykl jest szczególny, rysuj
            lblField = CreateField(intFrom, 5, CInt(shift * intKoefX_5), intTo, Color.MistyRose, "")
            lblCycleBar.Controls.Add(lblField)
        Else 'wyzerowanie przesuniêcia pierwszego cyklu
            shift = 0
        End If

        ' counter turns False as soon as a block is clipped at the right edge, which ends both the
        ' remaining phases of this cycle and the loop.
        Do 'pêtla rysuj¹ca faz¹

            If intPhaseZeroing > 0 And counter Then 'rysuj fazê
                ' Start of the zeroing block for cycle number intMemoryIndex_local, moved 40 s
                ' left by intZeroing. CInt applies to the seconds, and the Single product is
                ' rounded again when stored. Example: cycle 0 with no shift gives (0-40)*0.006867
                ' = -0.27, which rounds to 0.
                intFrom = CInt(shift + intMemoryIndex_local * intFullCycleTime - intZeroing) * intKoefX_5
                intPrecision = CInt(intPhaseZeroing * intKoefX_5 + 1)
                ' A block starting beyond the usable width ends the drawing without adding
                ' anything.
                If intFrom > intWidth Then Exit Do 'spr czy nie wychodzi poza obszar
                ' A block that overruns the right edge is cut to end exactly at intWidth, and this
                ' is treated as the last block.
                If intFrom + intPrecision > intWidth Then
                    intPrecision = intFrom + intPrecision - intWidth
                    intPrecision = intWidth - intFrom
                    counter = False
                End If
                ' The +5 matches the left margin used for the axis ticks.
                lblField = CreateField(intFrom + 5, 5, intPrecision, intTo, clrZeroing, "")
                lblCycleBar.Controls.Add(lblField)
            End If

            If intPhaseMeasurment > 0 And counter Then 'rysuj faze
                intFrom = CInt(shift + intMemoryIndex_local * intFullCycleTime + intPhaseZeroing - intZeroing) * intKoefX_5
                intPrecision = CInt(intPhaseMeasurment * intKoefX_5 + 1)
                If intFrom > intWidth Then Exit Do 'spr czy nie wychodzi poza obszar
                If intFrom + intPrecision > intWidth Then
                    intPrecision = intFrom + intPrecision - intWidth
                    intPrecision = intWidth - intFrom
                    counter = False
                End If
                lblField = CreateField(intFrom + 5, 5, intPrecision, intTo, clrMeasurement, "")
                lblCycleBar.Controls.Add(lblField)
            End If

            If intPhaseStandBy > 0 And counter Then 'rysuj faze
                intFrom = CInt(shift + intMemoryIndex_local * intFullCycleTime + intPhaseZeroing + intPhaseMeasurment - intZeroing) * intKoefX_5
                intPrecision = CInt(intPhaseStandBy * intKoefX_5 + 1)
                If intFrom > intWidth Then Exit Do 'spr czy nie wychodzi poza obszar
                If intFrom + intPrecision > intWidth Then
                    intPrecision = intFrom + intPrecision - intWidth
                    intPrecision = intWidth - intFrom
                    counter = False
                End If
                lblField = CreateField(intFrom + 5, 5, intPrecision, intTo, clrStandBy, "")
                lblCycleBar.Controls.Add(lblField)
            End If
            ' Next cycle: every start position moves right by one full cycle time.
            intMemoryIndex_local = intMemoryIndex_local + 1
        Loop While counter
    End Sub 'DrawCycle - metoda

    ''' <summary>
    ''' Central refresh called after every change. It sets captions, normalises all four memories,
    ''' shows the selected memory's values, recolours changed fields and redraws the bar. When the
    ''' cycle is running it greys out the editors.
    ''' </summary>
    Private Sub FormReload()
        Dim arrOut() As Integer

        ' Paired with the reset at the end; no other exit exists between the two, so the flag
        ' cannot stay set.
        If bolReloading Then Exit Sub
        bolReloading = True
        Me.SuspendLayout()

        ' Row 3 and the first-cycle button are hidden while they are rearranged and shown again at
        ' the end.
        arrLabelCaption(3).Visible = False
        btnFirstCycleSwitch.Visible = False

        arrLabelCaption(0).Text = GlobalVariables.arrLang("frmWorkCycle_001")
        arrLabelCaption(1).Text = GlobalVariables.arrLang("frmWorkCycle_002")
        arrLabelCaption(2).Text = GlobalVariables.arrLang("frmWorkCycle_003")
        arrLabelCaption(3).Text = GlobalVariables.arrLang("frmWorkCycle_004")

        lblLabelH.Text = "HH"
        lblLabelM.Text = "MM"

        arrColorValue(0).BackColor = clrMeasurement
        arrColorValue(1).BackColor = clrZeroing


        arrLabelH_value(0).BackColor = clrParametryTloEdit
        arrLabelM_value(0).BackColor = clrParametryTloEdit
        arrLabelH_value(1).BackColor = clrParametryTloEdit
        arrLabelM_value(1).BackColor = clrParametryTloEdit
        arrLabelH_value(2).BackColor = clrParametryTloEdit
        arrLabelM_value(2).BackColor = clrParametryTloEdit
        arrLabelH_value(3).BackColor = clrParametryTloEdit
        arrLabelM_value(3).BackColor = clrParametryTloEdit

        ' The button's caption and position follow the global first-cycle flag, which
        ' FirstCycleSwitch toggles directly.
        If GlobalVariables.DCyclicSwitch = True Then
            btnFirstCycleSwitch.Text = GlobalVariables.arrLang("frmWorkCycle_005")
            btnFirstCycleSwitch.Location = New Point(245, 207)
        Else
            btnFirstCycleSwitch.Text = GlobalVariables.arrLang("frmWorkCycle_006")
            btnFirstCycleSwitch.Location = New Point(351, 207)
        End If
        btnFirstCycleSwitch.Disabled = False

        For i As Integer = 0 To 3
            arrButtonMemory(i).ForeColor = Color.Black
            arrButtonMemory(i).Active = False
            arrButtonMemory(i).Disabled = False
        Next
        ' Memory buttons are 0-based, while intMemoryIndex is 1..4.
        arrButtonMemory(intMemoryIndex - 1).Active = True

        '======= je¿eli d³ugoœæ pomiaru jest za krótka ===============================
        For i As Integer = 1 To 4
            ' Normalisation runs for all four memories, not only the selected one, so a memory can
            ' be changed here without being edited. A measurement below CyclicBeforeStandbyTime is
            ' set to 60 s.
            If arrCyclicMeasurmentTime(i) < GlobalVariables.CyclicBeforeStandbyTime Then
                arrCyclicMeasurmentTime(i) = 60
            End If
            '======= je¿eli d³ugoœæ cyklu jest za krótka =================================
            If arrCyclicFullCycleTime(i) < (arrZeroingTime_cyclic(i) + arrCyclicMeasurmentTime(i)) Then
                ' The full cycle is stretched to hold zeroing plus measurement. Example: zeroing
                ' 900 s and measurement 3000 s with a full cycle of 3600 s give 3900 s. Such a
                ' change shows as red in CheckParameterChange.
                arrCyclicFullCycleTime(i) = arrZeroingTime_cyclic(i) + arrCyclicMeasurmentTime(i)
            End If
        Next

        'wstawianie wartoœci do kontrolek 
        arrOut = SecondToTime(arrCyclicFullCycleTime(intMemoryIndex))
        ' SecondToTime's result is read at index 1 for hours and index 2 for minutes.
        arrLabelH_value(0).Text = Format(arrOut(1), "#00")
        arrLabelM_value(0).Text = Format(arrOut(2), "#00")

        arrOut = SecondToTime(arrCyclicMeasurmentTime(intMemoryIndex))
        arrLabelH_value(1).Text = Format(arrOut(1), "#00")
        arrLabelM_value(1).Text = Format(arrOut(2), "#00")

        arrOut = SecondToTime(arrZeroingTime_cyclic(intMemoryIndex))
        arrLabelH_value(2).Text = Format(arrOut(1), "#00")
        arrLabelM_value(2).Text = Format(arrOut(2), "#00")

        arrLabelH_value(3).Text = Format(arrDCyclicFullCycleTimeEnd(intMemoryIndex).Hour, "#00")
        arrLabelM_value(3).Text = Format(arrDCyclicFullCycleTimeEnd(intMemoryIndex).Minute, "#00")
        '----------------------------


        CheckParameterChange()
        ' Must follow the normalisation above; DrawCycle reads the arrays directly and relies on
        ' standby not being negative.
        DrawCycle()


        ' Save is possible only when something differs from the values last loaded from the
        ' database.
        btnSave.Enabled = IIf(bolChange, True, False)
        btnSave.Left = 390
        btnSave.Visible = True
        'jeœli cykl jest pracuj¹cy, szare pola itd
        If WorkCycleEdit() = False Then
            ' Greyed value fields are recognised by their BackColor in ClickValue, which then
            ' shows help text instead of editing.
            For i As Integer = 0 To 3
                arrLabelH_value(i).BackColor = clrParametryTlo
                arrLabelM_value(i).BackColor = clrParametryTlo
                arrButtonMemory(i).Disabled = True
            Next
            btnFirstCycleSwitch.Disabled = True
        End If
        '----------------------------

        'zresetowanie napisu w statusbar.text
        If GlobalVariables.StatusBar.Text <> strFormTitle Then GlobalVariables.StatusBar.Text = strFormTitle
        '----------------------------

        Me.TopMost = True

        ' TopMost and BringToFront keep this dialog above the main screen after each reload.
        Me.BringToFront()
        arrLabelCaption(3).Visible = True
        btnFirstCycleSwitch.Visible = True


        Me.ResumeLayout()
        bolReloading = False
    End Sub

    ''' <summary>
    ''' Editing is refused while a cycle is running. Because And binds tighter than Or,
    ''' DelayedCyclic mode always refuses, whatever the phase. Cyclic mode refuses unless the phase
    ''' is WaitForStart. Every other mode allows editing.
    ''' </summary>
    Private Function WorkCycleEdit() As Boolean
        If (GlobalVariables.WorkMode = Constans.Work_Mode.DelayedCyclic) Or (GlobalVariables.WorkMode = Constans.Work_Mode.Cyclic) And Not (GlobalVariables.CyclicPhase = Constans.Cyclic.WaitForStart) Then
            WorkCycleEdit = False
        Else
            WorkCycleEdit = True
        End If
    End Function

    ''' <summary>
    ''' Nowy czas cyklu - rozszerzenie
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CheckParameterChange()
        'Sprawdza czy aktualizowaæ tekst, sprawdza czy wartoœæ taka sama jak poprzednia
        Dim bolMemoryRedik(4) As Boolean

        ' Red marks a field or memory button whose value differs from the copy taken at the last
        ' load. Any difference, including the first-cycle flag, sets bolChange.
        bolChange = False

        If arrCyclicFullCycleTime(intMemoryIndex) <> arrCyclicFullCycleTime_start(intMemoryIndex) Then
            arrLabelH_value(0).ForeColor = Color.Red
            arrLabelM_value(0).ForeColor = Color.Red
            bolChange = True
        Else
            arrLabelH_value(0).ForeColor = Color.Black
            arrLabelM_value(0).ForeColor = Color.Black
        End If

        If arrCyclicMeasurmentTime(intMemoryIndex) <> arrCyclicMeasurmentTime_start(intMemoryIndex) Then
            arrLabelH_value(1).ForeColor = Color.Red
            arrLabelM_value(1).ForeColor = Color.Red
            bolChange = True
        Else
            arrLabelH_value(1).ForeColor = Color.Black
            arrLabelM_value(1).ForeColor = Color.Black
        End If

        If arrZeroingTime_cyclic(intMemoryIndex) <> arrZeroingTime_cyclic_start(intMemoryIndex) Then
            arrLabelH_value(2).ForeColor = Color.Red
            arrLabelM_value(2).ForeColor = Color.Red
            bolChange = True
        Else
            arrLabelH_value(2).ForeColor = Color.Black
            arrLabelM_value(2).ForeColor = Color.Black
        End If

        ' Only hour and minute are compared, because the working value carries today's date from
        ' ValueUpdate while the loaded one may carry another date.
        If (arrDCyclicFullCycleTimeEnd(intMemoryIndex).Hour <> arrDCyclicFullCycleTimeEnd_start(intMemoryIndex).Hour) Or (arrDCyclicFullCycleTimeEnd(intMemoryIndex).Minute <> arrDCyclicFullCycleTimeEnd_start(intMemoryIndex).Minute) Then
            arrLabelH_value(3).ForeColor = Color.Red
            arrLabelM_value(3).ForeColor = Color.Red
            bolChange = True
        Else
            arrLabelH_value(3).ForeColor = Color.Black
            arrLabelM_value(3).ForeColor = Color.Black
        End If

        'ustawienie koloru pamiêci 
        For i As Integer = 1 To 4

            ' All four memories are checked so that a memory button turns red even when it is not
            ' the one being shown.
            If arrCyclicFullCycleTime(i) <> arrCyclicFullCycleTime_start(i) Then
                bolMemoryRedik(i) = True
            End If

            If arrCyclicMeasurmentTime(i) <> arrCyclicMeasurmentTime_start(i) Then
                bolMemoryRedik(i) = True
            End If

            If arrZeroingTime_cyclic(i) <> arrZeroingTime_cyclic_start(i) Then
                bolMemoryRedik(i) = True
            End If

            If (arrDCyclicFullCycleTimeEnd(i).Hour <> arrDCyclicFullCycleTimeEnd_start(i).Hour) Or (arrDCyclicFullCycleTimeEnd(i).Minute <> arrDCyclicFullCycleTimeEnd_start(i).Minute) Then
                bolMemoryRedik(i) = True
            End If

            If bolMemoryRedik(i) Then
                arrButtonMemory(i - 1).ForeColor = Color.Red
                bolChange = True
            Else
                arrButtonMemory(i - 1).ForeColor = Color.Black
            End If

        Next
        '-------------------

        If DCyclicSwitch_start <> GlobalVariables.DCyclicSwitch Then
            ' The first-cycle flag is compared with the value captured in ShowDialog or after the
            ' last successful save.
            btnFirstCycleSwitch.ForeColor = Color.Red
            bolChange = True
        Else
            btnFirstCycleSwitch.ForeColor = Color.Black
        End If

    End Sub

    ''' <summary>
    ''' Toggles the global flag immediately rather than a local copy; FormClose restores it from
    ''' DCyclicSwitch_start if the user discards changes.
    ''' </summary>
    Private Sub FirstCycleSwitch(ByVal sender As Object, ByVal e As System.EventArgs)
        GlobalVariables.DCyclicSwitch = Not GlobalVariables.DCyclicSwitch
        Call FormReload()
    End Sub


    ''' <summary>
    ''' Aktualizacja wartoœci
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ValueUpdate()
        ' Reads all four value rows of the selected memory back from their label texts. That is
        ' why ClickValue writes the keypad result into the label first.
        Dim intFullCycleTime_local As Integer
        Dim intPhaseMeasurment_local As Integer
        Dim intPhaseZeroing_local As Integer
        Dim dbdFullCyceTimeEnd_local As Date

        ' Val parses the two-digit label text; TimeToSecond is given hours, minutes and zero
        ' seconds.
        intFullCycleTime_local = TimeToSecond(Val(arrLabelH_value(0).Text), Val(arrLabelM_value(0).Text), 0)
        intPhaseMeasurment_local = TimeToSecond(Val(arrLabelH_value(1).Text), Val(arrLabelM_value(1).Text), 0)
        intPhaseZeroing_local = TimeToSecond(Val(arrLabelH_value(2).Text), Val(arrLabelM_value(2).Text), 0)
        ' The end time keeps only hour and minute, on today's date. The keypad limits the minute
        ' of this row to 59 and the hour to 23.
        dbdFullCyceTimeEnd_local = New Date(Date.Now.Year, Date.Now.Month, Date.Now.Day, Val(arrLabelH_value(3).Text), Val(arrLabelM_value(3).Text), 0)
        lblInfo.Text = ""

        ' Only the selected memory is written; the other three keep their values.
        arrCyclicFullCycleTime(intMemoryIndex) = intFullCycleTime_local
        arrCyclicMeasurmentTime(intMemoryIndex) = intPhaseMeasurment_local
        arrZeroingTime_cyclic(intMemoryIndex) = intPhaseZeroing_local
        arrDCyclicFullCycleTimeEnd(intMemoryIndex) = dbdFullCyceTimeEnd_local
    End Sub 'ValueUpdate - metoda

    ''' <summary>
    ''' Sprawdza czy opcjonalnie czas po³¹czony jest z czasem bezczynnoœci
    ''' </summary>
    ''' <remarks></remarks>
    Private Function ParametersCheck() As Boolean
        ' Runs two plausibility checks over all four memories before saving. For each, it lists
        ' the affected memories and asks Yes/No. Yes clamps the values, No returns False so the
        ' caller does not save, and any other answer goes on unchanged. The function returns True
        ' only when both checks are passed.
        Dim bolMemoryRedik(4) As Boolean
        Dim bolRedik As Boolean
        Dim strRedik As String
        Dim frmMessageBox As mDecisionWindow


        ' The default result is False, so a No answer at either check aborts saving.
        ParametersCheck = False

        bolRedik = False
        strRedik = ""
        bolRedik = False
        For i As Integer = 1 To 4
            bolMemoryRedik(i) = False ' zerowanie tymczasowe odniesie siê do wniesienia napisu tylko raz (w pêtli)
            ' First check: a measurement longer than Zero2ZeroTime. The per-memory flags record
            ' which memories to list in the message.
            If arrCyclicMeasurmentTime(i) > GlobalVariables.Zero2ZeroTime Then
                bolRedik = True
                bolMemoryRedik(i) = True
            End If
        Next

        'stworzenie napisu 
        'strRedik 
        If bolRedik Then

            ' The message gives the limit in minutes, then the list of memories.
            strRedik = GlobalVariables.arrLang("frmWorkCycle_007") & " " & (GlobalVariables.Zero2ZeroTime / 60).ToString() & "min." & vbCrLf & GlobalVariables.arrLang("frmWorkCycle_010") & ": "
            For i As Integer = 1 To 4
                strRedik = strRedik & IIf(bolMemoryRedik(i), "M" & i & ", ", "")
            Next i
            ' Removes the trailing ", " and ends with a period. Example: memories 2 and 4 give
            ' "M2, M4.".
            strRedik = Microsoft.VisualBasic.Left(strRedik, strRedik.Length - 2) & "."
            frmMessageBox = New mDecisionWindow(cDecisionWindow.YES_NO, cDecisionIco.EXCLAMATION, strFormTitle, strRedik & vbCrLf & GlobalVariables.arrLang("frmWorkCycle_009"), False, clsLabel2.TextAlignType.MiddleCenter, Nothing, Nothing)
            frmMessageBox.ShowDialog()
            frmMessageBox.Dispose()
            ' The answer is read from GlobalVariables.YesNoCancel after the dialog has been closed
            ' and disposed.
            Select Case GlobalVariables.YesNoCancel
                Case Constans.Answer.YES
                    For i As Integer = 1 To 4
                        If arrCyclicMeasurmentTime(i) > GlobalVariables.Zero2ZeroTime Then
                            arrCyclicMeasurmentTime(i) = GlobalVariables.Zero2ZeroTime
                        End If
                    Next i
                ' No cancels the whole save; the arrays are left as they are.
                Case Constans.Answer.NO
                    Exit Function
                ' Cancel is not offered by a YES_NO window; if it were returned, nothing is
                ' clamped and the second check still runs.
                Case Constans.Answer.CANCEL
            End Select
        End If

        '============================================================================

        'jeœli faza zeruj¹ca i pomiarowa jest d³u¿sza ni¿ ca³y okres cyklu

        bolRedik = False
        strRedik = ""
        bolRedik = False
        For i As Integer = 1 To 4
            bolMemoryRedik(i) = False ' zerowanie tymczasowe odniesie siê do wniesienia napisu tylko raz (w pêtli)
            ' Second check: zeroing plus measurement longer than the full cycle. It runs after any
            ' clamping from the first check, so a memory fixed there may no longer be listed here.
            If arrZeroingTime_cyclic(i) + arrCyclicMeasurmentTime(i) > arrCyclicFullCycleTime(i) Then
                bolMemoryRedik(i) = True
                bolRedik = True
            End If
        Next

        'stworzenie napisu 
        'strRedik 
        If bolRedik Then

            ' Built the same way as the first message, with the same trailing-separator trim.
            strRedik = GlobalVariables.arrLang("frmWorkCycle_008") & ". " & vbCrLf & GlobalVariables.arrLang("frmWorkCycle_010") & ": "
            For i As Integer = 1 To 4
                strRedik = strRedik & IIf(bolMemoryRedik(i), "M" & i & ", ", "")
            Next i
            strRedik = Microsoft.VisualBasic.Left(strRedik, strRedik.Length - 2) & "."
            frmMessageBox = New mDecisionWindow(cDecisionWindow.YES_NO, cDecisionIco.EXCLAMATION, strFormTitle, strRedik & vbCrLf & GlobalVariables.arrLang("frmWorkCycle_009"), False, clsLabel2.TextAlignType.MiddleCenter, Nothing, Nothing)
            frmMessageBox.ShowDialog()
            frmMessageBox.Dispose()
            Select Case GlobalVariables.YesNoCancel
                Case Constans.Answer.YES
                    For i As Integer = 1 To 4
                        If arrZeroingTime_cyclic(i) + arrCyclicMeasurmentTime(i) > arrCyclicFullCycleTime(i) Then
                            ' Yes shortens the measurement to fit the cycle. Example: full 3600 s
                            ' and zeroing 900 s give a measurement of 2700 s.
                            arrCyclicMeasurmentTime(i) = arrCyclicFullCycleTime(i) - arrZeroingTime_cyclic(i)
                        End If
                    Next i
                Case Constans.Answer.NO
                    Exit Function
                Case Constans.Answer.CANCEL
            End Select
        End If


        '============================================================================

        Return True
    End Function

    ''' <summary>
    ''' Save - przycisk 'btnSave'
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub SaveData(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Nothing is written unless ParametersCheck returns True, that is, unless neither prompt
        ' was answered No.
        If ParametersCheck() Then SaveTime()
    End Sub 'SaveData - metoda

    ''' <summary>
    ''' Writes all four memories and the selected index into the record with T_ID=1. On success it
    ''' publishes the selected memory to GlobalVariables and reloads, so the _start copies match the
    ''' saved data and nothing stays red. Returns True only when the write succeeded.
    ''' </summary>
    Private Function SaveTime() As Boolean
        Dim bolRecordExist As Boolean
        Dim strFieldNameBezZnak As String = ""
        Dim strFieldValueBezZnak As String = ""
        Dim bolValue As Boolean = False

        SaveTime = False

        ' Column names and values are built in two separate loops that must keep the same order
        ' per memory: full time, measurement, zeroing, end time. Changing one loop without the
        ' other would store values under the wrong columns.
        For i As Integer = 1 To 4
            strFieldNameBezZnak = strFieldNameBezZnak & "T_CYCLIC_M" & i & "_FULL_TIME" & ", "
            strFieldNameBezZnak = strFieldNameBezZnak & "T_CYCLIC_M" & i & "_MEASURMENT_TIME" & ", "
            strFieldNameBezZnak = strFieldNameBezZnak & "T_CYCLIC_M" & i & "_ZEROING_TIME_CYCLIC" & ", "
            strFieldNameBezZnak = strFieldNameBezZnak & "T_CYCLIC_M" & i & "_FULL_CYCLE_TIME_END" & ", "
        Next

        For i As Integer = 1 To 4
            strFieldValueBezZnak = strFieldValueBezZnak & arrCyclicFullCycleTime(i) & ", "
            strFieldValueBezZnak = strFieldValueBezZnak & arrCyclicMeasurmentTime(i) & ", "
            strFieldValueBezZnak = strFieldValueBezZnak & arrZeroingTime_cyclic(i) & ", "
            ' The end date is quoted and turned into text by the default Date-to-String
            ' conversion, so its format follows the current culture settings.
            strFieldValueBezZnak = strFieldValueBezZnak & "'" & arrDCyclicFullCycleTimeEnd(i) & "', "
        Next

        ' Both lists end with ", " from their last item; removing the last two characters leaves
        ' clean comma-separated lists.
        strFieldNameBezZnak = Microsoft.VisualBasic.Left(strFieldNameBezZnak, Len(strFieldNameBezZnak) - 2)
        strFieldValueBezZnak = Microsoft.VisualBasic.Left(strFieldValueBezZnak, Len(strFieldValueBezZnak) - 2)
        ' The memory index is put in front of both lists so that its column and value stay paired.
        bolRecordExist = clsDataBase.mSaveRecord(clsDataBase.TableName.TimeCycle, "T_CYCLIC_MEMORY_INDEX" & ", " & strFieldNameBezZnak, intMemoryIndex & ", " & strFieldValueBezZnak, "T_ID=1")

        ' On failure the working arrays keep the user's edits, and bolChange stays as it was.
        If bolRecordExist = False Then
            lblInfo.Text = textPart(GlobalVariables.arrLang("txtSave_err"), lblInfo.Font, 322)
        Else
            ' Only the selected memory becomes the active cycle settings; the other memories are
            ' stored for later selection.
            GlobalVariables.CyclicFullCycleTime = arrCyclicFullCycleTime(intMemoryIndex)
            GlobalVariables.CyclicMeasurmentTime = arrCyclicMeasurmentTime(intMemoryIndex)
            GlobalVariables.CyclicZeroingTime = arrZeroingTime_cyclic(intMemoryIndex)
            GlobalVariables.DCyclicFullCycleTimeEnd = arrDCyclicFullCycleTimeEnd(intMemoryIndex)

            lblInfo.Text = textPart(GlobalVariables.arrLang("txtSave_ok"), lblInfo.Font, 322)
            DCyclicSwitch_start = GlobalVariables.DCyclicSwitch
            ' Reloading from the database refreshes the _start copies. FormReload then recomputes
            ' bolChange, which disables Save until the next edit.
            Call LoadTimeCyclic()
            Call FormReload()
            SaveTime = True
        End If
    End Function

    ''' <summary>
    ''' Plays a short beep on a left-button release only.
    ''' </summary>
    Private Sub ClickBeep(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If e.Button = MouseButtons.Left Then BeepShort()
    End Sub 'ClickBeep - metoda

    ''' <summary>
    ''' Shows the help text for the clicked control; the text depends only on the control's name,
    ''' through GetLabelInfo.
    ''' </summary>
    Private Sub ClickLabel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim strLabelName As String

        strLabelName = CType(sender, Control).Name
        lblInfo.Text = GetLabelInfo(strLabelName)

    End Sub 'ClickLabel - metoda

    ''' <summary>
    ''' Maps a control name to a language entry "frmWorkCycle_Info_&lt;id&gt;", where id is taken
    ''' from the last two characters of the name. Names built in CreateForm end in " 0".."3", " 11",
    ''' " 12", " 21", " 22" or " 30". Example: "arrLabelH_value 2" gives " 2", which is trimmed to
    ''' 2.
    ''' </summary>
    Private Function GetLabelInfo(ByVal strControlName As String, Optional ByVal bolTextPartLine As Boolean = True) As String

        Dim OutputString As String = "---"
        Dim intId As Integer
        Dim strLang As String


        ' Timeline elements carry no number in their name, so they are given a name ending in 30
        ' and share the cycle bar's help text.
        If InStr(strControlName, "CycleBar_element") > 0 Then
            strControlName = "costamcostam 30"
        End If

        ' Trim removes the space left by single-digit names. The result is then converted to
        ' Integer implicitly.
        intId = Trim(Microsoft.VisualBasic.Right(strControlName, 2))
        strLang = GlobalVariables.arrLang("frmWorkCycle_Info_" & intId)

        ' Entry 1 contains a placeholder that is filled with Zero2ZeroTime in minutes, the same
        ' limit that ParametersCheck enforces.
        If intId = 1 Then
            strLang = strLang.Replace("{Zero2ZeroTime}", (GlobalVariables.Zero2ZeroTime / 60).ToString())
        End If

        ' By default the text is wrapped by textPart to the 322-pixel info area; ClickValue asks
        ' for the raw text to use as the keypad's description.
        If bolTextPartLine Then
            OutputString = textPart(strLang, lblInfo.Font, 322)
            Return OutputString
        Else
            Return strLang
        End If

    End Function 'GetLabelInfo - metoda

    ''' <summary>
    ''' Selecting a memory only changes which memory is shown and edited; the arrays of all four
    ''' memories stay in place, so unsaved edits survive switching.
    ''' </summary>
    Private Sub ClickMemory(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim btnSender As clsButton

        If WorkCycleEdit() Then

            btnSender = CType(sender, clsButton)

            ' clsButton.Index is 0-based, set in CreateForm; memories are 1-based.
            intMemoryIndex = btnSender.Index + 1
            '----------------------------------------------------------
            FormReload()
        End If
    End Sub 'ClickMemory - metoda

    ''' <summary>
    ''' Edits one value field of the selected memory. The zeroing row cycles through fixed values;
    ''' the other rows open the numeric keypad. Every path that passes the greyed-field check ends
    ''' in FormReload, which redisplays the arrays.
    ''' </summary>
    Private Sub ClickValue(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)


        Dim lblSender As clsLabel2
        Dim strName As String
        Dim strNumberString As String
        Dim strCaption As String
        Dim NumKbdSet As NumKbdResult


        lblSender = Nothing
        NumKbdSet = New NumKbdResult

        If WorkCycleEdit() Then

            Dim intHour As Integer
            Dim intMinute As Integer
            Dim intSecond As Integer

            lblSender = CType(sender, clsLabel2)
            strName = lblSender.Name
            ' Row number 0..3, taken from the last two characters of the label name, as in
            ' GetLabelInfo.
            strNumberString = Val(Microsoft.VisualBasic.Right(strName, 2))


            strCaption = GetLabelInfo(strName, False)
            lblInfo.Text = ""


            NumKbdSet.canceled = True

            ' A greyed field means editing is locked, so the click shows help text instead.
            If lblSender.BackColor = clrParametryTlo Then
                Call ClickLabel(sender, e)
                Exit Sub
            End If

            ' Row 2 (zeroing) cycles 5, 10, 15 minutes and back to 5; any other stored value
            ' becomes 5 minutes. The array is changed directly, so ValueUpdate is not needed, and
            ' canceled stays True.
            If strNumberString = 2 Then
                Select Case arrZeroingTime_cyclic(intMemoryIndex)
                    Case 5 * 60
                        arrZeroingTime_cyclic(intMemoryIndex) = 10 * 60
                    Case 10 * 60
                        arrZeroingTime_cyclic(intMemoryIndex) = 15 * 60
                    Case 15 * 60
                        arrZeroingTime_cyclic(intMemoryIndex) = 5 * 60
                    Case Else
                        arrZeroingTime_cyclic(intMemoryIndex) = 5 * 60
                End Select
            Else
                If InStr(strName, "LabelH") > 0 Then ' Godziny
                    ' Hours are limited to 0..23 and minutes to 0..60 by the keypad, or 0..59 for the
                    ' end time.
                    NumKbdSet = frmKeybordNum.EditNumber(lblSender.Text.ToString(), 0, 23, arrLabelCaption(strNumberString).Text, "h", "", True, True, strCaption)
                ElseIf InStr(strName, "LabelM") > 0 Then ' Minuty
                    ' Durations accept 60 minutes, while the end-time row (3) is a clock time
                    ' limited to 59.
                    NumKbdSet = frmKeybordNum.EditNumber(lblSender.Text.ToString(), 0, IIf(strNumberString = 3, 59, 60), arrLabelCaption(strNumberString).Text, "min", "", True, True, strCaption)
                End If
            End If

            ' canceled was preset to True, so a click on neither an H nor an M label, or a
            ' cancelled keypad, changes nothing.
            If Not NumKbdSet.canceled Then
                lblSender.Text = NumKbdSet.number
                ' The new text must already be in the label, because ValueUpdate reads every row
                ' of the selected memory back from the labels.
                Call ValueUpdate()
                '----------------------
            End If

            '----------------------

            Call FormReload()
        End If
    End Sub 'ClickValue - metoda


    ''' <summary>
    ''' Close button handler. With unsaved changes it asks Yes/No/Cancel. Yes saves, and stays open
    ''' if the check is refused or the write fails. No drops the changes. Cancel stays open.
    ''' </summary>
    Public Sub FormClose(ByVal sender As Object, ByVal e As EventArgs)
        If bolChange = True Then
            Dim mMessage As New mDecisionWindow(cDecisionWindow.YES_NO_CANCEL, cDecisionIco.EXCLAMATION, strFormTitle, GlobalVariables.arrLang("frmUserPar_025"), False, clsLabel2.TextAlignType.MiddleCenter, Nothing, Nothing)
            Dim bolAnswerSave As Boolean

            mMessage.ShowDialog()
            mMessage.Dispose()

            Select Case GlobalVariables.YesNoCancel
                Case Constans.Answer.YES

                    ' Answering No in ParametersCheck keeps the form open with the edits intact.
                    If ParametersCheck() = False Then Exit Sub

                    bolAnswerSave = SaveTime()
                    If Not bolAnswerSave Then
                        mMessage = New mDecisionWindow(cDecisionWindow.MESSAGE_BOX, cDecisionIco.EXCLAMATION, strFormTitle, GlobalVariables.arrLang("txtSave_err"), False, clsLabel2.TextAlignType.MiddleCenter, Nothing, Nothing)
                        mMessage.ShowDialog()
                        mMessage.Dispose()
                        Exit Sub
                    End If

                Case Constans.Answer.NO

                    ' Array edits exist only in this form and are dropped with it, but the
                    ' first-cycle flag was toggled in GlobalVariables, so it is restored here.
                    GlobalVariables.DCyclicSwitch = DCyclicSwitch_start
                Case Constans.Answer.CANCEL
                    Exit Sub
            End Select
        End If

        ' Runs before Close, together with clearing the status bar text set in ShowDialog.
        ControlClear()          'usuñ wszystkie przyciski /UWAGA UWOLNIENIE ZASOBÓW !!!
        GlobalVariables.StatusBar.Text = ""
        Me.Close()          'zamknij Form1
    End Sub

    ''' <summary>
    ''' Fills the working arrays from the TimeCycle record and copies them into the _start arrays.
    ''' Those copies are the reference for change detection and the red marking.
    ''' </summary>
    Private Sub LoadTimeCyclic()
        Dim colOutput As Collection
        Dim i As Integer
        'ID=1
        colOutput = clsDataBase.mGetRecord(clsDataBase.TableName.TimeCycle, "*", "", "")
        'wczytaj dane

        intMemoryIndex = colOutput("T_CYCLIC_MEMORY_INDEX")
        ' Column values are converted with CInt, except the end time, which is assigned to a Date
        ' directly.
        intMemoryIndex_start = intMemoryIndex

        'Wpisywanie do tablicy danych 
        For i = 1 To 4
            arrCyclicFullCycleTime(i) = CInt(colOutput("T_CYCLIC_M" & i & "_FULL_TIME"))
            arrCyclicMeasurmentTime(i) = CInt(colOutput("T_CYCLIC_M" & i & "_MEASURMENT_TIME"))
            arrDCyclicFullCycleTimeEnd(i) = colOutput("T_CYCLIC_M" & i & "_FULL_CYCLE_TIME_END")
            arrZeroingTime_cyclic(i) = CInt(colOutput("T_CYCLIC_M" & i & "_ZEROING_TIME_CYCLIC"))
        Next

        ' Must run after the working arrays are filled, so that freshly loaded data is never
        ' flagged as changed.
        For i = 1 To 4
            arrCyclicFullCycleTime_start(i) = arrCyclicFullCycleTime(i)
            arrCyclicMeasurmentTime_start(i) = arrCyclicMeasurmentTime(i)
            arrZeroingTime_cyclic_start(i) = arrZeroingTime_cyclic(i)
            arrDCyclicFullCycleTimeEnd_start(i) = arrDCyclicFullCycleTimeEnd(i)
        Next
    End Sub 'LoadTimeCyclic - metoda

    ''' <summary>
    ''' Replaces the base ShowDialog so that loading and drawing happen before the modal loop. The
    ''' order matters: the flag baseline and the data come first, then the axis, then FormReload,
    ''' which needs both.
    ''' </summary>
    Public Shadows Sub ShowDialog()

        strFormTitle = GlobalVariables.arrLang("frmWorkCycle_000")
        GlobalVariables.StatusBar.Text = strFormTitle


        ' Baseline for the first-cycle flag, compared in CheckParameterChange and restored in
        ' FormClose.
        DCyclicSwitch_start = GlobalVariables.DCyclicSwitch
        Call LoadTimeCyclic()
        ' Called only here, because the axis is added once to the form's controls, while
        ' FormReload redraws only the phase blocks.
        Call Draw24hours()
        Call FormReload()
        Me.TopMost = True

        ' Blocks until the form closes.
        MyBase.ShowDialog()
    End Sub 'ShowDialog - metoda

    ''' <summary>
    ''' Snapshot with the "device" target; the keyboard handler uses "pendrive" instead.
    ''' </summary>
    Private Sub SnapShotMe(ByVal sender As Object, ByVal e As System.EventArgs)
        SnapShot("device", Nothing)
    End Sub 'SnapShotMe - metoda

    ''' <summary>
    ''' Builds all controls once from the constructor. Handlers are wired here, so FormReload only
    ''' changes texts, colours, states and positions.
    ''' </summary>
    Private Sub CreateForm()
        Me.SuspendLayout()
        'Font
        Font1 = FontFromLogFont(GlobalVariables.Font_24px_normal)
        Font2 = FontFromLogFont(GlobalVariables.Font_24px_normal)
        Font4 = FontFromLogFont(GlobalVariables.Font_14px_bold)

        'button close
        Dim btnClose As New mGraphicButton
        btnClose.Name = "btnClose"
        btnClose.Text = ""
        btnClose.Location = New Point(0, 380)
        btnClose.Size = New Size(50, 50)
        btnClose.PlacementType = PlacementType.ONLY_ICO
        btnClose.IcoFilePath = "btn_46x46_cancel"
        ' Close goes through FormClose, which asks about unsaved changes before Close is called.
        Me.Controls.Add(btnClose)
        'events
        AddHandler btnClose.Click, AddressOf FormClose

        'Button Save
        btnSave = New mGraphicButton
        btnSave.Name = "btnSave"
        btnSave.Text = ""
        btnSave.Location = New Point(50, 380)
        btnSave.Size = New Size(50, 50)
        btnSave.PlacementType = PlacementType.ONLY_ICO
        btnSave.IcoFilePath = "btn_Save"
        btnSave.GreyedIcoFilePath = "ico_46x46_save_OFF"
        ' Starts disabled; FormReload enables it only when bolChange is True.
        btnSave.Enabled = False
        Me.Controls.Add(btnSave)
        'events
        AddHandler btnSave.Click, AddressOf SaveData

        'button scroll up
        Dim btnScrollUP As New mGraphicButton
        btnScrollUP.Name = "btnScrollUp"
        btnScrollUP.Text = ""
        btnScrollUP.Location = New Point(590, 380)
        btnScrollUP.Size = New Size(50, 50)
        btnScrollUP.PlacementType = PlacementType.ONLY_ICO
        btnScrollUP.IcoFilePath = "ico_46x46_up"
        btnScrollUP.GreyedIcoFilePath = "ico_46x46_up_OFF"
        ' The scroll buttons are shown disabled and get no click handler.
        btnScrollUP.Enabled = False
        Me.Controls.Add(btnScrollUP)
        'events

        'button scroll down
        Dim btnScrollDown As New mGraphicButton
        btnScrollDown.Name = "btnScrollDown"
        btnScrollDown.Text = ""
        btnScrollDown.Location = New Point(540, 380)
        btnScrollDown.Size = New Size(50, 50)
        btnScrollDown.PlacementType = PlacementType.ONLY_ICO
        btnScrollDown.IcoFilePath = "ico_46x46_down"
        btnScrollDown.GreyedIcoFilePath = "ico_46x46_down_OFF"
        btnScrollDown.Enabled = False
        Me.Controls.Add(btnScrollDown)
        'events

        'button SnapShot
        Dim btnSnapShot As New mGraphicButton
        btnSnapShot.Name = "btnSnapShot"
        btnSnapShot.Text = ""
        btnSnapShot.Location = New Point(490, 380)
        btnSnapShot.Size = New Size(50, 50)
        btnSnapShot.PlacementType = PlacementType.ONLY_ICO
        btnSnapShot.IcoFilePath = "ico_46x46_snapshot"
        Me.Controls.Add(btnSnapShot)
        'events
        AddHandler btnSnapShot.Click, AddressOf SnapShotMe

        'button HelpShow
        Dim btnHelpShow As New mGraphicButton
        btnHelpShow.Name = "btnHelpShow"
        btnHelpShow.Text = ""
        btnHelpShow.Location = New Point(440, 380)
        btnHelpShow.Size = New Size(50, 50)
        btnHelpShow.PlacementType = PlacementType.ONLY_ICO
        btnHelpShow.IcoFilePath = "ico_46x46_help"
        'events
        AddHandler btnHelpShow.Click, AddressOf ShowScreenHelp
        Me.Controls.Add(btnHelpShow)

        'Rozpoczecie cyklu cyklicznego
        btnFirstCycleSwitch = New clsButton
        btnFirstCycleSwitch.Text = "On"
        btnFirstCycleSwitch.Font = Font1
        ' This first position is replaced by FormReload, which puts the button at 245 or 351
        ' depending on the flag.
        btnFirstCycleSwitch.Location = New Point(345, 193)
        btnFirstCycleSwitch.Size = New Size(105, 46)
        btnFirstCycleSwitch.IMG_Normal = clsResources.getBitmap("btn_105x46_Up")
        btnFirstCycleSwitch.IMG_Normal_over = clsResources.getBitmap("btn_105x46_Down")
        btnFirstCycleSwitch.IMG_Disabled = clsResources.getBitmap("btn_105x46_disabled")
        AddHandler btnFirstCycleSwitch.Click, AddressOf FirstCycleSwitch
        Me.Controls.Add(btnFirstCycleSwitch)

        'lblLabelH
        lblLabelH = New clsLabel2
        ' The number at the end of the name, 11 here and 12 for minutes, is what GetLabelInfo uses
        ' to choose the help text.
        lblLabelH.Name = "arrLabelH_caption " & 11
        lblLabelH.Text = "godzina"
        lblLabelH.TextAlign = clsLabel2.TextAlignType.MiddleCenter
        lblLabelH.Font = Font2
        lblLabelH.Size = New Size(50, 29)
        lblLabelH.Location = New Point(350, 5)
        lblLabelH.BackgroundImg = clsResources.getBitmap("frm_DateTime_lblDayCaption")
        lblLabelH.BeepON = True
        Me.Controls.Add(lblLabelH)
        AddHandler lblLabelH.MouseUp, AddressOf ClickLabel

        'lblLabelM
        lblLabelM = New clsLabel2
        lblLabelM.Name = "arrLabelM_caption " & 12
        lblLabelM.Text = "minuty"
        lblLabelM.TextAlign = clsLabel2.TextAlignType.MiddleCenter
        lblLabelM.Font = Font2
        lblLabelM.Size = New Size(50, 29)
        lblLabelM.Location = New Point(410, 5)
        lblLabelM.BackgroundImg = clsResources.getBitmap("frm_DateTime_lblDayCaption")
        lblLabelM.BeepON = True
        Me.Controls.Add(lblLabelM)
        AddHandler lblLabelM.MouseUp, AddressOf ClickLabel

        'tablica labeli cycl, measur etc
        For i As Integer = 0 To 3
            'caption
            arrLabelCaption(i) = New clsLabel2
            ' Rows 0..3 are full cycle, measurement, zeroing and end time, the order FormReload
            ' fills and ValueUpdate reads.
            arrLabelCaption(i).Name = "controlParameters " & i
            arrLabelCaption(i).Text = "parametr " & i
            arrLabelCaption(i).TextMarginLeft = 13
            arrLabelCaption(i).TextAlign = clsLabel2.TextAlignType.MiddleLeft
            arrLabelCaption(i).BackColor = clrParametryTloEdit
            arrLabelCaption(i).Font = Font1
            arrLabelCaption(i).Size = New Size(460 - 12, 50)
            ' Rows are 55 pixels apart: y = 40, 95, 150, 205.
            arrLabelCaption(i).Location = New Point(10, 40 + 55 * i)
            arrLabelCaption(i).BackgroundImg = clsResources.getBitmap("field_448x50_2")
            arrLabelCaption(i).BeepON = True
            Me.Controls.Add(arrLabelCaption(i))
            AddHandler arrLabelCaption(i).MouseUp, AddressOf ClickLabel
            '----------------------------------------------------------

            'labelH
            arrLabelH_value(i) = New clsLabel2
            arrLabelH_value(i).Name = "arrLabelH_value " & i
            arrLabelH_value(i).Text = "h " & i
            arrLabelH_value(i).TextAlign = clsLabel2.TextAlignType.MiddleCenter
            arrLabelH_value(i).BackColor = clrParametryTloEdit
            arrLabelH_value(i).Font = Font1
            arrLabelH_value(i).Size = New Size(40, 40)
            arrLabelH_value(i).Location = New Point(345, 5)
            arrLabelH_value(i).BeepON = True
            arrLabelH_value(i).TransparentBackground = False
            ' The value labels are children of their caption row, so their positions are relative
            ' to the row.
            arrLabelCaption(i).Controls.Add(arrLabelH_value(i))
            AddHandler arrLabelH_value(i).MouseUp, AddressOf ClickValue
            '----------------------------------------------------------

            'labelM
            arrLabelM_value(i) = New clsLabel2
            arrLabelM_value(i).Name = "arrLabelM_value " & i
            arrLabelM_value(i).Text = "m " & i
            arrLabelM_value(i).TextAlign = clsLabel2.TextAlignType.MiddleCenter
            arrLabelM_value(i).BackColor = clrParametryTloEdit
            arrLabelM_value(i).Font = Font1
            arrLabelM_value(i).Size = New Size(40, 40)
            arrLabelM_value(i).Location = New Point(404, 5)
            arrLabelM_value(i).BeepON = True
            arrLabelM_value(i).TransparentBackground = False
            arrLabelCaption(i).Controls.Add(arrLabelM_value(i))
            AddHandler arrLabelM_value(i).MouseUp, AddressOf ClickValue
            '----------------------------------------------------------

        Next i
        ' The zeroing row gets another background, and its hour field is hidden because ClickValue
        ' sets zeroing only in whole 5, 10 or 15 minutes.
        arrLabelCaption(2).BackgroundImg = clsResources.getBitmap("field_448x50")
        arrLabelH_value(2).Visible = False

        'kolorkowy pasek
        'bia³y
        arrColorValue(0) = New clsLabel2
        ' Colour markers in the measurement and zeroing rows; FormReload paints them with the same
        ' colours as the bar's phase blocks.
        arrColorValue(0).Name = "arrColorValue " & 21
        arrColorValue(0).BackColor = Color.Gainsboro
        arrColorValue(0).Size = New Size(5, 40)
        arrColorValue(0).Location = New Point(5, 5)
        arrColorValue(0).BeepON = True
        arrLabelCaption(1).Controls.Add(arrColorValue(0))
        AddHandler arrColorValue(0).MouseUp, AddressOf ClickLabel

        'czarny
        arrColorValue(1) = New clsLabel2
        arrColorValue(1).Name = "arrColorValue " & 22
        arrColorValue(1).BackColor = Color.Gainsboro
        arrColorValue(1).Size = New Size(5, 40)
        arrColorValue(1).Location = New Point(5, 5)
        arrColorValue(1).BeepON = True
        arrLabelCaption(2).Controls.Add(arrColorValue(1))
        AddHandler arrColorValue(1).MouseUp, AddressOf ClickLabel

        'lblCycleBar
        lblCycleBar = New clsLabel2
        ' The name ends in 30, the help id shared with the timeline elements.
        lblCycleBar.Name = "lblCycleBar " & 30
        lblCycleBar.Size = New Size(629, 50)
        lblCycleBar.Location = New Point(5, 280)
        lblCycleBar.BackgroundImg = clsResources.getBitmap("field_629x50")
        Me.Controls.Add(lblCycleBar)
        AddHandler lblCycleBar.MouseUp, AddressOf ClickLabel

        'tablica btnMemory
        For i As Integer = 0 To 3
            arrButtonMemory(i) = New clsButton
            arrButtonMemory(i).Name = "arrButtonMemory " & i
            ' Index is 0-based; ClickMemory adds one to get the memory number.
            arrButtonMemory(i).Index = i
            arrButtonMemory(i).Text = "M" & i + 1
            arrButtonMemory(i).Font = Font1
            arrButtonMemory(i).Size = New Size(50, 50)
            arrButtonMemory(i).IMG_Active = clsResources.getBitmap("btn_50x50_Down")
            arrButtonMemory(i).IMG_Normal = clsResources.getBitmap("btn_50x50_Up")
            arrButtonMemory(i).IMG_Disabled = clsResources.getBitmap("btn_50x50_Disabled")
            arrButtonMemory(i).Monostable = False
            Me.Controls.Add(arrButtonMemory(i))
            AddHandler arrButtonMemory(i).MouseUp, AddressOf ClickMemory
        Next i
        ' The memory buttons form a 2x2 grid to the right of the value rows.
        arrButtonMemory(0).Location = New Point(495, 95)
        arrButtonMemory(0).Refresh()
        arrButtonMemory(1).Location = New Point(550, 95)
        arrButtonMemory(1).Refresh()
        arrButtonMemory(2).Location = New Point(495, 150)
        arrButtonMemory(2).Refresh()
        arrButtonMemory(3).Location = New Point(550, 150)
        arrButtonMemory(3).Refresh()

        'StatusBar/lblInfo
        lblInfo = New clsLabel2
        ' lblInfo covers the whole bottom strip behind the 50-pixel buttons. The left text margin
        ' of 53 keeps text clear of the close button; texts are wrapped to 322 pixels wherever
        ' they are set.
        lblInfo.Name = "lblInfo"
        lblInfo.Text = ""
        lblInfo.Font = FontFromLogFont(GlobalVariables.Font_12px_bold)
        lblInfo.TextAlign = clsLabel2.TextAlignType.TopLeft
        lblInfo.TextMarginLeft = 53
        lblInfo.Size = New Size(640, 50)
        lblInfo.Location = New Point(0, 380)
        lblInfo.BackgroundImg = clsResources.getBitmap("bg_naviBar_1_5")
        Me.Controls.Add(lblInfo)

    End Sub

    ''' <summary>
    ''' Receives keys before the focused child because of KeyPreview set in the constructor.
    ''' </summary>
    Private Sub frmMain_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        ' Do something based on which key was pressed.
        Select Case e.KeyCode
            ' developer's SnapShot
            Case Keys.Snapshot
                ' The Print Screen key saves a snapshot with the "pendrive" target, unlike the
                ' snapshot button's "device".
                SnapShot("pendrive", Nothing)
        End Select
    End Sub

End Class
