''' <summary>
''' Holds one fuel record as a set of public fields, filled in one step by the constructor, which
''' copies each argument into the field of the same name without validation. Callers then read and
''' write the fields directly, so nothing keeps them consistent with each other after construction.
''' </summary>
Public Class Fuel
    Public F_ID As Integer 'PK
    Public F_DATETIME As DateTime
    Public F_NAME As String
    Public F_MODE As Byte
    Public F_CO2_MAX As Double
    Public F_HV As Double
    Public F_A1 As Double
    Public F_B As Double
    Public F_APLHA As Double
    Public F_FUEL_O2_REL As Double
    Public F_VSS As Double
    Public F_VAIR As Double
    Public F_TYPE As Integer
    Public F_DT As Double
    Public F_UNIT As Double
    Public F_INFO As String
    Public Sub New(ByVal F_ID_ As Integer, _
                    ByVal F_DATETIME_ As Date, _
                    ByVal F_NAME_ As String, _
                    ByVal F_MODE_ As Byte, _
                    ByVal F_CO2_MAX_ As Double, _
                    ByVal F_HV_ As Double, _
                    ByVal F_A1_ As Double, _
                    ByVal F_B_ As Double, _
                    ByVal F_APLHA_ As Double, _
                    ByVal F_FUEL_O2_REL_ As Double, _
                    ByVal F_VSS_ As Double, _
                    ByVal F_VAIR_ As Double, _
                    ByVal F_TYPE_ As Integer, _
                    ByVal F_DT_ As Double, _
                    ByVal F_UNIT_ As Integer, _
                    ByVal F_INFO_ As String)
        F_ID = F_ID_
        F_DATETIME = F_DATETIME_
        F_NAME = F_NAME_
        F_MODE = F_MODE_
        F_CO2_MAX = F_CO2_MAX_
        F_HV = F_HV_
        F_A1 = F_A1_
        F_B = F_B_
        F_APLHA = F_APLHA_
        F_FUEL_O2_REL = F_FUEL_O2_REL_
        F_VSS = F_VSS_
        F_VAIR = F_VAIR_
        F_TYPE = F_TYPE_
        F_DT = F_DT_
        ' The constructor receives the unit as an Integer while the field is a Double, so the
        ' value is widened implicitly here; every Integer value converts exactly.
        F_UNIT = F_UNIT_
        F_INFO = F_INFO_
    End Sub
End Class
