''' <summary>
''' One measured or derived variable (GlobalVariables.pMeasureBlocks(number)). Values are raw
''' integers in baseUnit with baseUnit.DP decimal places; displayUnit is the unit shown.
''' baseUnit and displayUnit are fields, so callers can set their DP in place.
''' </summary>
Public Class measurementBlock
    Public number As Integer
    Public name As String
    ''' <summary>
    ''' Module × 16 + channel of the sensor; 255 for derived and module-fed blocks.
    ''' </summary>
    Public address As Integer
    Public SensorCode As Constans.SENSOR_CODE
    Public baseUnit As Unit
    Public displayUnit As Unit
    ''' <summary>
    ''' Consecutive failed readings: above 4 the block counts as failed, 6 marks a failed value.
    ''' </summary>
    Public errors As Integer
    Public updated As Boolean
    Public LastClearResult As Integer
    ''' <summary>
    ''' Highest raw value the sensor measures; updateSensorData reads it from the sensor. Until
    ''' then no reading counts as over range.
    ''' </summary>
    Public MeasureRange As Integer = Integer.MaxValue
    Public CalibGasName As String
    Public CalibPress As Integer
    Public PressCompensType As Integer
    Public arrPressSignals(,) As Integer
    Public intMaxCalibPts_CO2comp As Integer
    Public intMaxCalibGases_CO2comp As Integer

    Public Sub New()
    End Sub

    ''' <param name="unitCode">U_PHOTON_CODE of the base unit (255 = free unit).</param>
    ''' <param name="dp">Decimal places of the raw values.</param>
    Public Sub New(ByVal blockNo As Integer, ByVal address As Integer, ByVal unitCode As Integer, _
                   ByVal dp As Integer, ByVal sensorCode As Integer)
        Me.number = blockNo
        Me.name = modMain.getBlockName(blockNo)
        Me.address = address
        Me.SensorCode = CType(sensorCode, Constans.SENSOR_CODE)
        Me.baseUnit = modMain.getUnit(unitCode)
        Me.baseUnit.DP = dp
        Me.displayUnit = Me.baseUnit
    End Sub
End Class
