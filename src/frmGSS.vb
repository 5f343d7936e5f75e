' Shows the live state of a gas sampling system (Peltier dryer, pump/valve/hose module and Nafion
' dryer) and lets the user adjust two pump speeds, the dryer cooler temperature and the hose
' temperature. A timer calls refreshData, which reads raw words from device memory into string
' fields, and then GenStatus, which formats those strings into one status label. The plus/minus
' buttons step local setpoint copies. Holding a button repeats the step in a DoEvents loop that
' runs until the shared bolAutoReg flag is cleared, either by btn_up or by a value hitting its
' limit. btn_up then copies the local value into the shared data objects, and FormClose writes the
' setpoints to the settings table.
Option Strict Off
Option Explicit On
Imports System.Math
Imports System.Drawing
Imports System.Drawing.Font
Imports mPhoton_S.clsDataBase

Public Class frmGSS

    Dim Font1 As System.Drawing.Font
    Dim Font2 As System.Drawing.Font
    Dim Font4 As System.Drawing.Font

    'Units
    Dim baseUnit_1DPTemp, baseUnit_2DPTemp As Unit
    ''' <summary>
    ''' These display units are derived from the temperature base units. u1DPTemp and u2DPTemp take
    ''' their decimal places from baseUnit_1DPTemp and baseUnit_2DPTemp, while u0DPTemp is forced to
    ''' zero decimals.
    ''' </summary>
    Dim u0DPTemp As Unit
    Dim u1DPTemp As Unit
    Dim u2DPTemp As Unit
    Dim umV As Unit

    Dim bolFirstTime As Boolean
    ''' <summary>
    ''' This flag is shared by every hold-to-repeat loop. A MouseDown handler sets it, and btn_up or
    ''' a clamped value clears it, which ends the loop.
    ''' </summary>
    Dim bolAutoReg As Boolean    'automaticke prirazovani

    'merici hodnoty
    Dim NewPumpEfficiency As Integer
    ''' <summary>
    ''' This holds the raw pump 2 value in the range 0..255, unlike pump 1, which holds a percent in
    ''' the range 0..100.
    ''' </summary>
    Dim NewPumpEfficiency2 As Integer
    ''' <summary>
    ''' Raw integer setpoint, stepped by 10 and compared directly with DryerMinTemp/DryerMaxTemp
    ''' without any unit conversion.
    ''' </summary>
    Dim NewDryerTemp As Integer
    Dim NewHoseTemp As Single

    ''' <summary>
    ''' refreshData fills these strings and GenStatus reads them. "---" marks a device that is
    ''' absent or a reading that failed.
    ''' </summary>
    Dim TempDryer As String
    Dim TempRadiator As String
    Dim TempInDryer As String
    Dim TempHose As String
    Dim FanRPM As String
    Dim VentValve As String
    Dim NafionPressure As String
    Dim NafionPumpU As String

    'hranice rozsahu
    Dim sngHoseMinTemp As Single = 0.0!
    ''' <summary>
    ''' The constructor passes these limits through ChangeUnit before HoseTempValue and the keypad
    ''' editor use them.
    ''' </summary>
    Dim sngHoseMaxTemp As Single = 1950.0!

    Dim DryerMinTemp As Integer = 5
    Dim DryerMaxTemp As Integer = 200


    ''' <summary>
    ''' The hose limits are converted before InitializeComponent runs, but the labels can only be
    ''' filled after it, so the order of steps here matters.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        Me.bolFirstTime = True

        Me.Font1 = FontFromLogFont(CType(Font_24px_normal, Object))
        Me.Font2 = FontFromLogFont(CType(Font_14px_normal, Object))
        Me.Font4 = FontFromLogFont(CType(Font_18px_bold, Object))

        'Nastaveni rozliseni
        Me.baseUnit_1DPTemp = getUnit(UnitGroup.Temp, Nothing)
        ' DP is the number of implied decimals in raw values: with DP = 1, a raw 850 is shown as
        ' 850 / 10^1 = 85.
        Me.baseUnit_1DPTemp.DP = 1

        Me.baseUnit_2DPTemp = getUnit(UnitGroup.Temp, Nothing)
        Me.baseUnit_2DPTemp.DP = 2

        ' u0DPTemp is derived from the one-decimal base unit and then has its decimals overridden
        ' to 0.
        Me.u0DPTemp = getUnit(UnitTemp, Me.baseUnit_1DPTemp)
        Me.u0DPTemp.DP = 0

        Me.u1DPTemp = getUnit(UnitTemp, Me.baseUnit_1DPTemp)
        Me.u2DPTemp = getUnit(UnitTemp, Me.baseUnit_2DPTemp)
        Me.umV = getUnit("mV")
        Me.umV.DP = 0

        'zmena jednotek pro hranice
        Me.sngHoseMinTemp = modMain.ChangeUnit(Me.sngHoseMinTemp, baseUnit_1DPTemp, Me.u1DPTemp, False)
        Me.sngHoseMaxTemp = modMain.ChangeUnit(Me.sngHoseMaxTemp, baseUnit_1DPTemp, Me.u1DPTemp, False)

        InitializeComponent()

        'natazeni hodnot
        NewPumpEfficiency = PVHData.PumpEfficiency_new
        labNewPumpEfficiency.Text = CStr(PVHData.PumpEfficiency_new) & "%"

        NewPumpEfficiency2 = PVHData.PumpEfficiency2_new
        ' The raw 0..255 value is shown as a percent. For example, 128 * 100 / 255 = 50.196, which
        ' CInt turns into "50%".
        labNewPumpEfficiency2.Text = CInt((PVHData.PumpEfficiency2_new * 100) / 255).ToString & "%"

        NewHoseTemp = PVHData.HoseTemp_new
        ' The hose value is scaled only by 10^DP and is not passed through ChangeUnit, so 850 is
        ' shown as "85" followed by the unit name.
        labNewHoseTemp.Text = Format(PVHData.HoseTemp_new / 10 ^ (Me.baseUnit_1DPTemp.DP), "#0") & Me.u1DPTemp.Name

        NewDryerTemp = PeltierDryerData.CoolerTemp_new
        ' The dryer value, unlike the hose value, goes through ChangeUnit and is formatted with
        ' the base unit's format.
        labNewDryerTemp.Text = modMain.ChangeUnit(PeltierDryerData.CoolerTemp_new, baseUnit_1DPTemp, Me.u1DPTemp).ToString(baseUnit_1DPTemp.Format) & Me.u1DPTemp.Name

    End Sub

    ''' <summary>
    ''' Shadows the base ShowDialog so that the status text, the refresh timer and TopMost are set
    ''' before the call blocks modally.
    ''' </summary>
    Public Overloads Sub ShowDialog()
        StatusBar.Text = "Gas Sampling System: "
        inTimer.Enabled = True
        Me.TopMost = True
        MyBase.ShowDialog()
    End Sub

    ''' <summary>
    ''' The timer is stopped first so that no refresh runs against the closing form. The current
    ''' shared setpoints are then saved to the settings row SET_ID=1.
    ''' </summary>
    Public Sub FormClose(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.inTimer.Enabled = False
        StatusBar.Text = ""
        Me.Close()

        'do databaze
        Dim DryerTable As clsDataBase.TableName = clsDataBase.TableName.Settings
        Dim col, val As String
        ' Each column here must line up with the matching entry in val. The cooler temperature is
        ' passed as the @cooler parameter, while the other three values are concatenated as
        ' literals.
        col = "SET_DRYER_POMP, SET_DRYER_COOLER1, SET_DRYER_HOSE, SET_PUMP2"
        val = PVHData.PumpEfficiency_new & ", @cooler, " & PVHData.HoseTemp_new & ", " & PVHData.PumpEfficiency2_new
        mSaveRecord(DryerTable, col, val, "SET_ID=1", New Object() {"@cooler", PeltierDryerData.CoolerTemp_new})
    End Sub

    ''' <summary>
    ''' Before each read, every device block sets its word to the sentinel &amp;HFFFF. If the read
    ''' returns Nothing, the sentinel stays in place and the field shows "---".
    ''' </summary>
    Private Sub refreshData()
        Dim b() As Byte
        Dim iACOT, iACRT As Integer
        Dim iDesError As Integer
        Dim iFanRpm As Integer

        ' The dryer temperature buttons are enabled only while a Peltier dryer is present.
        If IsPeltierDryer Then
            btnDryerTemp_Plus.Disabled = False
            btnDryerTemp_Minus.Disabled = False

            iACOT = &HFFFF : iACRT = &HFFFF
            b = pCom.GSS_ReadMemory(clsCom.TRANSMISSION_ROUTE.CS6_GS_PDR, 0, clsCom.DryerMemoType.TNTC0, True, Nothing)
            If b IsNot Nothing Then
                ' Each word is stored little-endian in bytes 1-2 and 3-4, and byte 0 is not used.
                ' For example, b(1)=&H2C and b(2)=&H81 give 129*256+44 = 33068.
                iACOT = (b(2) * 256) + b(1)
                iACRT = (b(4) * 256) + b(3)
            End If
            ' Both &HFFFF (no reply) and 0 are treated as having no reading.
            If iACOT = &HFFFF Or iACOT = 0 Then
                TempDryer = "---"
            Else
                ' Subtracting &H8000 makes the stored word signed: 33068 - 32768 = 300, which is
                ' 30.0 in a base unit with one decimal.
                TempDryer = ChangeUnit(iACOT - &H8000, baseUnit_1DPTemp, Me.u1DPTemp).ToString(Me.u1DPTemp.Format) & Me.u1DPTemp.Name
            End If

            If iACRT = &HFFFF Or iACRT = 0 Then
                TempRadiator = "---"
            Else
                TempRadiator = ChangeUnit(iACRT - &H8000, baseUnit_1DPTemp, Me.u1DPTemp).ToString(Me.u1DPTemp.Format) & Me.u1DPTemp.Name
            End If


            iACOT = &HFFFF : iACRT = &HFFFF
            ' This is the same memory type read at address 4. Only the first word of this block is
            ' turned into text.
            b = pCom.GSS_ReadMemory(clsCom.TRANSMISSION_ROUTE.CS6_GS_PDR, 4, clsCom.DryerMemoType.TNTC0, True, Nothing)
            If b IsNot Nothing Then
                iACOT = (b(2) * 256) + b(1)
                iACRT = (b(4) * 256) + b(3)
            End If
            If iACOT = &HFFFF Or iACOT = 0 Then
                TempInDryer = "---"
            Else
                TempInDryer = ChangeUnit(iACOT - &H8000, baseUnit_1DPTemp, Me.u1DPTemp).ToString(Me.u1DPTemp.Format) & Me.u1DPTemp.Name
            End If


            iFanRpm = &HFFFF
            b = pCom.GSS_ReadMemory(clsCom.TRANSMISSION_ROUTE.CS6_GS_PDR, 0, clsCom.DryerMemoType.FanRPM, True, Nothing)
            If b IsNot Nothing Then
                iFanRpm = (b(2) * 256) + b(1)
            End If
            ' Only &HFFFF counts as missing here, so a fan speed of 0 is still formatted as a
            ' value.
            If iFanRpm = &HFFFF Then
                FanRPM = "---"
            Else
                FanRPM = iFanRpm.ToString("# ##0") & "rpm"
            End If
        Else
            FanRPM = "---"
            TempDryer = "---"
            TempInDryer = "---"
            TempRadiator = "---"

            btnDryerTemp_Plus.Disabled = True
            btnDryerTemp_Minus.Disabled = True
        End If

        If IsPVHModul Then
            ' For the hose, only 0 means there is no reading. &HFFFF is not checked.
            iDesError = PVHData.THose
            If iDesError = 0 Then
                TempHose = "---"
            Else
                TempHose = ChangeUnit(PVHData.THose - &H8000, baseUnit_1DPTemp, Me.u1DPTemp).ToString(Me.u1DPTemp.Format) & Me.u1DPTemp.Name
            End If

            ' When the ventilation valve is off, the status shows "Gas"; in every other valve
            ' state it shows "Air".
            If PVHData.GetValveState(PVH_VALVES.VentilationValve) = PVH_VALVE_STATE.Off_ Then
                VentValve = "Gas"
            Else
                VentValve = "Air"
            End If
        Else
            TempHose = "---" : VentValve = "---"
        End If

        If IsNafionDryer Then
            Dim iPinFrontPanel, iPinRearPanel As Integer
            iPinFrontPanel = &HFFFF : iPinRearPanel = &HFFFF
            ' The Nafion dryer is read through route CS5 with the same memory type. Its first word
            ' is a pressure and its second is a pump voltage, and both are offset by &H8000.
            b = pCom.GSS_ReadMemory(clsCom.TRANSMISSION_ROUTE.CS5_GS_NDR, 0, clsCom.DryerMemoType.TNTC0, True, Nothing)
            If b IsNot Nothing Then
                iPinFrontPanel = (b(2) * 256) + b(1)
                iPinRearPanel = (b(4) * 256) + b(3)
            End If

            If iPinFrontPanel = &HFFFF Or iPinFrontPanel = 0 Then
                NafionPressure = "---"
            Else
                NafionPressure = ChangeUnit(iPinFrontPanel - &H8000, uPa, uPa).ToString(uPa.Format) & uPa.Name
            End If

            If iPinRearPanel = &HFFFF Or iPinRearPanel = 0 Then
                NafionPumpU = "---"
            Else
                NafionPumpU = ChangeUnit(iPinRearPanel - &H8000, umV, umV).ToString(Me.umV.Format) & Me.umV.Name
            End If
        Else
            NafionPressure = "---"
            NafionPumpU = "---"
        End If

    End Sub

    ''' <summary>
    ''' Data is refreshed first so that GenStatus formats the readings from this tick.
    ''' </summary>
    Private Sub inTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles inTimer.Tick
        refreshData()
        GenStatus()
    End Sub

    ''' <summary>
    ''' Builds the whole status text as a single multiline string. Layout is suspended while
    ''' labStatus and the flow captions change.
    ''' </summary>
    Private Sub GenStatus()
        GSSbg.SuspendLayout()

        Dim txt As String
        txt = ""

        If IsPeltierDryer = False Then
            txt &= AddDots(arrLang("frmGSS_001")) & "Unavailable" & vbNewLine
        Else
            ' A non-zero DryerError takes priority over the ready bit.
            If Not PeltierDryerData.DryerError = 0 Then
                txt &= AddDots(arrLang("frmGSS_001")) & "Error" & vbNewLine
            Else
                ' The status word is ANDed with a flag bit. Under Option Strict Off, any non-zero
                ' result counts as True.
                If PeltierDryerData.DryerStatus And PELTIER_DRYER_STATUS.OKBit Then
                    txt &= AddDots(arrLang("frmGSS_001")) & "Ready" & vbNewLine
                Else
                    txt &= AddDots(arrLang("frmGSS_001")) & "Not ready" & vbNewLine
                End If
            End If

            txt &= AddDots(arrLang("frmGSS_004")) & TempDryer & vbNewLine
            txt &= AddDots(arrLang("frmGSS_005")) & TempRadiator & vbNewLine

            txt &= "-------------------------------------------------" & vbNewLine
        End If

        If IsPVHModul = False Then
            txt &= AddDots("PumpValvesHose (PVH) module") & "Unavailable" & vbNewLine
        Else
            If PVHData.PVHStatus And PVH_MODULE_STATUS.OKHose Then
                txt &= AddDots("PumpValvesHose (PVH) module") & "Ready" & vbNewLine
            Else
                txt &= AddDots("PumpValvesHose (PVH) module") & "Not ready" & vbNewLine
            End If

            txt &= AddDots(arrLang("frmGSS_006")) & TempHose & vbNewLine
            txt &= AddDots(arrLang("frmGSS_008")) & VentValve & vbNewLine
        End If

        ' This separator is always added, whatever the state of the Peltier and PVH sections.
        txt &= "-------------------------------------------------" & vbNewLine

        If IsNafionDryer = False Then
            txt &= AddDots(arrLang("frmGSS_002")) & "Unavailable" & vbNewLine
        Else
            If NafionDryerData.DryerStatus And NAFION_DRYER_STATUS.OKBit Then
                txt &= AddDots(arrLang("frmGSS_002")) & "Ready" & vbNewLine
            Else
                txt &= AddDots(arrLang("frmGSS_002")) & "Not ready" & vbNewLine
            End If
            txt &= AddDots(arrLang("frmGSS_009")) & NafionPressure & vbNewLine
            ' The last line has no trailing newline.
            txt &= AddDots(arrLang("frmGSS_012")) & NafionPumpU
        End If

        labStatus.Text = txt

        ' GasFlow is stored in tenths, so 125 is shown as "12.5 l/h".
        labCaption_3.Text = arrLang("frmGSS_003") & "  " & GasFlow / 10.0 & " l/h"
        labCaption_5.Text = arrLang("frmGSS_014") & "  " & GasFlow2 / 10.0 & " l/h"

        GSSbg.ResumeLayout(False)
    End Sub

    ''' <summary>
    ''' Pads a caption with dots to 38 characters and then appends ": ". For example, "Hose" (4
    ''' characters) gets 34 dots. Captions of 38 characters or more are cut to 38.
    ''' </summary>
    Private Function AddDots(ByVal line As String) As String
        Dim count As Integer
        Dim temp As String

        count = line.Length
        temp = line
        If count >= 38 Then
            temp = line.Substring(0, 38) & ": "
        Else
            For i As Integer = 1 To 38 - count
                temp = temp & "."
            Next
            temp = temp & ": "
        End If
        Return temp
    End Function

    ''' <summary>
    ''' Waits up to 10 × 50 ms for the button to be released. DoEvents lets btn_up run and clear the
    ''' flag, in which case this handler returns without repeating. After that, the pump value is
    ''' stepped every 50 ms until release or until the limit is reached.
    ''' </summary>
    Private Sub btnPump_Plus_Down(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnPump_Plus.MouseDown
        'pripravi pro rychle zvysovani
        Dim i As Integer
        bolAutoReg = True
        For i = 1 To 10
            System.Threading.Thread.Sleep(50)
            DoEvents()
            If bolAutoReg = False Then Exit Sub
        Next i
        Do While bolAutoReg = True
            PumpValue(False)
            System.Threading.Thread.Sleep(50)
            DoEvents()
        Loop
    End Sub

    Private Sub btnPump_Plus2_Down(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnPump_Plus2.MouseDown
        'pripravi pro rychle zvysovani
        Dim i As Integer
        ' The flag is cleared right after it is set, so the first check exits. Pump 2 therefore
        ' changes only through its Click handler.
        bolAutoReg = True
        bolAutoReg = False
        For i = 1 To 10
            System.Threading.Thread.Sleep(500)
            DoEvents()
            If bolAutoReg = False Then Exit Sub
        Next i
        Do While bolAutoReg = True
            Pump2Value(False)
            System.Threading.Thread.Sleep(500)
            DoEvents()
        Loop
    End Sub

    Private Sub btnPlus_Pomp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPump_Plus.Click
        PumpValue(False)
    End Sub

    Private Sub btnPlus_Pomp2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPump_Plus2.Click
        Pump2Value(False)
    End Sub

    Private Sub btnPump_Minus_Down(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnPump_Minus.MouseDown
        'pripravi pro rychle zvysovani
        Dim i As Integer
        bolAutoReg = True
        For i = 1 To 10
            System.Threading.Thread.Sleep(50)
            DoEvents()
            If bolAutoReg = False Then Exit Sub
        Next i

        Do While bolAutoReg = True
            Call PumpValue(True)
            System.Threading.Thread.Sleep(50)
            DoEvents()
        Loop
    End Sub

    ''' <summary>
    ''' As with the pump 2 plus button, clearing the flag means this handler returns on its first
    ''' check.
    ''' </summary>
    Private Sub btnPump_Minus2_Down(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnPump_Minus2.MouseDown
        'pripravi pro rychle zvysovani
        Dim i As Integer
        bolAutoReg = True
        bolAutoReg = False
        For i = 1 To 10
            System.Threading.Thread.Sleep(50)
            DoEvents()
            If bolAutoReg = False Then Exit Sub
        Next i

        Do While bolAutoReg = True
            Call Pump2Value(True)
            System.Threading.Thread.Sleep(50)
            DoEvents()
        Loop
    End Sub

    Private Sub btnPump_Minus_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPump_Minus.Click
        Call PumpValue(True)
    End Sub

    Private Sub btnPump_Minus2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPump_Minus2.Click
        Call Pump2Value(True)
    End Sub

    ''' <summary>
    ''' Changes only the local value and its label, and clears bolAutoReg at the 0 or 100 limit to
    ''' stop repeating. btn_up or the keypad editor commits the value to PVHData.
    ''' </summary>
    Private Sub PumpValue(ByVal decrease As Boolean)
        'rotacni rychlost pumpy
        If decrease Then
            NewPumpEfficiency = NewPumpEfficiency - 1
        Else
            NewPumpEfficiency = NewPumpEfficiency + 1
        End If
        If NewPumpEfficiency > 100 Then
            NewPumpEfficiency = 100
            bolAutoReg = False
        End If
        If NewPumpEfficiency < 0 Then
            NewPumpEfficiency = 0
            bolAutoReg = False
        End If
        labNewPumpEfficiency.Text = NewPumpEfficiency.ToString & "%"
    End Sub

    ''' <summary>
    ''' Steps the raw 0..255 value and writes it straight to PVHData, because pump 2 buttons are not
    ''' handled by btn_up. For example, 254 is shown as CInt(99.6) = 100%.
    ''' </summary>
    Private Sub Pump2Value(ByVal decrease As Boolean)
        'rotacni rychlost pumpy
        If decrease Then
            NewPumpEfficiency2 = NewPumpEfficiency2 - 1
        Else
            NewPumpEfficiency2 = NewPumpEfficiency2 + 1
        End If
        If NewPumpEfficiency2 > 255 Then
            NewPumpEfficiency2 = 255
            bolAutoReg = False
        End If
        If NewPumpEfficiency2 < 0 Then
            NewPumpEfficiency2 = 0
            bolAutoReg = False
        End If
        labNewPumpEfficiency2.Text = CInt((NewPumpEfficiency2 * 100) / 255).ToString & "%"
        PVHData.PumpEfficiency2_new = NewPumpEfficiency2
    End Sub

    Private Sub labNewPumpEfficiency_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles labNewPumpEfficiency.Click
        Dim Eresult As NumKbdResult
        ' The keypad edits a percent between 0 and 100 and returns the number as text, which Val
        ' converts.
        Eresult = frmKeybordNum.EditNumber(NewPumpEfficiency.ToString, 0, 100, arrLang("frmDryerSettings_002"), "%", "##0", True, True, "")
        If Eresult.canceled Then Exit Sub
        NewPumpEfficiency = Val(Eresult.number)
        labNewPumpEfficiency.Text = NewPumpEfficiency.ToString & Eresult.unit

        PVHData.PumpEfficiency_new = NewPumpEfficiency
    End Sub

    Private Sub labNewPumpEfficiency2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles labNewPumpEfficiency2.Click
        Dim Eresult As NumKbdResult
        Eresult = frmKeybordNum.EditNumber(CInt((NewPumpEfficiency2 * 100) / 255).ToString, 0, 100, arrLang("frmDryerSettings_002"), "%", "##0", True, True, "")
        If Eresult.canceled Then Exit Sub
        ' The entered percent is scaled back to raw and rounded when stored in the Integer. For
        ' example, 50 gives 127.5, which is stored as 128 and shown again as 50%.
        NewPumpEfficiency2 = Val(Eresult.number * 255 / 100)
        labNewPumpEfficiency2.Text = CInt((NewPumpEfficiency2 * 100) / 255).ToString & "%"

        PVHData.PumpEfficiency2_new = NewPumpEfficiency2
    End Sub

    Private Sub btnDryerTemp_Plus_Down(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnDryerTemp_Plus.MouseDown
        'pripravi pro rychle zvysovani
        Dim i As Integer
        bolAutoReg = True
        For i = 1 To 10
            System.Threading.Thread.Sleep(50)
            DoEvents()
            If bolAutoReg = False Then Exit Sub
        Next i

        Do While bolAutoReg = True
            DryerTempValue(False)
            System.Threading.Thread.Sleep(50)
            DoEvents()
        Loop
    End Sub

    Private Sub btnDryerTemp_Plus_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDryerTemp_Plus.Click
        DryerTempValue(False)
    End Sub

    Private Sub btnDryerTemp_Minus_Down(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnDryerTemp_Minus.MouseDown
        'pripravi pro rychle zvysovani
        Dim i As Integer
        bolAutoReg = True
        For i = 1 To 10
            System.Threading.Thread.Sleep(50)
            DoEvents()
            If bolAutoReg = False Then Exit Sub
        Next i

        Do While bolAutoReg = True
            DryerTempValue(True)
            System.Threading.Thread.Sleep(50)
            DoEvents()
        Loop
    End Sub

    Private Sub btnDryerTemp_Minus_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDryerTemp_Minus.Click
        Call DryerTempValue(True)
    End Sub

    ''' <summary>
    ''' Steps by 10 raw units and clamps between DryerMinTemp and DryerMaxTemp, clearing bolAutoReg
    ''' at a limit. The shared value is written only in btn_up.
    ''' </summary>
    Private Sub DryerTempValue(ByVal decrease As Boolean)

        If decrease Then
            NewDryerTemp = NewDryerTemp - 10
        Else
            NewDryerTemp = NewDryerTemp + 10
        End If


        If NewDryerTemp > DryerMaxTemp Then
            NewDryerTemp = DryerMaxTemp
            bolAutoReg = False
        End If
        If NewDryerTemp < DryerMinTemp Then
            NewDryerTemp = DryerMinTemp
            bolAutoReg = False
        End If

        labNewDryerTemp.Text = ChangeUnit(NewDryerTemp, baseUnit_1DPTemp, Me.u1DPTemp).ToString(baseUnit_1DPTemp.Format) & Me.u1DPTemp.Name

    End Sub

    Private Sub labNewDryerTemp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles labNewDryerTemp.Click

    End Sub

    Private Sub btnHoseTemp_Plus_Down(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnHoseTemp_Plus.MouseDown
        'pripravi pro rychle zvysovani
        Dim i As Integer
        bolAutoReg = True
        For i = 1 To 10
            System.Threading.Thread.Sleep(50)
            DoEvents()
            If bolAutoReg = False Then Exit Sub
        Next i

        Do While bolAutoReg = True
            HoseTempValue(False)
            System.Threading.Thread.Sleep(50)
            DoEvents()
        Loop
    End Sub

    Private Sub btnHoseTemp_Plus_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHoseTemp_Plus.Click
        HoseTempValue(False)
    End Sub

    Private Sub btnHoseTemp_Minus_Down(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnHoseTemp_Minus.MouseDown
        'pripravi pro rychle zvysovani
        Dim i As Integer
        bolAutoReg = True
        For i = 1 To 10
            System.Threading.Thread.Sleep(50)
            DoEvents()
            If bolAutoReg = False Then Exit Sub
        Next i

        Do While bolAutoReg = True
            HoseTempValue(True)
            System.Threading.Thread.Sleep(50)
            DoEvents()
        Loop
    End Sub

    Private Sub btnHoseTemp_Minus_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHoseTemp_Minus.Click
        Call HoseTempValue(True)
    End Sub

    ''' <summary>
    ''' Steps by 10 raw units (1.0 shown degree when DP = 1) and clamps to the converted hose
    ''' limits. The label divides by 10^DP, so 850 is shown as "85".
    ''' </summary>
    Private Sub HoseTempValue(ByVal decrease As Boolean)

        If decrease Then
            NewHoseTemp = NewHoseTemp - 10
        Else
            NewHoseTemp = NewHoseTemp + 10
        End If


        If NewHoseTemp > sngHoseMaxTemp Then
            NewHoseTemp = sngHoseMaxTemp
            bolAutoReg = False
        End If
        If NewHoseTemp < sngHoseMinTemp Then
            NewHoseTemp = sngHoseMinTemp
            bolAutoReg = False
        End If

        labNewHoseTemp.Text = Format(NewHoseTemp / 10 ^ (Me.baseUnit_1DPTemp.DP), "#0") & Me.u1DPTemp.Name
    End Sub

    Private Sub labTempHoseNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles labNewHoseTemp.Click
        Dim Eresult As NumKbdResult
        Dim MinLimit, LimitTresholdT As Single
        Dim txtLegent As String

        If bolIsSO2 Then
            ' The legend shows intHoseSO2ThresholdTemp scaled down by 10^DP, so the user sees the
            ' threshold while choosing a value.
            LimitTresholdT = intHoseSO2ThresholdTemp / 10 ^ (Me.baseUnit_1DPTemp.DP)
            txtLegent = arrLang("frmDryerSettings_013") & " " & LimitTresholdT.ToString("###0") & Me.u1DPTemp.Name
        Else
            LimitTresholdT = intHoseSO2ThresholdTemp / 10 ^ (Me.baseUnit_1DPTemp.DP)
            txtLegent = arrLang("frmDryerSettings_013") & " " & LimitTresholdT.ToString("###0") & Me.u1DPTemp.Name
        End If


        ' The limits are passed to the keypad scaled down by 10^DP, for example 1950 → 195. The
        ' returned number is multiplied back up, so an entry of 85 is stored as 850.
        Eresult = frmKeybordNum.EditNumber(labNewHoseTemp.Text, sngHoseMinTemp / 10 ^ (Me.baseUnit_1DPTemp.DP), sngHoseMaxTemp / 10 ^ (Me.baseUnit_1DPTemp.DP), arrLang("frmDryerSettings_006"), Me.u1DPTemp.Name, "##0", True, False, txtLegent)
        If Eresult.canceled Then Exit Sub
        NewHoseTemp = Val(Eresult.number) * 10 ^ (Me.baseUnit_1DPTemp.DP)
        ' The label shows the number exactly as it was typed, followed by the unit returned by the
        ' keypad.
        labNewHoseTemp.Text = Eresult.number & Eresult.unit

        PVHData.HoseTemp_new = NewHoseTemp
    End Sub

    ''' <summary>
    ''' Ends any running repeat loop and commits the local setpoint that belongs to the released
    ''' button. Releasing either pump 1 button also writes the pump 2 value.
    ''' </summary>
    Private Sub btn_up(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnDryerTemp_Minus.MouseUp, btnDryerTemp_Plus.MouseUp, btnPump_Minus.MouseUp, btnPump_Plus.MouseUp, btnHoseTemp_Minus.MouseUp, btnHoseTemp_Plus.MouseUp


        bolAutoReg = False
        If sender.equals(btnDryerTemp_Minus) Or sender.equals(btnDryerTemp_Plus) Then
            PeltierDryerData.CoolerTemp_new = NewDryerTemp
        End If

        If sender.equals(btnPump_Minus) Or sender.equals(btnPump_Plus) Then
            PVHData.PumpEfficiency_new = NewPumpEfficiency
            PVHData.PumpEfficiency2_new = NewPumpEfficiency2

        End If

        If sender.equals(btnHoseTemp_Minus) Or sender.equals(btnHoseTemp_Plus) Then
            PVHData.HoseTemp_new = NewHoseTemp
        End If
    End Sub

    Private Sub SnapShotMe(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Call SnapShot("device", Nothing)
    End Sub

    ''' <summary>
    ''' PrintScreen takes a snapshot with the "pendrive" target, while SnapShotMe uses "device".
    ''' </summary>
    Private Sub frmMain_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyCode
            Case System.Windows.Forms.Keys.Snapshot
                SnapShot("pendrive", Nothing)
        End Select
    End Sub

    Private Sub frmGSS_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' ShowDialog has already enabled the timer, so this line sets it to the same state again.
        inTimer.Enabled = True
    End Sub
End Class
