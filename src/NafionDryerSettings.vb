''' <summary>
''' State of the Nafion dryer module (CS5) as its status replies give it.
''' </summary>
Public Structure NafionDryerSettings
    Public VersionBig As Integer
    Public VersionSmall As Integer
    Public DryerStatus As Integer
    Public CommErrors As Integer
End Structure
