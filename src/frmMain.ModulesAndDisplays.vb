' Polls the serially attached peripherals (Peltier dryer, Nafion dryer, analog output board,
' digital I/O board) and builds the result screens of the main form. Each Check routine takes an
' unused state object and works in two phases: while its global flag is False it sends a status
' query with argument 0, and if the reply carries the expected identity byte it sets bit 0 of
' EEPROM byte 30, restarts the module, configures it and sets the flag. Once the flag is True,
' later calls poll status with argument 1 and count failed replies, and enough failures clear the
' flag so that detection runs again. CheckDryers ends by turning the dryer and PVH data into one
' DryerState. The display part creates the controls, binds each display to a block number stored
' in the Settings table, and starts the graph threads.
Imports mPhoton_S.Constans
Imports mPhoton_S.clsCom
Imports mPhoton_S.GlobalVariables
Imports ImageLoader

Partial Public Class frmMain
  Inherits System.Windows.Forms.Form

  Public Sub CheckDryers(ByVal state As Object)

    Dim a() As Byte
    Dim bytBuf As Byte

    ' Detection and polling sit in separate If blocks on purpose, so a dryer detected here gets
    ' its first status poll later in this same call.
    If IsPeltierDryer = False Then
      'try to wake up Peltier dryer
      a = pCom.GSS_Status(TRANSMISSION_ROUTE.CS6_GS_PDR, 0, True, Nothing)
      If Not a Is Nothing Then
        If a(1) = &H84 Then
          ' Seeding CoolerTemp with 40 makes it differ from CoolerTemp_new in most cases, so the
          ' polling block sends the requested temperature right after detection.
          PeltierDryerData.CoolerTemp = 40
          PeltierDryerData.VersionBig = a(2)
          PeltierDryerData.VersionSmall = a(3)
          PeltierDryerData.DryerStatus = a(4)
          a = pCom.GSS_ReadMemory(TRANSMISSION_ROUTE.CS6_GS_PDR, 30, DryerMemoType.EEPROM, True, Nothing)
          ' If the read fails, bytBuf keeps its default of 0, so the value written back is just 1.
          If Not a Is Nothing Then bytBuf = a(1)
          pCom.GSS_WriteMemory(TRANSMISSION_ROUTE.CS6_GS_PDR, 30, DryerMemoType.EEPROM, bytBuf Or 1, True, Nothing)
          pCom.GSS_Restart(TRANSMISSION_ROUTE.CS6_GS_PDR, True, Nothing)
          'manual mode
          pCom.GSS_SetMode(TRANSMISSION_ROUTE.CS6_GS_PDR, DryerMode.PDR_Manual, &HFF, 0, True, Nothing)
          IsPeltierDryer = True
        End If
      Else
        ' A silent dryer has bit 0x80 of its status cleared, so the readiness test at the end of
        ' this method treats it as not ready.
        PeltierDryerData.DryerStatus = (PeltierDryerData.DryerStatus And &H7F)
        PeltierDryerData.DryerError = &HFE
      End If
    End If

    If IsPeltierDryer = True Then
      ' With argument 1 the reply holds the status in a(1) and the error code in a(2).
      a = pCom.GSS_Status(TRANSMISSION_ROUTE.CS6_GS_PDR, 1, True, Nothing)
      If Not a Is Nothing Then
        PeltierDryerData.CommErrors = 0
        PeltierDryerData.DryerError = a(2)
        PeltierDryerData.DryerStatus = a(1)

        If PeltierDryerData.CoolerTemp <> PeltierDryerData.CoolerTemp_new Then
          Dim b As Boolean
          'manual mode
          b = pCom.GSS_SetMode(TRANSMISSION_ROUTE.CS6_GS_PDR, DryerMode.PDR_Manual, 0, PeltierDryerData.CoolerTemp_new + 32768, True, Nothing)
          If b = True Then PeltierDryerData.CoolerTemp = PeltierDryerData.CoolerTemp_new
        End If
      Else
        ' Any good reply resets the counter, so only consecutive failures add up.
        PeltierDryerData.CommErrors = PeltierDryerData.CommErrors + 1
      End If
      ' The third consecutive failure (count 3) drops the dryer back to detection. The counter is
      ' reset only by a good status reply, so after re-detection a single failed poll (count 4)
      ' drops it again.
      If PeltierDryerData.CommErrors > 2 Then
        IsPeltierDryer = False
      End If
    End If

    If IsNafionDryer = False Then
      a = pCom.GSS_Status(TRANSMISSION_ROUTE.CS5_GS_NDR, 0, True, Nothing)
      If Not a Is Nothing Then
        If a(1) = &H80 Then
          IsNafionDryer = True
          NafionDryerData.VersionBig = a(2)
          NafionDryerData.VersionSmall = a(3)
          NafionDryerData.DryerStatus = a(4)
          ' Reset here because bytBuf may still hold the Peltier dryer's EEPROM byte from earlier
          ' in this call.
          bytBuf = 0
          a = pCom.GSS_ReadMemory(TRANSMISSION_ROUTE.CS5_GS_NDR, 30, DryerMemoType.EEPROM, True, Nothing)
          If Not a Is Nothing Then bytBuf = a(1)
          pCom.GSS_WriteMemory(TRANSMISSION_ROUTE.CS5_GS_NDR, 30, DryerMemoType.EEPROM, bytBuf Or 1, True, Nothing)
          pCom.GSS_Restart(TRANSMISSION_ROUTE.CS5_GS_NDR, True, Nothing)
          'manual mode
          pCom.GSS_SetMode(TRANSMISSION_ROUTE.CS5_GS_NDR, DryerMode.PDR_Manual, 0, 50, False, Nothing)
          'turn on ZERO
          pCom.GSS_SetMode(TRANSMISSION_ROUTE.CS5_GS_NDR, DryerMode.PDR_Manual, 3, 1, False, Nothing)

        End If
      Else
        ' The UInteger mask clears only bit 0x80 and keeps the other status bits.
        NafionDryerData.DryerStatus = (NafionDryerData.DryerStatus And &HFFFFFF7FUI)
      End If
    End If

    If IsNafionDryer = True Then
      a = pCom.GSS_Status(TRANSMISSION_ROUTE.CS5_GS_NDR, 1, True, Nothing)
      If Not a Is Nothing Then
        NafionDryerData.CommErrors = 0
        NafionDryerData.DryerStatus = a(1)
      Else
        NafionDryerData.CommErrors = NafionDryerData.CommErrors + 1
      End If
      If NafionDryerData.CommErrors > 2 Then
        IsNafionDryer = False
      End If
    End If

    'make PVHModule control
    CheckPVHModule(Nothing)

    ' CheckPVHModule runs just before this block, which reads PVHData. The result is NotReady when
    ' neither dryer status has bit 0x80 set, or when bit 16 of PVHErrors is set. Because And binds
    ' tighter than Or, the PVH test is combined with the whole dryer comparison.
    If ((PeltierDryerData.DryerStatus And &H80) Or (NafionDryerData.DryerStatus And &H80)) = 0 _
      Or PVHData.PVHErrors And 16 Then
      DryerState = DRYER_STATE.NotReady
    Else
      ' True is -1 in VB, so IsPeltierDryer = True And (status And &H40) is nonzero only when a
      ' Peltier dryer is present and its bit 0x40 is set. A PVH status without bit 0x80 also gives
      ' NotReady.
      If (IsPeltierDryer = True And (PeltierDryerData.DryerStatus And &H40)) _
        Or (PVHData.PVHStatus And &H80) = 0 Then
        DryerState = DRYER_STATE.NotReady
      Else
        Dim Temp As Integer
        Temp = PVHData.HoseTemp
        ' Best needs the cooler at or below its threshold (or no Peltier dryer) and a hose
        ' temperature above the threshold for the current gas. For example, with bolIsSO2 False
        ' and intHoseThresholdTemp 120, a hose at 130 gives Best and one at 110 gives Good.
        If (IsPeltierDryer = True And PeltierDryerData.CoolerTemp <= intCooler1ThresholdTemp) _
          Or IsPeltierDryer = False Then
          If (bolIsSO2 = True And Temp > intHoseSO2ThresholdTemp) _
            Or (bolIsSO2 = False And Temp > intHoseThresholdTemp) Then
            DryerState = DRYER_STATE.Best
          Else
            DryerState = DRYER_STATE.Good
          End If
        Else
          ' A Peltier cooler above its threshold caps the state at Good, whatever the hose
          ' temperature.
          DryerState = DRYER_STATE.Good
        End If
      End If
    End If

  End Sub

  Public Sub CheckAnaOutsConnection(ByVal state As Object)
    Dim a() As Byte
    If IsAnaOutsConnected = False Then
      a = pCom.AnaOuts_Status(True, Nothing)
      If Not a Is Nothing Then
        ' On first contact all 16 outputs (0 to 15) are zeroed and the LED masks cleared before
        ' the flag is set and InitAnaoutsBlocks runs. This method never clears IsAnaOutsConnected
        ' again.
        If a(1) = &H90 Then
          For B As Integer = 0 To 15
            pCom.AnaOuts_SetAnaout(B, 0, ANAOUTS_VALUE_UNIT.digs, True, Nothing)
          Next
          pCom.AnaOuts_Settings(0, 0, 0, 0, 0, False, Nothing)
          AnaOut_LedsOn = 0
          AnaOut_LedsBlink = 0
          IsAnaOutsConnected = True
          InitAnaoutsBlocks(pBuffers)
        End If
      End If
    End If
  End Sub

  Public Sub CheckDigitIOConnection(ByVal state As Object)
    Dim a() As Byte
    Dim bytBuf As Byte
    If IsDigitIOsConnected = False Then
      a = pCom.GSS_Status(TRANSMISSION_ROUTE.CS1_CT_DIO, 0, True, Nothing)
      If Not a Is Nothing Then
        If a(1) = &H94 Then
          a = pCom.GSS_ReadMemory(TRANSMISSION_ROUTE.CS1_CT_DIO, 30, DryerMemoType.EEPROM, True, Nothing)
          ' As in CheckDryers, a failed read leaves bytBuf at 0, so 1 is written.
          If Not a Is Nothing Then bytBuf = a(1)
          pCom.GSS_WriteMemory(TRANSMISSION_ROUTE.CS1_CT_DIO, 30, DryerMemoType.EEPROM, bytBuf Or 1, True, Nothing)
          pCom.GSS_Restart(TRANSMISSION_ROUTE.CS1_CT_DIO, True, Nothing)

          clsDigitIO.InitDigitIOs()


        End If
      End If
    Else 'scan digital inputs
      Dim digitIOhandler As clsDigitIO.DigIOFunction
      ' i from 0 to 6 makes digitIOhandler take the single-bit values 1, 2, 4 up to 64. Math.Pow
      ' returns a Double, which is converted implicitly to the enum.
      For i As UInt32 = 0 To 6
        digitIOhandler = Math.Pow(2, i)
        ' A function is dispatched only when its bit is pending in DigitInFunc2ToDo and not
        ' already set in DigitInFuncInProgress. Its pending bit is cleared before dispatch, so
        ' each request is handled once.
        If (DigitInFunc2ToDo And digitIOhandler) > 0 And (DigitInFuncInProgress And digitIOhandler) = 0 Then
          DigitInFuncInProgress = DigitInFuncInProgress Or digitIOhandler
          DigitInFunc2ToDo = DigitInFunc2ToDo And Not digitIOhandler
          Select Case digitIOhandler
            Case clsDigitIO.DigIOFunction.Tightness_test
              ' An active input moves a PLC run from washing to the pressure test, and an inactive
              ' input moves it from the pressure test to warming. Every other phase is left
              ' unchanged.
              If (DigitInputsActive And digitIOhandler) > 0 Then
                If WorkMode = Constans.Work_Mode.PLC And ModePhase = Mode_Phase.PLC_Washing Then
                  ModePhase = Mode_Phase.PLC_PressTest
                End If
              Else
                If WorkMode = Constans.Work_Mode.PLC And ModePhase = Mode_Phase.PLC_PressTest Then
                  ModePhase = Mode_Phase.Warming
                End If
              End If
              DigitInFuncInProgress = DigitInFuncInProgress And Not digitIOhandler
            Case clsDigitIO.DigIOFunction.Start_signal
              If (DigitInputsActive And digitIOhandler) > 0 Then
                If WorkMode = Constans.Work_Mode.PLC And ModePhase = Mode_Phase.PLC_Standby Then
                  ModePhase = Mode_Phase.PLC_Washing
                End If
              End If
              DigitInFuncInProgress = DigitInFuncInProgress And Not digitIOhandler
            Case clsDigitIO.DigIOFunction.Stop_signal
              If (DigitInputsActive And digitIOhandler) > 0 Then
                ' Stop forces PLC_Standby from any phase except standby itself and startup.
                If WorkMode = Constans.Work_Mode.PLC And ModePhase <> Mode_Phase.PLC_Standby And ModePhase <> Mode_Phase.PLC_Startup Then
                  ModePhase = Mode_Phase.PLC_Standby
                End If
              End If
              DigitInFuncInProgress = DigitInFuncInProgress And Not digitIOhandler
            Case clsDigitIO.DigIOFunction.Start_session
            Case clsDigitIO.DigIOFunction.Stop_session
            Case clsDigitIO.DigIOFunction.Stop_pump
              ' StopPumpByDIn simply mirrors the current input level.
              If (DigitInputsActive And digitIOhandler) > 0 Then
                StopPumpByDIn = True
              Else
                StopPumpByDIn = False
              End If
              DigitInFuncInProgress = DigitInFuncInProgress And Not digitIOhandler
            Case clsDigitIO.DigIOFunction.Zero_sensors
              If ModePhase = Mode_Phase.Warming Or _
                 ModePhase = Mode_Phase.Measurements Or _
                 ModePhase = Mode_Phase.Zeroing Then
                ' DoZeroing is queued to the UI thread, and the in-progress bit is left set, so
                ' further zero requests are not dispatched until that bit is cleared. Outside the
                ' warming, measurement and zeroing phases the request is dropped and its bit
                ' released.
                Me.BeginInvoke(New Dlg_NoArgs(AddressOf DoZeroing))
              Else
                DigitInFuncInProgress = DigitInFuncInProgress And Not digitIOhandler
              End If
            Case Else
              DigitInFuncInProgress = DigitInFuncInProgress And Not digitIOhandler
          End Select
        End If
      Next
    End If
    ' This method never changes DigitIOsConnError; it only reads it. A count above 4 clears the
    ' flag, so the next call redoes detection.
    If DigitIOsConnError > 4 Then
      IsDigitIOsConnected = False
      Exit Sub
    End If
  End Sub

  Private Sub StartSessionByDigiIn()

  End Sub

  Private Sub StopSessionByDigiIn()

  End Sub

  Public Sub SaveWorklog(ByVal State As Object)

    ' Invoke runs SaveWorkLogToDB synchronously on the UI thread. The log type is SAVING_RESULTS
    ' when session_1ID evaluates as true, and WORK otherwise.
    Dim a As Dlg_WorklogArg = AddressOf SaveWorkLogToDB
    If session_1ID Then
      Me.Invoke(a, Work_Log_Type.SAVING_RESULTS)
    Else
      Me.Invoke(a, Work_Log_Type.WORK)
    End If


  End Sub

