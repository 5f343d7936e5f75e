''' <summary>
''' Shared routines of the program: units, measurement blocks, modules and sensors, error flags.
''' </summary>
Partial Public Module modMain

    ''' <summary>
    ''' Colours of the result displays, from least to most severe (FindHiError takes the largest).
    ''' </summary>
    Public Enum Colors_Scheme
        RESULTS_DEFAULT
        RESULTS_USELESS
        RESULTS_UNSAFE
        RESULTS_ERROR
        RESULTS_ARCHIVE
    End Enum

    ''' <summary>
    ''' Units by their U_PHOTON_CODE in the Unit table; FREE_UNIT (255) is a unit without name.
    ''' </summary>
    Public Enum UNITS
        PPM = 0
        PROC = 1
        CELC = 2
        HPA = 6
        PA = 7
        MG_M3 = 16
        KELWIN = 21
        FREE_UNIT = 255
    End Enum

    ''' <summary>
    ''' Groups of units by the U_PHOTON_CODE of the group's base unit.
    ''' </summary>
    Public Enum UnitGroup
        Temp = 2
    End Enum

    Public Enum NOinNOxSourceList As Byte
        Analyzer
        User
    End Enum

    Public Enum O2LevelSrcType As Byte
        Analyzer
        User
        Fuel
    End Enum

    ''' <summary>
    ''' Slot 0 of OtherErrors, which names no fault of its own: SetError and ClearError keep in it
    ''' whether any error is set.
    ''' </summary>
    Public Const c_UnknownError As Integer = Error_.NoErrors
    ''' <summary>
    ''' Block whose name and info the navigation bar shows for a display without a block.
    ''' </summary>
    Public Const cOptBlock As Integer = BLOCK_NUMBER.NONE

    ''' <summary>
    ''' Slot of the SensMulti module (O2, Pdif, flow and toxic channels), set by AddModule.
    ''' </summary>
    Public adrSMulti As Integer

