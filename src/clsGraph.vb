''' <summary>
''' Shows up to four measured variables as a graph, with a name and current value for each, plus
''' average, maximum and minimum readouts and a vertical bar for the active variable. The
''' constructor hands repaintGraph to graph_ as its callback. repaintGraph moves onto the UI thread
''' through Invoke, and repaint then runs checkUnits, setValues and the layout of the bar and
''' average label in that order. The shared members hold the state of an archived session.
''' loadSession fills them, shows a progress window driven by the shared progress methods, and
''' starts a loader thread; unloadSession returns the displays to live data.
''' </summary>
Public Class clsGraph
#Region "Variables & Properties"
  ''' <summary>
  ''' Unit and decimal places per variable, indexed 0 to 3; the name-based setVariable overload
  ''' takes a 1-based number and subtracts 1, the block-based one uses the index directly.
  ''' </summary>
  Friend units_(3) As Unit
  Friend dpPoints_(3) As Integer
  ''' <summary>
  ''' Indices 0 to 3 and 4 to 7 are two label sets for the same variables; setActiveVar reaches the
  ''' second set by adding 4 to the variable index.
  ''' </summary>
  Friend tabLabels(7) As Control

  ''' <summary>Graph data</summary>
  Friend graph_ As clsGraphData

  ''' <summary>Graph image</summary>
  Private bmpGraph_ As Bitmap
  ''' <summary>Graph background</summary>
  Private bg_ As Bitmap

  ''' <summary>
  ''' Index 0 to 3 of the variable whose average, maximum and minimum are shown, or -1 when none is.
  ''' </summary>
  Private activeVariable_ As Integer
  ''' <summary>
  ''' Set by mouse_Up and polled by varChange to tell a short tap from a long press.
  ''' </summary>
  Private up As Boolean

  ''' <summary>
  ''' Both arrays are indexed by variable 0 to 3, matching graph_ variable numbers.
  ''' </summary>
  Private arrLabNames(3) As clsLabel2
  Private arrLabValues(3) As clsLabel2

  ''' <summary>
  ''' Cycle numbers present in the loaded session in ascending order; intSessCycle2 is an index into
  ''' it and intSessCycle is the cycle number at that index.
  ''' </summary>
  Public Shared arrCycles() As Integer
  ''' <summary>
  ''' True when the session numbers cycles from 0, so repaint adds 1 to show a 1-based position.
  ''' </summary>
  Public Shared bolCycleCorrection As Boolean
  Public Shared intSessionID As Integer
  Public Shared intSessCycle As Integer
  Public Shared intSessCycle2 As Integer
  Public Shared intSessCycles As Integer
  Public Shared bolCycleLoading As Boolean
  Public Shared sessionStart As Date
  Public Shared sessionDuration As TimeSpan
  Public Shared frmProgress As mDecisionWindow
#End Region

  Public Sub New()
    InitializeComponent()

    labValue_1.TextAlign = clsLabel2.TextAlignType.BottomCenter
    labValue_2.TextAlign = clsLabel2.TextAlignType.BottomCenter
    labValue_3.TextAlign = clsLabel2.TextAlignType.BottomCenter
    labValue_4.TextAlign = clsLabel2.TextAlignType.BottomCenter

    labVar1_Name.TextAlign = clsLabel2.TextAlignType.TopCenter
    labVar2_Name.TextAlign = clsLabel2.TextAlignType.TopCenter
    labVar3_Name.TextAlign = clsLabel2.TextAlignType.TopCenter
    labVar4_Name.TextAlign = clsLabel2.TextAlignType.TopCenter

    ' Registers the callback the graph data calls when it has new data to draw.
    graph_.makeThreade(AddressOf repaintGraph)
  End Sub