#Region " Init functions "

  ''' <summary>
  ''' The order matters. The controls and the displaysScr entries must exist before initDispToBlock
  ''' fills them, and the graph threads created in the control builders are started only after the
  ''' bindings are set.
  ''' </summary>
  Private Sub initDisplays()
    CreateResultsControls_1()
    CreateResultsControls_2()
    CreateResultsControls_3()

    initDispToBlock()
    graph1_.startThreade()
    graph2_.startThreade()
    graph3_.startThreade()
    graph4_.startThreade()
    mGraph.graph_.startThreade()
    bigGraph.graph_.startThreade()
  End Sub

#End Region

#Region "Displays"

  Friend Sub initDispToBlock()

    ' The first pass unbinds every display (block -1) and resets big-graph variables 1 to 4 to a
    ' "---" placeholder. It loops over displaysScr2, so displaysScr1 is guarded by its own length.
    For i As Integer = 0 To displaysScr2.Length - 1
      Select Case i
        Case 1
          bigGraph.graph_.Variable_1 = -1
          bigGraph.setVariable(1, "---", getUnit(255), 0)
        Case 2
          bigGraph.graph_.Variable_2 = -1
          bigGraph.setVariable(2, "---", getUnit(255), 0)
        Case 3
          bigGraph.graph_.Variable_3 = -1
          bigGraph.setVariable(3, "---", getUnit(255), 0)
        Case 4
          bigGraph.graph_.Variable_4 = -1
          bigGraph.setVariable(4, "---", getUnit(255), 0)
      End Select
      If i < displaysScr1.Length Then
        displaysScr1(i).BlockNumber = -1
      End If
      displaysScr2(i).BlockNumber = -1
    Next

    Try
      ' Column names are built from the index, so screen 1 display 2 reads "SET_R1_D2". Only
      ' indexes 0 to 3 feed the big graph.
      Dim RsSettings As Collection = clsDataBase.mGetRecord(clsDataBase.TableName.Settings, "*", "", "")
      ' If no settings record comes back, every display stays at -1 and setDisplays is skipped.
      If Not RsSettings Is Nothing Then
        For i As Integer = 0 To displaysScr1.Length - 1
          If i < 4 Then
            bigGraph.setVariable(i, RsSettings.Item("SET_R3_D" & i))
          End If
          displaysScr1(i).BlockNumber = RsSettings.Item("SET_R1_D" & i)
        Next

        For i As Integer = 0 To displaysScr2.Length - 1
          displaysScr2(i).BlockNumber = RsSettings.Item("SET_R2_D" & i)
        Next

        setDisplays()
      End If
    Catch ex As Exception
      ' A missing column makes Collection.Item throw. The remaining bindings are skipped and the
      ' error goes only to the debug output.
      Debug.WriteLine("Exception in initDispToBlock(): " & ex.Message & vbCrLf & ex.StackTrace)
    End Try

  End Sub

#Region " Results form "


  Private Sub ResultsShow_1(ByVal bolVisible As Boolean)
    res1Bg.Visible = bolVisible
    disp18.Visible = bolVisible
    disp17.Visible = bolVisible
    disp16.Visible = bolVisible
    disp15.Visible = bolVisible
    disp14.Visible = bolVisible
    disp13.Visible = bolVisible
    disp12.Visible = bolVisible
    disp11.Visible = bolVisible
    mGraph.Visible = bolVisible

    ' Suspend is always the inverse of visibility, so the graph of a hidden screen is paused.
    ' ResultsShow_2 and ResultsShow_3 follow the same rule.
    mGraph.graph_.Suspend = Not bolVisible
  End Sub

  Private Sub ResultsShow_2(ByVal bolVisible As Boolean)
    res2Bg.Visible = bolVisible
    disp212.Visible = bolVisible
    disp211.Visible = bolVisible
    disp210.Visible = bolVisible
    disp29.Visible = bolVisible
    disp28.Visible = bolVisible
    disp27.Visible = bolVisible
    disp26.Visible = bolVisible
    disp25.Visible = bolVisible
    disp24.Visible = bolVisible
    disp23.Visible = bolVisible
    disp22.Visible = bolVisible
    disp21.Visible = bolVisible
    graphArea1_.Visible = bolVisible
    graphArea2_.Visible = bolVisible
    graphArea3_.Visible = bolVisible
    graphArea4_.Visible = bolVisible

    graph1_.Suspend = Not bolVisible
    graph2_.Suspend = Not bolVisible
    graph3_.Suspend = Not bolVisible
    graph4_.Suspend = Not bolVisible
  End Sub

  Private Sub ResultsShow_3(ByVal bolVisible As Boolean)
    bigGraph.Visible = bolVisible
    bigGraph.graph_.Suspend = Not bolVisible
  End Sub

#End Region

#Region " Results controls creation "

  Public Sub CreateResultsControls_3()
    ' The big graph fills the area below the 50-pixel top band and stays hidden until
    ' ResultsShow_3 shows it.
    bigGraph = New clsGraph
    bigGraph.Location = New Point(0, 50)
    bigGraph.Visible = False
    Controls.Add(bigGraph)
  End Sub

  Public Sub CreateResultsControls_2()

    res2Bg = New PictureBox
    disp212 = New clsResDisplay
    disp211 = New clsResDisplay
    disp210 = New clsResDisplay
    disp29 = New clsResDisplay
    disp28 = New clsResDisplay
    disp27 = New clsResDisplay
    disp26 = New clsResDisplay
    disp25 = New clsResDisplay
    disp24 = New clsResDisplay
    disp23 = New clsResDisplay
    disp22 = New clsResDisplay
    disp21 = New clsResDisplay
    res2Bg.Size = New Size(640, 380)
    res2Bg.Location = New Point(0, 50)
    res2Bg.Image = clsResources.getBitmap("bg_Results2")
    res2Bg.Visible = False

    ' The small displays form two rows at y 292 and 362, in columns at x 6, 164, 324 and 484. Each
    ' is stored in displaysScr2 at index DisplayNumber - 21, so disp212 (32) goes to slot 11.
    disp212.DisplayType = clsResDisplay.DispType.Small
    disp212.DisplayNumber = 32
    disp212.Location = New Point(484, 362)
    disp212.Name = "disp12"
    disp212.Visible = False
    displaysScr2(11) = disp212

    disp211.DisplayType = clsResDisplay.DispType.Small
    disp211.DisplayNumber = 31
    disp211.Location = New Point(324, 362)
    disp211.Name = "disp11"
    disp211.Visible = False
    displaysScr2(10) = disp211

    disp210.DisplayType = clsResDisplay.DispType.Small
    disp210.DisplayNumber = 30
    disp210.Location = New Point(164, 362)
    disp210.Name = "disp10"
    disp210.Visible = False
    displaysScr2(9) = disp210

    disp29.DisplayType = clsResDisplay.DispType.Small
    disp29.DisplayNumber = 29
    disp29.Location = New Point(6, 362)
    disp29.Name = "disp5"
    disp29.Visible = False
    displaysScr2(8) = disp29

    disp28.DisplayType = clsResDisplay.DispType.Small
    disp28.DisplayNumber = 28
    disp28.Location = New Point(484, 292)
    disp28.Name = "disp8"
    disp28.Visible = False
    displaysScr2(7) = disp28

    disp27.DisplayType = clsResDisplay.DispType.Small
    disp27.DisplayNumber = 27
    disp27.Location = New Point(324, 292)
    disp27.Name = "disp7"
    disp27.Visible = False
    displaysScr2(6) = disp27

    disp26.DisplayType = clsResDisplay.DispType.Small
    disp26.DisplayNumber = 26
    disp26.Location = New Point(164, 292)
    disp26.Name = "disp6"
    disp26.Visible = False
    displaysScr2(5) = disp26

    disp25.DisplayType = clsResDisplay.DispType.Small
    disp25.DisplayNumber = 25
    disp25.Location = New Point(6, 292)
    disp25.Name = "disp5"
    disp25.Visible = False
    displaysScr2(4) = disp25

    ' The four big displays are stacked 59 pixels apart from y 55, each with a graph area at x 410
    ' on the same row. NameChanged on them triggers setDisp.
    disp24.DisplayType = clsResDisplay.DispType.Big_With_Graph
    disp24.DisplayNumber = 24
    disp24.Location = New Point(5, 232)
    disp24.Name = "disp4"
    disp24.Visible = False
    AddHandler disp24.NameChanged, AddressOf setDisp
    displaysScr2(3) = disp24

    disp23.DisplayType = clsResDisplay.DispType.Big_With_Graph
    disp23.DisplayNumber = 23
    disp23.Location = New Point(5, 173)
    disp23.Name = "disp3"
    disp23.Visible = False
    AddHandler disp23.NameChanged, AddressOf setDisp
    displaysScr2(2) = disp23

    disp22.DisplayType = clsResDisplay.DispType.Big_With_Graph
    disp22.DisplayNumber = 22
    disp22.Location = New Point(5, 114)
    disp22.Name = "disp2"
    disp22.Visible = False
    AddHandler disp22.NameChanged, AddressOf setDisp
    displaysScr2(1) = disp22

    disp21.DisplayType = clsResDisplay.DispType.Big_With_Graph
    disp21.DisplayNumber = 21
    disp21.Location = New Point(5, 55)
    disp21.Name = "disp1"
    disp21.Visible = False
    AddHandler disp21.NameChanged, AddressOf setDisp
    displaysScr2(0) = disp21

    graph1_ = New clsGraphData(224, 52, 5924205, 0, False)
    graph2_ = New clsGraphData(224, 52, 5924205, 0, False)
    graph3_ = New clsGraphData(224, 52, 5924205, 0, False)
    graph4_ = New clsGraphData(224, 52, 5924205, 0, False)

    graphArea1_ = New clsGraphArea
    graphArea1_.Graph = graph1_
    graphArea1_.Visible = False
    graphArea1_.Location = New Point(410, 55)

    graphArea2_ = New clsGraphArea
    graphArea2_.Graph = graph2_
    graphArea2_.Visible = False
    graphArea2_.Location = New Point(410, 114)

    graphArea3_ = New clsGraphArea
    graphArea3_.Graph = graph3_
    graphArea3_.Visible = False
    graphArea3_.Location = New Point(410, 173)

    graphArea4_ = New clsGraphArea
    graphArea4_.Graph = graph4_
    graphArea4_.Visible = False
    graphArea4_.Location = New Point(410, 232)

    ' makeThreade only prepares the graph threads; initDisplays starts them later with
    ' startThreade.
    graph1_.makeThreade(Nothing)
    graph2_.makeThreade(Nothing)
    graph3_.makeThreade(Nothing)
    graph4_.makeThreade(Nothing)

    Controls.Add(disp212)
    Controls.Add(disp211)
    Controls.Add(disp210)
    Controls.Add(disp29)
    Controls.Add(disp28)
    Controls.Add(disp27)
    Controls.Add(disp26)
    Controls.Add(disp25)
    Controls.Add(disp24)
    Controls.Add(disp23)
    Controls.Add(disp22)
    Controls.Add(disp21)
    Controls.Add(graphArea1_)
    Controls.Add(graphArea2_)
    Controls.Add(graphArea3_)
    Controls.Add(graphArea4_)
    ' The background is added last, and Windows Forms places later-added controls further back in
    ' z-order, so it stays behind the displays.
    Controls.Add(res2Bg)
  End Sub

#End Region

#End Region

End Class
