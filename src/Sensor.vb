''' <summary>
''' A detected sensor in GlobalVariables.Sensors (AddSensorOnList): its block, the block's gas
''' name and the sensor's kind.
''' </summary>
Public Class Sensor
    Public BlockNo As Integer
    Public Name As String
    Public Type As Constans.Sensor_Type
End Class