#Region "Progrees window"
  ''' <summary>
  ''' The progress methods use frmProgress, so they only work after loadSession has created it.
  ''' </summary>
  Public Shared Sub addProgress()
    frmProgress.ProgressValue += 1
  End Sub

  Public Shared Sub closeProgress()
    frmProgress.Close()
    frmProgress.Dispose()
  End Sub

  Public Shared Sub setMax(ByVal value As Integer)
    frmProgress.ProgressMax = value
  End Sub

  ''' <summary>
  ''' sessionCycle_ is a position in the cycle list built below, not a cycle number; the default 0
  ''' selects the first cycle found.
  ''' </summary>
  Public Shared Sub loadSession(ByVal sessionID_ As Integer, Optional ByVal sessionCycle_ As Integer = 0)
    intSessionID = sessionID_
    intSessCycle2 = sessionCycle_

    frmProgress = New mDecisionWindow(cDecisionWindow.PROGRESS, cDecisionIco.SANDGLASS, arrLang("frmGraph_001"), arrLang("frmGraph_002"), False, clsLabel2.TextAlignType.MiddleCenter, Nothing, Nothing)
    frmProgress.BringToFront()
    frmProgress.TopMost = True
    frmProgress.Show()
    frmProgress.ProgressMin = 0

    arrCycles = Nothing
    sessionStart = clsDataBase.mGetField(clsDataBase.TableName.Session, "S_DATE_CREATION", "S_ID = " & intSessionID.ToString, "")

    sessionDuration = FindSessionTime(sessionID_)

    ' The session's work mode decides how the list of cycles is built.
    Dim [type] As Work_Mode = CByte(clsDataBase.mGetField(clsDataBase.TableName.Session, "S_TYPE", "S_ID = " & intSessionID.ToString, ""))
    ' Cycle number of the most recently inserted result row, taken as the session's last cycle.
    intSessCycles = clsDataBase.mGetField(clsDataBase.TableName.Result, "R_CYCLE_NUMBER", "R_SESSION_1 = " & intSessionID.ToString, "R_ID DESC")

    Select Case [type]
      ' Modes with no separate cycles get a single entry 0, shown as 1 of 1.
      Case Work_Mode.Continous, Work_Mode.XL, Work_Mode.PLC
        ReDim arrCycles(0)
        arrCycles(0) = 0
        bolCycleCorrection = True

      Case Work_Mode.Cyclic, Work_Mode.DelayedCyclic
        Dim first_Cycle As Integer = clsDataBase.mGetField(clsDataBase.TableName.Result, "R_CYCLE_NUMBER", "R_SESSION_1 = " & intSessionID.ToString, "R_ID ASC")
        ' With cycles 0 to 3 the list is {0,1,2,3} with correction on; with cycles 1 to 3 it is
        ' {1,2,3} with correction off. The Byte counters only cover cycle numbers up to 255.
        If first_Cycle = 0 Then
          ReDim arrCycles(intSessCycles)
          Dim i As Byte

          For i = 0 To intSessCycles
            arrCycles(i) = i
          Next
          bolCycleCorrection = True
        Else
          ReDim arrCycles(intSessCycles - 1)
          Dim i As Byte

          For i = 1 To intSessCycles
            arrCycles(i - 1) = i
          Next
          bolCycleCorrection = False
        End If

      ' This mode always has exactly three cycles numbered 1 to 3.
      Case Work_Mode._3XL
        ReDim arrCycles(2)
        arrCycles(0) = 1
        arrCycles(1) = 2
        arrCycles(2) = 3

        bolCycleCorrection = False


      ' Probes every cycle number between the lowest and highest recorded one and keeps only those
      ' with result rows; flags exist for numbers 0 to 24 only.
      Case Work_Mode.TimeTable
        Dim firstCycle As Integer = clsDataBase.mGetField(clsDataBase.TableName.Result, "R_CYCLE_NUMBER", "R_SESSION_1 = " & intSessionID.ToString, "R_CYCLE_NUMBER ASC")
        Dim lastCycle As Integer = clsDataBase.mGetField(clsDataBase.TableName.Result, "R_CYCLE_NUMBER", "R_SESSION_1 = " & intSessionID.ToString, "R_CYCLE_NUMBER DESC")
        Dim lstData As Collection
        Dim cycleNo As Integer = 0

        Dim singleCycleExist(24) As Boolean
        Array.Clear(singleCycleExist, 0, 25)
        For i As Integer = firstCycle To lastCycle
          lstData = clsDataBase.mGetRecord(clsDataBase.TableName.Result, "*", "R_CYCLE_NUMBER =  " & i.ToString & " AND R_SESSION_1 = " & intSessionID.ToString, "")
          If Not lstData Is Nothing Then
            cycleNo += 1
            singleCycleExist(i) = True
          End If
          lstData = Nothing
        Next

        ' Cycle numbers are collected in ascending order, so found cycles 2, 3 and 5 give
        ' arrCycles = {2,3,5}.
        ReDim arrCycles(cycleNo - 1)

        Dim t As Integer = 0
        For i As Integer = 0 To singleCycleExist.Length - 1
          If singleCycleExist(i) Then
            arrCycles(t) = i
            t = t + 1
          End If
        Next
        bolCycleCorrection = False
    End Select

    ' Converts the requested position into the actual cycle number.
    intSessCycle = arrCycles(intSessCycle2)

    ' Loading runs on its own thread so the progress window stays responsive.
    Dim th As New Threading.Thread(AddressOf loadSession_th)
    th.Start()
    bigGraph.labSessions.Visible = True
  End Sub

  ''' <summary>
  ''' Does nothing to the displays while a cycle is loading. Otherwise it clears archive mode,
  ''' resets every graph, restores the live measurement blocks and recolours the large graph. The
  ''' temporary buffers are cleared in both cases.
  ''' </summary>
  Public Shared Sub unloadSession()
    If Not bolCycleLoading Then
      bolArchiveSession = False

      graph1_.Reset()
      graph2_.Reset()
      graph3_.Reset()
      graph4_.Reset()
      mGraph.graph_.Reset()
      mGraph.graph_.Refresh()

      pMeasureBlocks_tmp = pMeasureBlocks
      bigGraph.graph_.Reset()
      bigGraph.setPhaseColors(MainForm.FindHiError)

      MainForm.setDisplays()
    End If

    pBuffers_tmp.clearBuffers()
  End Sub