#Region "Units"
    ''' <summary>
    ''' The unit named name (U_NAME) with DP 0.
    ''' </summary>
    Public Function getUnit(ByVal name As String) As Unit
        Dim u As Unit = findUnit("U_NAME", name)
        If u.Name Is Nothing Then u = newUnit(name, UNITS.FREE_UNIT)
        Return u
    End Function

    Public Function getUnit(ByVal code As Integer) As Unit
        Return getUnit(code, Nothing)
    End Function

    ''' <summary>
    ''' The unit with U_PHOTON_CODE code (a UnitSS, UNITS or UnitGroup value), with the decimal
    ''' places a value of baseUnit needs in it: baseUnit's, and more where the unit's numbers are
    ''' smaller (ppm with 0 decimals is % with 4). A baseUnit without tilt counts as tilt 1. Code
    ''' 255 and codes without a row give a unit without name.
    ''' </summary>
    Public Function getUnit(ByVal code As Integer, ByVal baseUnit As Unit) As Unit
        Dim u As New Unit
        If code <> UNITS.FREE_UNIT Then u = findUnit("U_PHOTON_CODE", code.ToString)
        If u.Name Is Nothing Then u = newUnit("", code)
        Dim sngTilt As Single = If(baseUnit.Tilt = 0, 1, baseUnit.Tilt)
        u.DP = Math.Max(0, baseUnit.DP + CInt(Math.Ceiling(Math.Log10(sngTilt / u.Tilt) - 0.001)))
        Return u
    End Function

    ''' <summary>
    ''' The first row of the Unit table whose column holds value; Name stays Nothing if none does.
    ''' </summary>
    Private Function findUnit(ByVal column As String, ByVal value As String) As Unit
        Dim u As New Unit
        Dim recs As Array = clsDataBase.mGetRecords(clsDataBase.TableName.Unit)
        If recs Is Nothing Then Return u

        For Each rec As Collection In recs
            If CStr(rec(column)) = value Then
                u.Name = CStr(rec("U_NAME"))
                u.BaseUnit = CStr(rec("U_BASE_UNIT"))
                u.Tilt = CSng(rec("U_TILT"))
                u.Shift = CSng(rec("U_SHIFT"))
                u.PhotonCode = CInt(rec("U_PHOTON_CODE"))
                Exit For
            End If
        Next
        Return u
    End Function

    Private Function newUnit(ByVal name As String, ByVal code As Integer) As Unit
        Dim u As New Unit
        u.Name = name
        u.BaseUnit = name
        u.Tilt = 1
        u.PhotonCode = code
        Return u
    End Function

    ''' <summary>
    ''' Converts a value of fromUnit into toUnit. With withDP the value is raw and is first
    ''' divided by 10^fromUnit.DP; the result is always the plain value in toUnit. Units of
    ''' different base units are not converted. Example: raw 1000 of °C at DP 1 gives 212 in °F.
    ''' </summary>
    Public Function ChangeUnit(ByVal value As Single, ByVal fromUnit As Unit, ByVal toUnit As Unit, _
                               Optional ByVal withDP As Boolean = True) As Single
        If withDP Then value = CSng(value / 10 ^ fromUnit.DP)
        If fromUnit.Name <> toUnit.Name AndAlso fromUnit.BaseUnit = toUnit.BaseUnit Then
            value = (value - fromUnit.Shift) / fromUnit.Tilt * toUnit.Tilt + toUnit.Shift
        End If
        Return value
    End Function

    ''' <summary>
    ''' ChangeUnit of a value that is already plain (no decimal places to remove).
    ''' </summary>
    Public Function ChangeUnit_noDP(ByVal value As Single, ByVal fromUnit As Unit, ByVal toUnit As Unit) As Single
        Return ChangeUnit(value, fromUnit, toUnit, False)
    End Function

    ''' <summary>
    ''' Symbol of a UnitSS unit, as U_NAME writes it where the Unit table has the unit.
    ''' </summary>
    Public Function NazwaJednostki(ByVal unit As Integer) As String
        Select Case unit
            Case UnitSS.ppm : Return "ppm"
            Case UnitSS.Procent : Return "%"
            Case UnitSS.stC : Return "°C"
            Case UnitSS.stF : Return "°F"
            Case UnitSS.mg_m3 : Return "mg/m" & Chr(179)
            Case UnitSS.g_GJ : Return "g/GJ"
            Case UnitSS.hPa : Return "hPa"
            Case UnitSS.Pa : Return "Pa"
            Case UnitSS.mmH2O : Return "mmH2O"
            Case UnitSS.inH2O : Return """H2O"
            Case UnitSS.m_s : Return "m/s"
            Case UnitSS.mV : Return "mV"
            Case UnitSS.V : Return "V"
            Case UnitSS.mA : Return "mA"
            Case UnitSS.A : Return "A"
            Case UnitSS.g_m3 : Return "g/m" & Chr(179)
            Case UnitSS.l_h : Return "l/h"
            Case UnitSS.mmHg : Return "mmHg"
            Case UnitSS.inHg : Return """Hg"
            Case UnitSS.PSI : Return "PSI"
            Case UnitSS.K : Return "K"
            Case UnitSS.kPa : Return "kPa"
            Case UnitSS.MJ_kg : Return "MJ/kg"
            Case UnitSS.s : Return "s"
            Case UnitSS.m3 : Return "m" & Chr(179)
            Case UnitSS.litres : Return "l"
            Case UnitSS.MJ_m3 : Return "MJ/m" & Chr(179)
            Case UnitSS.kg : Return "kg"
            Case UnitSS.m : Return "m"
            Case UnitSS.min : Return "min"
            Case UnitSS.mg : Return "mg"
            Case UnitSS.mg_Nm3 : Return "mg/Nm" & Chr(179)
            Case UnitSS.h : Return "h"
            Case UnitSS.mm : Return "mm"
            Case UnitSS.inch : Return """"
            Case Else : Return ""
        End Select
    End Function

    ''' <summary>
    ''' The UnitSS number of a unit symbol; 255 for a symbol NazwaJednostki does not give.
    ''' </summary>
    Public Function NumerJednostki(ByVal name As String) As Byte
        For Each u As UnitSS In [Enum].GetValues(GetType(UnitSS))
            If u <> UnitSS.NONE AndAlso NazwaJednostki(u) = name Then Return u
        Next
        Return 255
    End Function
#End Region

