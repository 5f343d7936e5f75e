Imports System.IO
Imports System.Reflection
Imports System.Runtime.Serialization
Imports System.Threading
Imports mPhoton_S
Imports Xunit

''' <summary>
''' The measuring path: the CPU's 320-byte reply through modCalculations.updateResults into the
''' blocks and buffers, the derived values, the units, and the loss of a sensor.
''' </summary>
Public Class MeasurementTests
    Implements IDisposable

    Public Sub Dispose() Implements IDisposable.Dispose
        clsDataBase.Dispose()
    End Sub

    ''' <summary>
    ''' What the program's start sets up before the first reply: the database, the global arrays,
    ''' the settings (LoadSettings, and the active fuel's parameters, loadFuelParams) and the
    ''' units (InitMeasureBlocks with no module answering). pCom stands for a serial line on
    ''' which nothing answers: its orders queue up unsent, each served at once without a reply.
    ''' </summary>
    Friend Shared Sub StartMeasuring()
        NewDiskWithDatabase()
        NoDialog(AddressOf clsDataBase.InitBase)
        LoadSettings()
        loadFuelParams()
        pMeasureBlocks = New measurementBlock(119) {}
        pBuffers = New clsBuffers(100, pMeasureBlocks)
        Modules = New ModulInfo(12) {}
        OtherErrors = New Boolean(Constans.TotalErrors) {}
        mainCPUSettingsOrder = New Byte(19) {}
        Sensors = New ArrayList
        intSensorsCount = 0
        modCalculations.initUnits()
        pCom = CType(FormatterServices.GetUninitializedObject(GetType(clsCom)), clsCom)
        GetType(clsCom).GetField("bufOrders", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(pCom, New NoAnswer)
    End Sub

    Private Class NoAnswer
        Inherits Queue
        Public Overrides Sub Enqueue(ByVal order As Object)
            order.GetType().GetField("orderServed").SetValue(order, True)
            MyBase.Enqueue(order)
        End Sub
    End Class

    ''' <summary>
    ''' A reply with one 10-byte record per sensor from offset 20: address, -, sensor code, value
    ''' + 32768 (LE), DP + 1, unit code.
    ''' </summary>
    Friend Shared Function Reply(ParamArray records As Integer()()) As Byte()
        Dim r(319) As Byte
        For k As Integer = 0 To records.Length - 1
            Dim rec As Integer() = records(k)
            Dim i As Integer = 20 + 10 * k
            Dim v As Integer = rec(2) + 32768
            r(i) = CByte(rec(0)) : r(i + 2) = CByte(rec(1))
            r(i + 3) = CByte(v And 255) : r(i + 4) = CByte(v >> 8)
            r(i + 5) = CByte(rec(3) + 1) : r(i + 6) = CByte(rec(4))
        Next
        Return r
    End Function

    ' {address, sensor code, value, DP, unit}: O2 4.00 % (module 1) and CO 100 ppm (module 2).
    Friend Shared ReadOnly O2 As Integer() = {&H15, Constans.SENSOR_CODE.O2_ELCH, 400, 2, Constans.UnitSS.Procent}
    Friend Shared ReadOnly CO As Integer() = {&H26, Constans.SENSOR_CODE.CO_ELCH, 100, 0, Constans.UnitSS.ppm}

    ''' <summary>
    ''' One pass of the 2 s cycle; waits for the derived values, which are computed on a pool
    ''' thread (block 95 is the last of them here).
    ''' </summary>
    Friend Shared Sub Pass(ByVal reply As Byte())
        results = reply
        Dim n As Integer = pBuffers.getSize_AvrValueBuf(95)
        modCalculations.updateResults()
        Dim limit As Date = Date.Now.AddSeconds(10)
        Do While pBuffers.getSize_AvrValueBuf(95) = n AndAlso Date.Now < limit
            Thread.Sleep(10)
        Loop
    End Sub

    <Fact>
    Public Sub ReplyGivesBlocksAndDerivedValues()
        StartMeasuring()
        Pass(Reply(O2, CO))

        Assert.Equal("%", pMeasureBlocks(0).baseUnit.Name)
        Assert.Equal(2, pMeasureBlocks(0).baseUnit.DP)
        Assert.Equal(400, pBuffers.getLastValue(0))
        Assert.Equal("ppm", pMeasureBlocks(5).baseUnit.Name)
        Assert.Equal(0, pMeasureBlocks(5).baseUnit.DP)
        Assert.Equal(100, pBuffers.getLastValue(5))
        Assert.Equal(2, intSensorsCount)
        Assert.Equal("CO", CType(Sensors(1), Sensor).Name)

        ' CO2 from O2 for fuel 1 (CO2max 15.4): 15.4 × (1 − 4/20.95) = 12.46 %; lambda by CO2
        ' 15.4/12.46 = 1.24.
        Assert.Equal(1246, pBuffers.getLastValue(98))
        Assert.Equal(124, pBuffers.getLastValue(93))
        ' The CPU gets O2 and CO2 in hundredths of a percent, + 32768 (LE).
        Assert.Equal(New Byte() {&H90, &H81, &HDE, &H84}, mainCPUSettingsOrder.Skip(14).Take(4).ToArray())
    End Sub

    <Fact>
    Public Sub SensorMissingFromRepliesIsDropped()
        StartMeasuring()
        Pass(Reply(O2, CO))

        ' Five replies without CO repeat its last value and count the misses up to 5 (failed).
        For i As Integer = 1 To 5
            Pass(Reply(O2))
        Next
        Assert.Equal(5, pMeasureBlocks(5).errors)
        Assert.Equal(100, pBuffers.getLastValue(5))
        Assert.Equal(1, SensorOnList(5))

        ' The next one drops the sensor and its module.
        Pass(Reply(O2))
        Assert.Equal(-32768, pBuffers.getLastValue(5))
        Assert.Equal(-1, SensorOnList(5))
        Assert.Equal(1, intSensorsCount)
        Assert.Null(Modules(2))
        Assert.NotNull(Modules(1))
    End Sub

    <Fact>
    Public Sub ReadingsBelowZeroFailedOrMissingStillLetEveryValueBeComputed()
        StartMeasuring()
        ' IR CO2 and CH4 just below zero, as after zeroing; lambda from O2, which this analyser has
        ' no sensor for; its own gas and ambient probes chosen first, and no dryer; CO.
        Dim CO2 As Integer() = {&H30, Constans.SENSOR_CODE.CO2_IR, -5, 2, Constans.UnitSS.Procent}
        Dim CH4 As Integer() = {&H31, Constans.SENSOR_CODE.CH4_IR, -5, 2, Constans.UnitSS.Procent}
        Dim Tgas As Integer() = {&H40, Constans.SENSOR_CODE.TgasPhoton, 1200, 1, Constans.UnitSS.stC}
        Dim Tamb As Integer() = {&H41, Constans.SENSOR_CODE.TambPhoton, 250, 1, Constans.UnitSS.stC}
        LambdaEquationType = Constans.LambdaCompute.BY_O2
        MainTgasSens = Constans.Main_Temp_Sens.AnalyserFirst : MainTambSens = Constans.Main_Temp_Sens.AnalyserFirst
        Pass(Reply(CO2, CH4, Tgas, Tamb, CO))
        Tgas(2) = 1210
        Pass(Reply(CO2, CH4, Tgas, Tamb, CO))
        ' The readings after CO2 and CH4 are still taken, and lambda fails.
        Assert.Equal(1210, pBuffers.getLastValue(30))
        Assert.Equal(-32768, pBuffers.getLastValue(93))

        ' The probes missing from four replies: with nothing to fall back on, both temperatures
        ' stay the probes', errors and all.
        For i As Integer = 1 To 4
            Pass(Reply(CO2, CH4, CO))
        Next
        Assert.Equal(4, pMeasureBlocks(17).errors)
        Assert.Equal(4, pMeasureBlocks(16).errors)

        ' In test mode, the probe module's O2 reading 65535 (invalid) reaches the CPU as a failure.
        Pass(Reply(O2))
        Try
            TestMode = True : IsPVHModul = True : PVHData.O2Parox = UShort.MaxValue
            Pass(Reply(O2))
            Assert.Equal(New Byte() {0, 0}, mainCPUSettingsOrder.Skip(14).Take(2).ToArray())
        Finally
            TestMode = False : IsPVHModul = False
        End Try
    End Sub
End Class