#End Region

#Region "Functions"
  ''' <summary>
  ''' Builds the label as "name [unit]", or just the name when the unit has an empty name.
  ''' </summary>
  Friend Sub setVariable(ByVal variableNo As Integer, ByVal name As String, ByVal unit_ As Unit, ByVal dp_ As Integer)
    units_(variableNo - 1) = unit_
    dpPoints_(variableNo - 1) = dp_

    Dim label As String

    If Not unit_.Name.Equals("") Then
      label = name & " [" & unit_.ToString & "]"
    Else
      label = name
    End If

    Select Case variableNo
      Case 1
        labVar1_Name.Text = label
      Case 2
        labVar2_Name.Text = label
      Case 3
        labVar3_Name.Text = label
      Case 4
        labVar4_Name.Text = label
    End Select
  End Sub

  ''' <summary>
  ''' Uses a 0-based variable number and returns at once if the block is already assigned. A block
  ''' number outside pMeasureBlocks_tmp becomes -1, which clears both labels. A valid index whose
  ''' block is Nothing gets the name alone and getUnit(255).
  ''' </summary>
  Friend Sub setVariable(ByVal variableNo As Integer, ByVal blockNo As Integer)
    If graph_.getBlockNumber(variableNo) = blockNo Then Return

    If blockNo > -1 And blockNo < pMeasureBlocks_tmp.Length Then
      If pMeasureBlocks_tmp(blockNo) Is Nothing Then
        arrLabNames(variableNo).Text = getBlockName(blockNo)
        graph_.setVariable(variableNo, blockNo, 0, True, 1)
        units_(variableNo) = getUnit(255)
        dpPoints_(variableNo) = units_(variableNo).DP
        Return
      End If
    Else
      blockNo = -1
    End If

    If blockNo = -1 Then
      arrLabNames(variableNo).Text = "---"
      arrLabValues(variableNo).Text = "---"
      graph_.setVariable(variableNo, blockNo, 0, True, 1)
    Else
      graph_.setVariable(variableNo, blockNo, 0, True, 1)
      units_(variableNo) = pMeasureBlocks_tmp(blockNo).displayUnit
      dpPoints_(variableNo) = pMeasureBlocks_tmp(blockNo).displayUnit.DP

      ' The unit goes in brackets only when it has a name, as in the other overload.
      If Not units_(variableNo).Name.Equals("") Then
        arrLabNames(variableNo).Text = getBlockName(blockNo) & " [" & units_(variableNo).ToString & "]"
      Else
        arrLabNames(variableNo).Text = getBlockName(blockNo)
      End If
    End If
  End Sub

  ''' <summary>
  ''' The scheme sets the label text colour; only RESULTS_ARCHIVE also changes the shared
  ''' background. The background is applied to this control and the graph areas of mGraph. Button
  ''' images follow bolArchiveSession, not the scheme.
  ''' </summary>
  Friend Sub setPhaseColors(ByVal scheme As Colors_Scheme)
    Dim clrBk As Color = ColorFromRgb(&H5A656D)
    Dim clrFont As Color = ColorFromRgb(&HEDF1F6)

    Select Case scheme
      Case Colors_Scheme.RESULTS_DEFAULT
        clrFont = ColorFromRgb(&HEDF1F6)
      Case Colors_Scheme.RESULTS_USELESS
        clrFont = ColorFromRgb(&H7A7A7B)
      Case Colors_Scheme.RESULTS_UNSAFE
        clrFont = ColorFromRgb(&HEFBABD)
      Case Colors_Scheme.RESULTS_ERROR
        clrFont = ColorFromRgb(&HFF0000)
      Case Colors_Scheme.RESULTS_ARCHIVE
        clrFont = ColorFromRgb(&H0)
        clrBk = ColorFromRgb(&H647C65)
    End Select

    labMaxVal.ForeColor = clrFont
    labMinVal.ForeColor = clrFont
    labMaxVal.BackColor = clrBk
    labMinVal.BackColor = clrBk
    labAvr.BackColor = clrBk

    graphArea_.BackColor = clrBk
    graph_.BgColor = clrBk
    graphArea1_.BackColor = clrBk
    graphArea2_.BackColor = clrBk
    graphArea3_.BackColor = clrBk
    graphArea4_.BackColor = clrBk
    mGraph.gArea.BackColor = clrBk
    mGraph._var1.BackColor = clrBk
    mGraph._var2.BackColor = clrBk
    mGraph._var3.BackColor = clrBk
    mGraph._var4.BackColor = clrBk

    If bolArchiveSession Then
      btnVar1.IMG_Normal = clsResources.getBitmap("btn_Graph_Val1_arch_Off")
      btnVar1.IMG_Active = clsResources.getBitmap("btn_Graph_Val1_arch_On")

      btnVar2.IMG_Normal = clsResources.getBitmap("btn_Graph_Val2_arch_Off")
      btnVar2.IMG_Active = clsResources.getBitmap("btn_Graph_Val2_arch_On")

      btnVar3.IMG_Normal = clsResources.getBitmap("btn_Graph_Val3_arch_Off")
      btnVar3.IMG_Active = clsResources.getBitmap("btn_Graph_Val3_arch_On")

      btnVar4.IMG_Normal = clsResources.getBitmap("btn_Graph_Val4_arch_Off")
      btnVar4.IMG_Active = clsResources.getBitmap("btn_Graph_Val4_arch_On")
      Refresh()
    Else
      btnVar1.IMG_Normal = clsResources.getBitmap("btn_Graph_Val1_Off")
      btnVar1.IMG_Active = clsResources.getBitmap("btn_Graph_Val1_On")

      btnVar2.IMG_Normal = clsResources.getBitmap("btn_Graph_Val2_Off")
      btnVar2.IMG_Active = clsResources.getBitmap("btn_Graph_Val2_On")

      btnVar3.IMG_Normal = clsResources.getBitmap("btn_Graph_Val3_Off")
      btnVar3.IMG_Active = clsResources.getBitmap("btn_Graph_Val3_On")

      btnVar4.IMG_Normal = clsResources.getBitmap("btn_Graph_Val4_Off")
      btnVar4.IMG_Active = clsResources.getBitmap("btn_Graph_Val4_On")
      Refresh()
    End If
  End Sub
#End Region

#Region "Private functions"
  ''' <summary>
  ''' Called from the graph data's thread; Invoke runs repaint on the UI thread and waits for it to
  ''' finish.
  ''' </summary>
  Private Sub repaintGraph()
    Dim a As New Dlg_NoArgs(AddressOf repaint)
    Invoke(a)
  End Sub

  ''' <summary>
  ''' Stops at the first variable with no block or a Nothing block, so later variables keep their
  ''' previous unit and label. Blocks 14 and 15 use the global pressure-difference and
  ''' atmospheric-pressure units, blocks whose base unit has PhotonCode 2 use UnitTemp, and all
  ''' others use the block's display unit.
  ''' </summary>
  Private Sub checkUnits()
    Dim blockNo As Integer
    Dim txt As String

    For i As Integer = 0 To 3
      blockNo = graph_.getBlockNumber(i)
      If blockNo = -1 Then Exit For
      If pMeasureBlocks_tmp(blockNo) Is Nothing Then Exit For
      txt = ""

      If blockNo = 14 Then
        units_(i) = getUnit(GlobalVariables.UnitPressDiff, pMeasureBlocks_tmp(14).baseUnit)
        txt = getBlockName(blockNo) & " [" & units_(i).ToString & "]"
      ElseIf blockNo = 15 Then
        units_(i) = getUnit(GlobalVariables.UnitPressAtm, pMeasureBlocks_tmp(15).baseUnit)
        txt = getBlockName(blockNo) & " [" & units_(i).ToString & "]"
      ElseIf pMeasureBlocks_tmp(blockNo).baseUnit.PhotonCode = 2 Then
        units_(i) = getUnit(UnitTemp, pMeasureBlocks_tmp(blockNo).baseUnit)
        txt = getBlockName(blockNo) & " [" & units_(i).ToString & "]"
      Else
        units_(i) = pMeasureBlocks_tmp(blockNo).displayUnit
        txt = getBlockName(blockNo) & " [" & units_(i).ToString & "]"
      End If

      arrLabNames(i).Text = txt
    Next
  End Sub

  ''' <summary>
  ''' For each variable it shows "---" when no block is assigned, the block has more than 4 errors
  ''' or the last value is -32768. Otherwise it converts the raw value from the block's base unit to
  ''' units_ and formats it. Only the active variable updates the average, maximum and minimum
  ''' labels, which are blanked when no variable is active.
  ''' </summary>
  Private Sub setValues()
    Dim value As Integer
    Dim block As measurementBlock


    For i As Integer = 0 To 3
      If graph_.getBlockNumber(i) = -1 Then
        arrLabValues(i).Text = "---"
        If i = activeVariable_ Then
          labAvr.Text = "---"
          labMaxVal.Text = "---"
          labMinVal.Text = "---"
          labAvr.ForeColor = graph_.getColor(activeVariable_)
        End If
      Else
        block = pMeasureBlocks_tmp(graph_.getBlockNumber(i))
        ' A Nothing block leaves that variable's value label unchanged.
        If block Is Nothing Then Continue For

        value = graph_.getLastValue(i)
        If block.errors > 4 Or value = -32768 Then
          arrLabValues(i).Text = "---"
          If i = activeVariable_ Then
            labAvr.Text = "---"
            labMaxVal.Text = "---"
            labMinVal.Text = "---"
            labAvr.ForeColor = graph_.getColor(activeVariable_)
          End If
        Else

          arrLabValues(i).Text = ChangeUnit(value, pMeasureBlocks_tmp(graph_.getBlockNumber(i)).baseUnit, units_(i)).ToString(units_(i).Format)

          If i = activeVariable_ Then
            labAvr.ForeColor = graph_.getColor(activeVariable_)
            axe_.ActiveColor = graph_.getColor(activeVariable_)
            labAvr.Text = ChangeUnit(graph_.getAvrValue(i), pMeasureBlocks_tmp(graph_.getBlockNumber(i)).baseUnit, units_(i)).ToString(units_(i).Format)
            labMaxVal.Text = ChangeUnit(graph_.getScaleMax(i), pMeasureBlocks_tmp(graph_.getBlockNumber(i)).baseUnit, units_(i)).ToString(units_(i).Format)
            labMinVal.Text = ChangeUnit(graph_.getScaleMin(i), pMeasureBlocks_tmp(graph_.getBlockNumber(i)).baseUnit, units_(i)).ToString(units_(i).Format)
          End If

          If activeVariable_ = -1 Then
            labAvr.Text = ""
            labMaxVal.Text = ""
            labMinVal.Text = ""
          End If
        End If
        block = Nothing
      End If
    Next
  End Sub

  ''' <summary>
  ''' checkUnits must run before setValues so that values are converted with the current units.
  ''' </summary>
  Private Sub repaint()
    SuspendLayout()
    graphArea_.Refresh()

    checkUnits()
    setValues()

    Dim value As Integer = graph_.getLastValueHeight(activeVariable_)
    If activeVariable_ = -1 Then
      ' -1 makes the bar use its full height, so the filled part is empty.
      axe_.ValueHeight = -1
    Else
      axe_.ValueHeight = value
    End If

    ' Adds 62, the bar's top edge, to get a position in this control. The label top is clamped:
    ' average height 10 gives 72 and top 82, height 100 gives 162 and top 152, height 250 gives
    ' 312 and top 267.
    value = graph_.getLastAvrHeight(activeVariable_) + 62
    If (value >= 92) And (value <= 267) Then
      labAvr.Top = value - 10
    ElseIf (value < 92) Then
      labAvr.Top = 82
    Else
      labAvr.Top = 267
    End If

    navigator_.refreshDataLen(graph_.BufSize)

    If bolArchiveSession Then
      labSessions.Visible = True
      ' With arrCycles {0,1,2} and intSessCycle 1 this shows "2/3"; with {1,2,3} and intSessCycle
      ' 2 it also shows "2/3".
      If bolCycleCorrection Then
        labSessions.Text = (intSessCycle + 1).ToString & "/" & arrCycles.Length.ToString
      Else
        labSessions.Text = intSessCycle.ToString & "/" & arrCycles.Length.ToString
      End If
    Else
      labSessions.Visible = False
    End If

    ResumeLayout()
  End Sub