#Region "Blocks"
    ''' <summary>
    ''' Name of a block: its name in the database (NazwaWgBloku), but the gas names the sensor
    ''' lists use for the IR ranges. "---" for numbers without a block.
    ''' </summary>
    Public Function getBlockName(ByVal blockNo As Integer) As String
        Select Case blockNo
            Case BLOCK_NUMBER.CO2_Photon : Return "CO2!"
            Case BLOCK_NUMBER.CO_high : Return "CO↑"
            Case BLOCK_NUMBER.CO2low : Return "CO2Lo"
            Case BLOCK_NUMBER.CH4low : Return "CH4Lo"
            Case 0 To 255 : Return clsDataBase.NazwaWgBloku(CByte(blockNo))
            Case Else : Return "---"
        End Select
    End Function

    ''' <summary>
    ''' Description of a block from the language table (key BlockInfo_&lt;block&gt;).
    ''' </summary>
    Public Function getBlockInfo(ByVal blockNo As Integer) As String
        Return CStr(arrLang("BlockInfo_" & blockNo.ToString))
    End Function

    ''' <summary>
    ''' Block of a name as getBlockName gives it; 255 if no block has that name.
    ''' </summary>
    Public Function getBlockNo(ByVal name As String) As Integer
        For i As Integer = 0 To 254
            If getBlockName(i) = name Then Return i
        Next
        Return 255
    End Function

    ''' <summary>
    ''' Block a sensor code (Constans.SENSOR_CODE) reports into; 255 for codes without a block.
    ''' </summary>
    Public Function getBlockNo(ByVal sensorCode As Byte) As Integer
        Select Case CType(sensorCode, SENSOR_CODE)
            Case SENSOR_CODE.O2_ELCH, SENSOR_CODE.O2_MOX, SENSOR_CODE.O2_PMAG : Return BLOCK_NUMBER.O2
            Case SENSOR_CODE.CO2_IR, SENSOR_CODE.CO2_IR_Ext, SENSOR_CODE.CO2_EC : Return BLOCK_NUMBER.CO2_Photon
            Case SENSOR_CODE.CH4_IR, SENSOR_CODE.CH4_CAT : Return BLOCK_NUMBER.CH4
            Case SENSOR_CODE.CO_IR, SENSOR_CODE.CO_ELCH : Return BLOCK_NUMBER.CO
            Case SENSOR_CODE.NO_IR, SENSOR_CODE.NO_ELCH : Return BLOCK_NUMBER.NO
            Case SENSOR_CODE.SO2_IR, SENSOR_CODE.SO2_ELCH : Return BLOCK_NUMBER.SO2
            Case SENSOR_CODE.H2S_ELCH : Return BLOCK_NUMBER.H2S
            Case SENSOR_CODE.H2_ELCH : Return BLOCK_NUMBER.H2
            Case SENSOR_CODE.NO2_IR, SENSOR_CODE.NO2_ELCH : Return BLOCK_NUMBER.NO2
            Case SENSOR_CODE.N2O_IR : Return BLOCK_NUMBER.N2O
            Case SENSOR_CODE.NH3_ELCH : Return BLOCK_NUMBER.NH3
            Case SENSOR_CODE.CmHn_IR : Return BLOCK_NUMBER.CxHy
            Case SENSOR_CODE.Pdif : Return BLOCK_NUMBER.Pdif
            Case SENSOR_CODE.Pabs : Return BLOCK_NUMBER.Pabs
            Case SENSOR_CODE.T1 To SENSOR_CODE.T6 : Return BLOCK_NUMBER.T1 + sensorCode - SENSOR_CODE.T1
            Case SENSOR_CODE.Tint : Return BLOCK_NUMBER.Tint
            Case SENSOR_CODE.Tair : Return BLOCK_NUMBER.Tair
            Case SENSOR_CODE.TcompPhoton : Return BLOCK_NUMBER.TcompPhoton
            Case SENSOR_CODE.TambPhoton : Return BLOCK_NUMBER.TambPhoton
            Case SENSOR_CODE.TgasPhoton : Return BLOCK_NUMBER.TgasPhoton
            Case SENSOR_CODE.PFlow : Return BLOCK_NUMBER.Pflow
            Case SENSOR_CODE.Ubat : Return BLOCK_NUMBER.Ubat
            Case 133 : Return BLOCK_NUMBER.PumpFlowPhoton
            Case 135 : Return BLOCK_NUMBER.PumpFlowDryer
            Case Else : Return BLOCK_NUMBER.NONE
        End Select
    End Function

    Private Function sensorTypeOf(ByVal sensorCode As Integer) As Sensor_Type
        Select Case CType(sensorCode, SENSOR_CODE)
            Case SENSOR_CODE.O2_ELCH, SENSOR_CODE.CO_ELCH To SENSOR_CODE.NH3_ELCH, _
                 SENSOR_CODE.Sens2EC_AUX, SENSOR_CODE.CO2_EC
                Return Sensor_Type.Elchem
            Case SENSOR_CODE.CO_IR To SENSOR_CODE.SO2_IR, SENSOR_CODE.N2O_IR, SENSOR_CODE.NO2_IR, _
                 SENSOR_CODE.CmHn_IR, SENSOR_CODE.CO2_IR_Ext
                Return Sensor_Type.IR
            Case SENSOR_CODE.O2_MOX : Return Sensor_Type.MOX
            Case SENSOR_CODE.O2_PMAG : Return Sensor_Type.PMag
            Case SENSOR_CODE.TCD : Return Sensor_Type.I2C
            Case Else : Return Sensor_Type.Other
        End Select
    End Function
#End Region

#Region "Modules and sensors"
    ''' <summary>
    ''' Puts a module into Modules(slot); with an address (module × 16 + channel) the slot is the
    ''' address's module. A status reply is the CPU's 7-byte frame or a sensor's 9-byte frame
    ''' (0A, module, then the same 7 bytes): 09, module type, firmware major, minor, -, CRC state
    ''' (0 = good), -. Without a reply a module already there is kept, and a new one is asked for
    ''' its status with InitMeasureBlocks' orders (in demo mode, which asks no analyser, or without
    ''' an answer it gets the given type). The serial number is the analyser's (SET_SERIAL).
    ''' </summary>
    Public Sub AddModule(ByVal slot As Integer, ByVal status As Byte(), ByVal address As Integer, _
                         ByVal type As Module_Type)
        If address > -1 Then slot = address >> 4
        If status Is Nothing AndAlso Modules(slot) IsNot Nothing Then Return
        If status Is Nothing AndAlso Not TestMode Then status = CType(If(slot = 0, pCom.CPU_IR_Status(), pCom.GetStatus(CByte(slot))), Byte())

        Dim m As New ModulInfo
        m.Slot = slot
        m.Type = type
        If status IsNot Nothing Then
            Dim d As Integer = status.Length - 7
            m.Type = CType(status(d + 1), Module_Type)
            m.Firmware = status(d + 2) & "." & status(d + 3)
        End If
        m.SerialNo = CStr(clsDataBase.mGetField(clsDataBase.TableName.Settings, "SET_SERIAL"))
        m.Name = m.Type.ToString

        Select Case m.Type And &HF0
            Case Module_Type.CPU And &HF0 : m.SensorType = Sensor_Type.CPU
            Case Module_Type.SensIR0 : m.SensorType = Sensor_Type.IR
            Case Module_Type.SensElch0 : m.SensorType = Sensor_Type.Elchem
            Case Module_Type.SensMulti0 : m.SensorType = Sensor_Type.Multi
            Case Module_Type.SensI2C_TCD And &HF0 : m.SensorType = Sensor_Type.I2C
            Case Else : m.SensorType = Sensor_Type.Other
        End Select
        If m.SensorType = Sensor_Type.Multi Then adrSMulti = slot

        Modules(slot) = m
    End Sub

    ''' <summary>
    ''' Adds the sensor at address reporting into blockNo to Sensors, once per block, and gives
    ''' its module the block if the module has none yet.
    ''' </summary>
    Public Sub AddSensorOnList(ByVal address As Integer, ByVal blockNo As Integer, ByVal sensorCode As Integer)
        If SensorOnList(blockNo) > -1 Then Return

        Dim s As New Sensor
        s.BlockNo = blockNo
        s.Name = getBlockName(blockNo)
        s.Type = sensorTypeOf(sensorCode)
        Sensors.Add(s)
        intSensorsCount += 1

        Dim m As ModulInfo = Modules(address >> 4)
        If m IsNot Nothing AndAlso m.BlockNo = 255 Then m.BlockNo = blockNo
    End Sub

    ''' <param name="sensor">{address, block, sensor code}</param>
    Public Sub AddSensorOnList(ByVal sensor As Integer())
        AddSensorOnList(sensor(0), sensor(1), sensor(2))
    End Sub

    ''' <summary>
    ''' Index in Sensors of the sensor of blockNo, -1 if there is none.
    ''' </summary>
    Public Function SensorOnList(ByVal blockNo As Integer) As Integer
        For i As Integer = 0 To Sensors.Count - 1
            If CType(Sensors(i), Sensor).BlockNo = blockNo Then Return i
        Next
        Return -1
    End Function

    ''' <summary>
    ''' After detection: exactly one SensMulti module is expected.
    ''' </summary>
    Public Sub CheckSensors()
        Dim count As Integer = 0
        For Each m As ModulInfo In Modules
            If m IsNot Nothing AndAlso m.SensorType = Sensor_Type.Multi Then count += 1
        Next

        If count = 0 Then SetError(Error_.NoSensMulti) Else ClearError(Error_.NoSensMulti)
        If count > 1 Then SetError(Error_.MultipleSensMulti) Else ClearError(Error_.MultipleSensMulti)
    End Sub
#End Region

#Region "Errors"
    Public Sub SetError(ByVal err As Error_)
        OtherErrors(err) = True
        OtherErrors(c_UnknownError) = True
    End Sub

    Public Sub ClearError(ByVal err As Error_)
        OtherErrors(err) = False
        OtherErrors(c_UnknownError) = Array.IndexOf(OtherErrors, True, 1) > -1
    End Sub
#End Region

End Module
