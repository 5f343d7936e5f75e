''' <summary>
''' Holds the settings of one digital input or output channel, and loads the whole eight-input,
''' eight-output set. InitDigitIOs reads a database record and the device's current input byte, then
''' fills the shared arrays arrDigitInputs and arrDigitOutputs. It also resets the shared input and
''' output state values and sends mode settings to the device. It sets IsDigitIOsConnected from the
''' device's reply, so it must run before those arrays or that flag are used. Copy makes an
''' independent duplicate of one channel.
''' </summary>
Public Class clsDigitIO
    Public IOType As DigIO_Type
    Public IOFunction As DigIOFunction
    Public IOSignal As DigIOSignals
    Public IOPolarity As Integer
    Public IOTriggerSrc As Integer '0 - AIN1, 1 - AIN2
    Public IOTriggerV1 As Integer
    Public IOTriggerV2 As Integer
    Enum DigIO_Type As Byte
        DigInput = 0
        DigOutput = 1
    End Enum
    ''' <summary>
    ''' The function values are distinct powers of two, so each one occupies a single bit.
    ''' </summary>
    Enum DigIOFunction As UInteger
        Start_signal = 1 'アクティブ時に測定を開始するトリガー信号（パルスまたはエッジ）
        Stop_signal = 2 'アクティブ時にアイドルモードへ移動する信号
        Tightness_test = 4 '測定を中断してリークテストを開始する信号
        Start_session = 8
        Stop_session = 16
        Stop_pump = 32 ' Функционал пропадает
        Zero_sensors = 64
    End Enum
    ''' <summary>
    ''' Apart from TurnOff, which is zero, each signal value is a single bit.
    ''' </summary>
    Enum DigIOSignals As UInteger
        TurnOff = 0
        Leakage_Test_Passed = 1 'リークテスト完了時にON。測定開始（Start_signalパルス）後はOFF。
        Measurements = 2 '測定中にON。停止シグナル（Stop_signal）を受信したらOFF。
        Ventilation = 4 'アイドルモードに変わるとON。測定中にOFFに。
        Zeroing_required = 8 'ゼロ設定が必要な場合にON。ゼロ設定後はOFF。
        Flow2low = 16 '流量が少なすぎる場合にON。
        Error_ = 32 '機器でエラーが発生した場合にON。
        Trigger = 64 '測定トリガー
        Photon_ready = 128
    End Enum
    Public Shared Sub InitDigitIOs()
        ' The settings come from the row with DIO_ID=1. If there is no such row, nothing below
        ' runs, and the arrays and IsDigitIOsConnected keep their old values.
        Dim rs As Collection = clsDataBase.mGetRecord(clsDataBase.TableName.DigitIOs, "*", "DIO_ID=1", "")
        If Not rs Is Nothing Then
            Dim bData() As Byte
            bData = pCom.GSS_ReadMemory(clsCom.TRANSMISSION_ROUTE.CS1_CT_DIO, 1, clsCom.DryerMemoType.TNTC0, True, Nothing)
            ' Byte 1 of the reply holds the input bits. If the read returns Nothing,
            ' DigitInputsState keeps its previous value.
            If Not (bData Is Nothing) Then DigitInputsState = bData(1)
            DigitInputsActive = 0
            ' The last-seen input state starts equal to the current state.
            DigitLastInputsState = DigitInputsState
            Dim dword As UInteger
            ' Each array has eight elements, indices 0 to 7, one per channel.
            arrDigitInputs = New clsDigitIO(7) {}
            arrDigitOutputs = New clsDigitIO(7) {}
            For idx As Integer = 0 To 7
                arrDigitInputs(idx) = New clsDigitIO
                With arrDigitInputs(idx)
                    .IOType = DigIO_Type.DigInput
                    .IOFunction = CType(rs("DIO_IN" & idx.ToString & "_FUNC"), UInteger)
                    .IOPolarity = CType(rs("DIO_IN" & idx.ToString & "_POL"), Integer)
                End With
                arrDigitOutputs(idx) = New clsDigitIO
                With arrDigitOutputs(idx)
                    .IOType = DigIO_Type.DigOutput
                    .IOSignal = CType(rs("DIO_OUT" & idx.ToString & "_FUNC"), UInteger)
                    .IOPolarity = CType(rs("DIO_OUT" & idx.ToString & "_POL"), Integer)
                    .IOTriggerSrc = CType(rs("DIO_OUT" & idx.ToString & "_TSRC"), Integer)
                    .IOTriggerV1 = CType(rs("DIO_OUT" & idx.ToString & "_TV1"), Integer)
                    .IOTriggerV2 = CType(rs("DIO_OUT" & idx.ToString & "_TV2"), Integer)
                    ' The mask gets bit idx for each output set exactly to Error_ or Flow2low. For
                    ' example, outputs 1 and 3 give 2 + 8 = 10.
                    If .IOSignal = DigIOSignals.Error_ Or .IOSignal = DigIOSignals.Flow2low Then dword = dword Or 2 ^ idx
                End With
            Next idx
            DigitOutputsState = 0
            pCom.GSS_SetMode(clsCom.TRANSMISSION_ROUTE.CS1_CT_DIO, clsCom.DryerMode.PDR_Manual, 1, 43690, True, Nothing)
            pCom.GSS_SetMode(clsCom.TRANSMISSION_ROUTE.CS1_CT_DIO, clsCom.DryerMode.PDR_Manual, 2, 43690, True, Nothing)
            pCom.GSS_SetMode(clsCom.TRANSMISSION_ROUTE.CS1_CT_DIO, clsCom.DryerMode.PDR_Manual, 3, CInt(dword), True, Nothing)
            ' All outputs are written as zero last. Only the result of this call sets
            ' IsDigitIOsConnected; the results of the three calls above are ignored.
            If pCom.GSS_SetMode(clsCom.TRANSMISSION_ROUTE.CS1_CT_DIO, clsCom.DryerMode.PDR_Manual, 0, CInt(DigitOutputsState), True, Nothing) Then
                IsDigitIOsConnected = True
            Else
                IsDigitIOsConnected = False
            End If
        End If
    End Sub
    Public Shared Function Copy(ByVal srcDigitIO As clsDigitIO) As clsDigitIO
        ' A Nothing source gives Nothing. Otherwise a new instance receives all seven value
        ' fields, so later changes to one object do not affect the other.
        If srcDigitIO Is Nothing Then Return Nothing
        Dim dstDigitIO As New clsDigitIO
        With dstDigitIO
            .IOSignal = srcDigitIO.IOSignal
            .IOFunction = srcDigitIO.IOFunction
            .IOPolarity = srcDigitIO.IOPolarity
            .IOTriggerSrc = srcDigitIO.IOTriggerSrc
            .IOTriggerV1 = srcDigitIO.IOTriggerV1
            .IOTriggerV2 = srcDigitIO.IOTriggerV2
            .IOType = srcDigitIO.IOType
        End With
        Return dstDigitIO
    End Function
End Class