#End Region

#Region "Private events"
  ''' <summary>
  ''' The variable index is the button's TabIndex minus 101, so the four buttons are expected at 101
  ''' to 104. Hiding the active variable moves the active role to the next visible variable after
  ''' it, then to the first visible one from 0, or to none.
  ''' </summary>
  Private Sub variableOnOff(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Dim button As clsButton = DirectCast(sender, clsButton)
    Dim varID As Integer = button.TabIndex - 101
    graph_.Visibility(varID) = button.Active

    If (button.Active = False) And (activeVariable_ = varID) Then
      varID = -1

      For i As Integer = activeVariable_ + 1 To 3
        If graph_.getVarVisibility(i) Then
          varID = i
          Exit For
        End If
      Next
      If varID = -1 Then
        For i As Integer = 0 To 3
          If graph_.getVarVisibility(i) Then
            varID = i
            Exit For
          End If
        Next
      End If

      If varID > -1 Then
        ' Unbolds the old labels and sets graph_.ActiveVariable to -1; activeVariable_ is then set
        ' directly, so the new variable's labels are not bolded here.
        setActiveVar(-1)

        activeVariable_ = varID
        axe_.Visible = True
        labAvr.Visible = True
        labMaxVal.Visible = True
        labMinVal.Visible = True
      Else
        activeVariable_ = -1
      End If

    End If
    ' With no active variable, the toggled variable becomes the active one.
    If activeVariable_ = -1 Then activeVariable_ = varID

    graph_.Refresh()
  End Sub

  ''' <summary>
  ''' Labels with TabIndex 201 to 204 or 301 to 304 map to variables 0 to 3. A tap makes the
  ''' variable visible and active, or clears the active variable if it was already active.
  ''' </summary>
  Private Sub activateVariable(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Dim label As clsLabel2 = sender
    Select Case label.TabIndex
      Case 201, 301
        graph_.Visibility(0) = True
        btnVar1.Active = True
        If graph_.ActiveVariable = 0 Then
          setActiveVar(-1)
        Else
          setActiveVar(0)
        End If
      Case 202, 302
        graph_.Visibility(1) = True
        btnVar2.Active = True
        If graph_.ActiveVariable = 1 Then
          setActiveVar(-1)
        Else
          setActiveVar(1)
        End If
      Case 203, 303
        graph_.Visibility(2) = True
        btnVar3.Active = True
        If graph_.ActiveVariable = 2 Then
          setActiveVar(-1)
        Else
          setActiveVar(2)
        End If
      Case 204, 304
        graph_.Visibility(3) = True
        btnVar4.Active = True
        If graph_.ActiveVariable = 3 Then
          setActiveVar(-1)
        Else
          setActiveVar(3)
        End If
    End Select

    graph_.Refresh()
  End Sub

  ''' <summary>
  ''' Restores the old variable's fonts and bolds the new one's. With -1, activeVariable_ keeps its
  ''' old value and only graph_.ActiveVariable becomes -1.
  ''' </summary>
  Private Sub setActiveVar(ByVal variableNo As Integer)
    If activeVariable_ > -1 Then
      tabLabels(activeVariable_ + 4).Font = FontFromLogFont(Font_18px_normal)
      tabLabels(activeVariable_).Font = FontFromLogFont(FontCN_18px_normal)
    End If
    If variableNo > -1 Then
      activeVariable_ = variableNo
      tabLabels(activeVariable_ + 4).Font = FontFromLogFont(Font_18px_bold)
      tabLabels(activeVariable_).Font = FontFromLogFont(FontCN_24px_bold)
    End If


    graph_.ActiveVariable = variableNo
  End Sub

  Private Sub mouse_Up(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    up = True
  End Sub

  ''' <summary>
  ''' Long-press handler: it polls for release up to 101 times with a 5 ms sleep, about half a
  ''' second plus event processing, and returns if the button is released. A held press opens the
  ''' block selection dialog for that variable.
  ''' </summary>
  Private Sub varChange(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    up = False

    For i As Integer = 0 To 100
      DoEvents()
      Threading.Thread.Sleep(5)
      If up Then Return
    Next

    Dim label As clsLabel2 = DirectCast(sender, clsLabel2)
    Dim dispCfg As New frmDispConfig
    Dim varID As Integer

    Select Case label.TabIndex
      Case 201, 301
        varID = 0
      Case 202, 302
        varID = 1
      Case 203, 303
        varID = 2
      Case 204, 304
        varID = 3
    End Select
    dispCfg.VariableID = graph_.getBlockNumber(varID)

    dispCfg.BringToFront()
    dispCfg.TopMost = True
    BeepShort()

    StatusBar.HideQuickMenuIco()
    dispCfg.ShowDialog()
    StatusBar.ShowQuickMenuIco()

    ' The chosen block is applied, and if one is assigned it is saved in the setting named
    ' "SET_R3_D" followed by the variable index.
    setVariable(varID, dispCfg.NewVariableID)
    dispCfg.Dispose()

    If graph_.getBlockNumber(varID) > -1 Then clsDataBase.mSaveRecord(clsDataBase.TableName.Settings, "SET_R3_D" & varID, graph_.getBlockNumber(varID), "SET_ID=1")
  End Sub
#End Region

#Region "Overrides"
  ''' <summary>
  ''' Draws the cached background. In archive mode it also fills a fixed area with the same colour
  ''' as the RESULTS_ARCHIVE background.
  ''' </summary>
  Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
    If Not bg_ Is Nothing Then
      e.Graphics.DrawImage(bg_, 0, 0)
    End If
    If bolArchiveSession Then
      Using br As New SolidBrush(ColorFromRgb(&H647C65))
        e.Graphics.FillRectangle(br, 482, 61, 153, 246)
      End Using
    End If
  End Sub
#End Region

#Region "Axe class"
  ''' <summary>
  ''' Vertical bar 15 by 250 pixels at 459,62. It fills from ValueHeight down to the bottom in the
  ''' active colour and draws tick marks.
  ''' </summary>
  Class clsAxe : Inherits Control
    Private activeColor_ As Color

    Private valueHeight_ As Integer

    Property ValueHeight() As Integer
      Get
        Return valueHeight_
      End Get
      Set(ByVal value As Integer)
        If value = -1 Then
          valueHeight_ = Height
        Else
          valueHeight_ = value
        End If

        Refresh()
      End Set
    End Property

    Property ActiveColor() As Color
      Get
        Return activeColor_
      End Get
      Set(ByVal value As Color)
        ' An unset Color compares equal to Nothing and falls back to a light grey.
        If value = Nothing Then
          activeColor_ = Color.FromArgb(232, 237, 240)
        Else
          activeColor_ = value
        End If
      End Set
    End Property

    Public Sub New()
      SuspendLayout()

      BackColor = Color.FromArgb(214, 220, 221)
      Size = New Size(15, 250)
      Location = New Point(459, 62)

      ResumeLayout(False)
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
      Dim bluePen As New Pen(Color.Black, 2)
      Dim blackPen As New Pen(Color.Black)

      Using br As New SolidBrush(activeColor_)
        e.Graphics.FillRectangle(br, 5, valueHeight_, 10, Height - valueHeight_)
      End Using
      e.Graphics.DrawLine(blackPen, 14, 0, 14, Height)

      Dim pos As Integer = 0
      ' Eleven long ticks every 25 pixels from 0 to 250, then ten short ticks starting at 12, so
      ' they sit halfway between the long ones.
      For i As Integer = 0 To 10
        e.Graphics.DrawLine(bluePen, 0, pos, 14, pos)
        pos += 25
      Next

      pos = 12
      For j As Integer = 0 To 9
        e.Graphics.DrawLine(blackPen, 5, pos, 14, pos)
        pos += 25
      Next
      bluePen.Dispose()
      blackPen.Dispose()
    End Sub
  End Class
#End Region
End Class
