''' <summary>
''' State of the Peltier dryer module (CS6); CoolerTemp_new is the cooler set-point to send.
''' </summary>
Public Structure PeltierDryerSettings
    Public VersionBig As Integer
    Public VersionSmall As Integer
    Public DryerStatus As Integer
    Public DryerError As Integer
    Public CoolerTemp As Integer
    Public CoolerTemp_new As Integer
    Public CommErrors As Integer
End Structure
