''' <summary>
''' State of the PVH module (heated hose, pumps, valves, its temperature and pressure readings).
''' The *_new members are the set-points CheckPVHModule sends; ValvesState is the valve mask
''' (Constans.PVH_VALVES bits) the module last accepted, ValvesState_new the one to send.
''' </summary>
Public Structure PVHSettings
    Public PVHStatus As Integer
    Public PVHErrors As Integer
    Public PVHCommErrors As Integer
    Public HoseTemp As Integer
    Public HoseTemp_new As Integer
    Public HoseFilterTemp As Integer
    Public PumpEfficiency As Integer
    Public PumpEfficiency_new As Integer
    Public PumpEfficiency2 As Integer
    Public PumpEfficiency2_new As Integer
    Public ValvesState As Integer
    Public ValvesState_new As Integer
    Public Pdiff As Integer
    Public TGas As Integer
    Public THose As Integer
    Public TComp As Integer
    Public TAmb As Integer
    Public TFilter As Integer
    Public O2Parox As Integer

    Public Function GetValveState(ByVal valve As Constans.PVH_VALVES) As Constans.PVH_VALVE_STATE
        If (ValvesState And valve) = valve Then Return Constans.PVH_VALVE_STATE.On_
        Return Constans.PVH_VALVE_STATE.Off_
    End Function

    Public Sub SetValveState(ByVal valve As Constans.PVH_VALVES, ByVal state As Constans.PVH_VALVE_STATE)
        If state = Constans.PVH_VALVE_STATE.On_ Then
            ValvesState_new = ValvesState_new Or valve
        Else
            ValvesState_new = ValvesState_new And Not valve
        End If
    End Sub
End Structure
