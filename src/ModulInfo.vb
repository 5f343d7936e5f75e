''' <summary>
''' A module found on the analyser (GlobalVariables.Modules(Slot)), filled by AddModule from its
''' status reply.
''' </summary>
Public Class ModulInfo
    Public Slot As Integer
    Public Type As Constans.Module_Type
    Public SensorType As Constans.Sensor_Type
    Public Name As String
    Public SerialNo As String
    Public Firmware As String
    Public ProductionDate As Date
    ''' <summary>
    ''' Block of the first sensor found on the module; 255 until one is.
    ''' </summary>
    Public BlockNo As Integer = 255
    Public IDinDB As Integer
End Class
