''' <summary>
''' Lets an operator check and correct the response curve of one IR gas sensor channel, chosen by
''' block number, against that sensor's factory curve. A timer keeps reading the live value and both
''' channel signals. On the first read a worker thread reads the factory points and 16 samples of
''' the active 256-entry curve from sensor memory, fits both curves, then fills the list with
''' database corrections plus a factory entry. Selecting an entry maps the factory curve linearly
''' into bufNew through that entry's zero and reference points. Calibrate, Restore and Change range
''' write to the sensor and set bolFirstTime again, so the next read reloads everything. The worker
''' threads share thFactoryGraph, the curve buffers and the flag fields with the UI thread, and
''' update the form's labels and enabling through Invoke.
''' </summary>
Public Class frmCalibrationIR
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Used only in getCorrect, where every signal enters as its difference from this value.
    ''' </summary>
    Private Const C_CONSTANT = 3910000
    ''' <summary>
    ''' Sizes the factory point arrays; the factory read loop visits slots 0 to 10 to match.
    ''' </summary>
    Private Const MAX_CALIB_PTS As Integer = 11

    ''' <summary>
    ''' While True, the next ReadNow reloads range, unit and zero signals and starts the
    ''' curve-reading thread. Each successful write sets it back to True so the form re-reads the
    ''' sensor.
    ''' </summary>
    Private bolFirstTime As Boolean
    ''' <summary>
    ''' Set only when at least three factory points were read. While it is False, FinduVFactory
    ''' returns 0.
    ''' </summary>
    Private bolFactoryLoaded As Boolean
    Private bolSensorZeroed As Boolean
    Private bolRefGasSet As Boolean
    ''' <summary>
    ''' Set by the reader thread. When it is True and the database holds no records,
    ''' FillCorrectionsList builds no Current entry from sensor data.
    ''' </summary>
    Private bolEqualCurves As Boolean
    ''' <summary>
    ''' True once an unsaved NewCorrection entry sits at index 0 of the list; FillCorrectionsList
    ''' resets it because it clears the list.
    ''' </summary>
    Private bolNewAdded As Boolean

    ''' <summary>
    ''' Starts as NotGrowing, so Calibrate refuses until newCalibCurve has checked a curve.
    ''' </summary>
    Private intCurveError As Curve_Errors
    ''' <summary>
    ''' Result of checkSerialEE. Below 1 selects the first range, read with ReadMemory_EE addresses;
    ''' any other value selects serial EE addresses, whose data sits two bytes later in the reply.
    ''' </summary>
    Private IsSecondRng As Integer
    ''' <summary>
    ''' 0 or 1, derived from IsSecondRng; used to keep the database corrections of the two ranges
    ''' apart.
    ''' </summary>
    Private RangeIndex As Integer


    Private uBaseUnit As Unit
    Private uPPM As Unit

    ''' <summary>
    ''' 10 raised to the unit's decimal places, so the reference gas can be sent to the sensor as an
    ''' integer.
    ''' </summary>
    Private intDP As Integer
    Private intCanal As Integer
    Private intModule As Integer
    Private intValue As Integer

    Private intGasZero As Integer
    Private intGasCalib As Integer

    Private sngGasCalibBase As Single
    Private sngGasZeroBase As Single

    ''' <summary>
    ''' Gas step between neighbouring entries of the 256-entry curves. For example, 4 gives gases 0,
    ''' 4, ..., 1020.
    ''' </summary>
    Private intDeltaPPM As Integer
    Private intDivider As Integer

    Private bolCurveLoaded As Boolean

    Private intZeroSignal_1 As Integer
    Private intZeroSignal_2 As Integer
    Private intRefSignal_1 As Integer
    Private intRefSignal_2 As Integer
    ''' <summary>
    ''' 8388608 is above any decoded 24-bit signal (-8388608 to 8388607), so the first curve value
    ''' always replaces it.
    ''' </summary>
    Private intGraphMin As Integer = 8388608
    Private intGraphMax As Integer
    Private dCurrentVal As Double

    ''' <summary>
    ''' Gas span of the graph; dXValPerPx divides it by the graph width to place the live marker.
    ''' </summary>
    Private dSensorRange As Double
    Private dXValPerPx As Double

    Private Font1 As Font = FontFromLogFont(Font_24px_normal)
    Private Font2 As Font = FontFromLogFont(Font_14px_normal)
    Private Font4 As Font = FontFromLogFont(Font_14px_bold)

    Private blockNo_ As Integer
    Private strGasName As String

    Private gArea As New clsGraphArea
    ''' <summary>
    ''' Series 0 shows the factory curve, series 1 the current curve read from the sensor, and
    ''' series 2 the new curve in bufNew.
    ''' </summary>
    Private graphCalib As New clsGraphData(512, 200, &HB0B5B5, 2, True)
    ''' <summary>
    ''' Holds whichever worker is running, the curve reader or the restore writer; callers abort the
    ''' old one before starting another.
    ''' </summary>
    Private thFactoryGraph As Threading.Thread

    Private arrGasesPts(MAX_CALIB_PTS - 1) As Integer
    Private arrSignalsPts_ch1(MAX_CALIB_PTS - 1) As Integer
    Private arrSignalsPts_ch2(MAX_CALIB_PTS - 1) As Integer

    ''' <summary>
    ''' Filled densely up to intFactoryCalibPtsNo, so sensor slots that are skipped leave no gaps.
    ''' </summary>
    Private arrFactoryGasesPts(MAX_CALIB_PTS - 1) As Integer
    Private arrFactorySignalsPts_ch1(MAX_CALIB_PTS - 1) As Integer
    Private arrFactorySignalsPts_ch2(MAX_CALIB_PTS - 1) As Integer

    ''' <summary>
    ''' Row 0 holds gas and row 1 holds the signal for 16 samples of the sensor's active curve.
    ''' </summary>
    Private arrCurrentSignals(1, 15) As Integer

    Private intFactoryCalibPtsNo As Integer
    ''' <summary>
    ''' Entry j of each buffer is the signal at gas j * intDeltaPPM.
    ''' </summary>
    Private bufCurrent(255) As Integer
    Private bufNew(255) As Integer
    Private bufFactory(255) As Integer

    ''' <summary>
    ''' Holds a copy of a list item. Because CorrectionInfo is a structure, changing the copy does
    ''' not change the list; txtRefGas_Click and ReadNow write edited items back.
    ''' </summary>
    Private SelectedCorrection As CorrectionInfo

    ''' <summary>
    ''' Gases are held in ppm (RefGas is converted to ppm before storing) and signals are shown in
    ''' uV. The _2 signals come from the next channel (intCanal + 1).
    ''' </summary>
    Private Structure CorrectionInfo
        Public ID As Integer
        Public SID As Integer
        Public DateTime As String
        Public ZeroGas As Integer
        Public ZeroSignal_1 As Integer
        Public ZeroSignal_2 As Integer
        Public RefGas As Integer
        Public RefSignal_1 As Integer
        Public RefSignal_2 As Integer
        Public Type As Correction_Type
        Public User As String
        ''' <summary>
        ''' Gives the text shown in the list: Current and Other entries add their date, while
        ''' Factory and NewCorrection show fixed text.
        ''' </summary>
        Public Overrides Function ToString() As String
            Select Case Me.Type
                Case Correction_Type.Factory : Return arrLang("frmCalibIR_021")
                Case Correction_Type.Current : Return arrLang("frmCalibIR_022") & " " & Me.DateTime
                Case Correction_Type.NewCorrection : Return arrLang("frmCalibIR_023")
                Case Else : Return arrLang("frmCalibIR_024") & " " & Me.DateTime
            End Select
        End Function
    End Structure

    ''' <summary>
    ''' Factory is the entry built from the sensor's factory points, Current is the database record
    ''' flagged current, NewCorrection is the unsaved entry at index 0, and Other is any other
    ''' database record.
    ''' </summary>
    Private Enum Correction_Type As Byte
        Other = 0
        Factory = 1
        Current = 2
        NewCorrection = 3
    End Enum

    ''' <summary>
    ''' getCurveErrorTxt shows these as E01 to E04.
    ''' </summary>
    Private Enum Curve_Errors As Byte
        NoError = 0
        ZeroEqualRef = 1
        NotGrowing = 2
        IncorrectCoeff = 3
        OverFlow = 4
        Other = 255
    End Enum

    ''' <summary>
    ''' The timer stops first so no ReadNow runs during closing. The worker is aborted, and the CRC
    ''' update is requested with the flags gathered in arrCRCToUpdate by the writes.
    ''' </summary>
    Public Sub FormClose(ByVal sender As System.Object, ByVal e As System.EventArgs)
        TimerRead.Enabled = False
        If thFactoryGraph IsNot Nothing Then
            thFactoryGraph.Abort()
            thFactoryGraph = Nothing
        End If

        GlobalVariables.StatusBar.Text = ""
        RequestUpdateCRC(intModule, arrCRCToUpdate(intModule))
        Me.Close()

    End Sub

#Region "Constructors"

    ''' <summary>
    ''' Sets up the three graph series and the graph area, then derives module and channel from the
    ''' block before the designer controls are built.
    ''' </summary>
    Public Sub New(ByVal block As Integer)
        MyBase.New()

        gArea.Graph = graphCalib
        gArea.BackColor = ColorFromRgb(&HB0B5B5)
        gArea.Location = New Point(15, 63)
        gArea.Size = New Size(512, 254)
        gArea.ShowMarker = True
        gArea.labTime_1.Visible = True
        graphCalib.setColor(0, &HFF0000)
        graphCalib.setColor(1, &HFFFF)
        graphCalib.setColor(2, &HFF)
        graphCalib.setVariable(0, 0, 0, True, 4)
        graphCalib.setVariable(1, 1, 0, True, 3)
        graphCalib.setVariable(2, 2, 0, True, 2)
        graphCalib.Suspend = False
        graphCalib.Stretch = True
        SelectedCorrection = New CorrectionInfo

        ' Setting BlockNo fills intModule and intCanal, which checkSecondRng reads next, so this
        ' order is required.
        Me.BlockNo = block

        checkSecondRng() 'must be done before InitializeComponent() 

        'This call is required by the Designer.
        Me.InitializeComponent()

        bolFirstTime = True
        bolSensorZeroed = False
        intCurveError = Curve_Errors.NotGrowing
        uPPM = getUnit("ppm")

    End Sub
#End Region

#Region "Properties"


    ''' <summary>
    ''' The block's address packs the module into the bits above the low four and the channel into
    ''' the low four. For example, &amp;H23 gives module 2 and channel 3.
    ''' </summary>
    Public Property BlockNo() As Integer
        Get
            Return blockNo_
        End Get
        Set(ByVal Value As Integer)
            blockNo_ = Value
            strGasName = getBlockName(blockNo_)
            intModule = pMeasureBlocks(blockNo_).address >> 4
            intCanal = pMeasureBlocks(blockNo_).address And &HF
        End Set
    End Property
#End Region

#Region "Controls power"

    ''' <summary>
    ''' Fires every 1550 ms once FormShow has set the interval.
    ''' </summary>
    Private Sub TimerRead_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerRead.Tick
        ReadNow()
    End Sub

    ''' <summary>
    ''' Asks for the reference gas, which is allowed only after the current curve has loaded. Then
    ''' it creates or updates the unsaved NewCorrection entry and selects it, which recomputes
    ''' bufNew.
    ''' </summary>
    Private Sub txtRefGas_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtRefGas.Click
        Dim newCorr As CorrectionInfo
        Dim tmpNumRez As NumKbdResult
        Dim uCurr As Unit

        If Not bolCurveLoaded Then
            lblInfo.Text = textPart(arrLang("frmCalibIR_005"), lblInfo.Font, 382)
            Exit Sub
        End If

        uCurr = uBaseUnit

        newCorr = New CorrectionInfo

        ' The upper limit is intDeltaPPM * 250 ppm, the same figure SensorRange shows. For
        ' example, 4 gives 1000 ppm, converted to the base unit.
        Dim tmpLim As Single = ChangeUnit_noDP(intDeltaPPM * 250, uPPM, uBaseUnit)

        tmpNumRez = frmKeybordNum.EditNumber(txtRefGas.Text, 0, tmpLim, bgRefGas.Text, uBaseUnit.Name, uBaseUnit.Format, True, False, "")
        If tmpNumRez.canceled Then Exit Sub

        txtRefGas.Text = Val(tmpNumRez.number).ToString(uBaseUnit.Format)
        ' Kept in the base unit. btnCalibrate_Click sends it scaled by intDP, and the correction
        ' stores it converted to ppm.
        sngGasCalibBase = CSng(Val(tmpNumRez.number))

        bolRefGasSet = True
        ' The first entry takes the zero values and the live reference signals. Later edits change
        ' only RefGas, because ReadNow keeps the entry's signals current.
        If Not bolNewAdded Then

            newCorr.SID = GlobalVariables.Modules(intModule).IDinDB
            newCorr.Type = Correction_Type.NewCorrection
            newCorr.ZeroGas = CInt(sngGasZeroBase)
            newCorr.ZeroSignal_1 = intZeroSignal_1
            newCorr.ZeroSignal_2 = intZeroSignal_2
            newCorr.RefGas = CInt(ChangeUnit(sngGasCalibBase, uBaseUnit, uPPM, False))
            newCorr.RefSignal_1 = intRefSignal_1
            newCorr.RefSignal_2 = intRefSignal_2
            newCorr.DateTime = System.DateTime.Now.ToString("yyyy-MM-dd [HH:mm:ss]")
            cbCorrectionsList.Items.Insert(0, newCorr)

            bolNewAdded = True

        Else
            newCorr = cbCorrectionsList.Items.Item(0)
            newCorr.RefGas = CInt(ChangeUnit(sngGasCalibBase, uBaseUnit, uPPM, False))
            cbCorrectionsList.Items.Item(0) = newCorr
        End If

        ' The entry put at index 0 is taken even where the index was 0 already (no change event).
        If cbCorrectionsList.SelectedIndex = 0 Then cbCorrectionsList_SelectedIndexChanged(cbCorrectionsList, EventArgs.Empty) Else cbCorrectionsList.SelectedIndex = 0

        If btnCalibrate.Disabled Then btnCalibrate.Disabled = False

    End Sub


    ''' <summary>
    ''' Asks for confirmation, zeroes the sensor channel, then restarts the sensor. If sensorZeroing
    ''' fails, nothing changes. On success the zero gas and zero signals are read again, so later
    ''' corrections use the new values.
    ''' </summary>
    Public Sub Zeroing(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnZeroing.Click

        lblInfo.Text = ""

        If QuestionBoxYN(arrLang("mDecision_023"), _
                         arrLang("mDecision_042") & vbCrLf & _
                         arrLang("mDecision_043") & (ZeroingTime / 60).ToString & _
                         NazwaJednostki(UnitSS.min)) = Answer.YES Then
            If pCom.sensorZeroing(intModule, intCanal, 0, True, Nothing) Then
                pCom.Restart_Sens(intModule, True, Nothing)
                lblInfo.Text = textPart(arrLang("frmCalibPdif_010"), lblInfo.Font, 382)
                BeepLong()

                getZeroSignals()
                bolSensorZeroed = True

            End If
        End If

    End Sub

    ''' <summary>
    ''' What gets restored depends on the selected entry's type: the factory curve for Factory, or
    ''' the history curve already computed in bufNew for Other.
    ''' </summary>
    Private Sub btnRestore_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRestore.Click
        Select Case SelectedCorrection.Type
            Case Correction_Type.Current
                'do nothing, button should be disabled now
            Case Correction_Type.Factory
                lblInfo.Text = ""
                Dim tmp As New mDecisionWindow(cDecisionWindow.YES_NO, _
                                        cDecisionIco.QUESTION, _
                                        arrLang("frmCalibPdif_012"), _
                                        arrLang("frmCalibPdif_017"), _
                                        False, _
                                        clsLabel2.TextAlignType.MiddleCenter, _
                                        Nothing, _
                                        Nothing)
                tmp.ShowDialog()
                tmp.Dispose()
                If YesNoCancel = Answer.YES Then

                    If thFactoryGraph IsNot Nothing Then
                        thFactoryGraph.Abort()
                        thFactoryGraph = Nothing
                    End If
                    ' Called without an ID, it only clears the current flag for this module and
                    ' range, so after a factory restore no record is current.
                    changeActiveCorr()

                    ' Any running worker is aborted first, so thFactoryGraph holds just this
                    ' writer.
                    thFactoryGraph = New Threading.Thread(AddressOf restoreCorrection_th)
                    thFactoryGraph.Start()

                End If

            Case Correction_Type.Other
                lblInfo.Text = ""

                Dim tmp As New mDecisionWindow(cDecisionWindow.YES_NO, _
                                        cDecisionIco.QUESTION, _
                                        arrLang("frmCalibPdif_012"), _
                                        arrLang("frmCalibIR_028"), _
                                        False, _
                                        clsLabel2.TextAlignType.MiddleCenter, _
                                        Nothing, _
                                        Nothing)
                tmp.ShowDialog()
                tmp.Dispose()
                If YesNoCancel = Answer.YES Then

                    If thFactoryGraph IsNot Nothing Then
                        thFactoryGraph.Abort()
                        thFactoryGraph = Nothing
                    End If
                    ' Marks the chosen history record as current before its curve, computed into
                    ' bufNew when it was selected, is written.
                    changeActiveCorr(SelectedCorrection.ID)

                    thFactoryGraph = New Threading.Thread(AddressOf restoreCorrection_th)
                    thFactoryGraph.Start()

                End If
        End Select
    End Sub

    ''' <summary>
    ''' Refuses while the curve has an error. After confirmation it runs a one-point calibration,
    ''' stores the date and the factory gas points together with the new curve's signal at each
    ''' point, records the correction, and sets flags for a full reload.
    ''' </summary>
    Private Sub btnCalibrate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCalibrate.Click
        Dim intTime As Integer
        Dim intValue As Integer
        Dim intSignal As Integer
        Dim I_ As Integer

        lblInfo.Text = ""

        blockForm(True)

        If Not intCurveError = Curve_Errors.NoError Then
            Dim tmp As New mDecisionWindow(cDecisionWindow.MESSAGE_BOX, _
                                  cDecisionIco.EXCLAMATION, _
                                  "Error:", _
                                  getCurveErrorTxt(intCurveError), _
                                   False, _
                                   clsLabel2.TextAlignType.MiddleCenter, _
                                   Nothing, _
                                   Nothing)
            tmp.ShowDialog()
            tmp.Dispose()
            blockForm(False)
            Exit Sub
        End If

        Dim tmp2 As New mDecisionWindow(cDecisionWindow.YES_NO, _
                                  cDecisionIco.QUESTION, _
                                  arrLang("frmCalibPdif_012"), _
                                  arrLang("frmCalibPdif_013"), _
                                  False, _
                                  clsLabel2.TextAlignType.MiddleCenter, _
                                  Nothing, _
                                  Nothing)
        tmp2.ShowDialog()
        tmp2.Dispose()

        If YesNoCancel = Answer.YES Then 'calib


            ' The reference gas is scaled to an integer by the decimal places. For example, 12.5
            ' with intDP 10 is sent as 125.
            If pCom.onePointCalib(intModule, intCanal, CInt(CSng(sngGasCalibBase * intDP)), True, Nothing) Then

                ' The integer part of the OLE Automation date, a day count, is stored as two bytes
                ' at word 256 + intCanal*16 + 12. For channel 0 that is word 268, which
                ' FillCorrectionsList reads back as a date.
                intTime = CInt(Fix(Date.Now.ToOADate))
                pCom.Save2BToEE(intModule, 256 + intCanal * 16 + 12, CByte(2), CByte(intTime And &HFF), CByte((intTime >> 8) And &HFF), True, Nothing)

                For I_ = 0 To intFactoryCalibPtsNo - 1

                    intValue = arrFactoryGasesPts(I_) + 8388608

                    'signal
                    intSignal = FinduVFactory(arrFactoryGasesPts(I_), bufNew) + 8388608
                    ' Clamped to 16777215, the largest value three bytes hold.
                    intSignal = CInt(IIf(intSignal > 16777215, 16777215, intSignal))

                    pCom.SavePageEE(intModule, 20 + I_, CByte(intValue Mod 256), CByte((intValue >> 8) And &HFF), CByte((intValue >> 16) And &HFF), 0, clsCom.TRANSMISSION_ROUTE.CS3_IR_CPU, True, Nothing)
                    pCom.SavePageEE(intModule, 40 + I_, CByte(intSignal Mod 256), CByte((intSignal >> 8) And &HFF), CByte((intSignal >> 16) And &HFF), 0, clsCom.TRANSMISSION_ROUTE.CS3_IR_CPU, True, Nothing)
                    DoEvents()

                Next
                lblInfo.Text = textPart(arrLang("frmCalibPdif_014"), lblInfo.Font, 382)
                arrCRCToUpdate(intModule) = arrCRCToUpdate(intModule) Or FlashExclude.O2_ZEROING

                BeepLong()

                ' The reader worker is stopped before the record is stored. addCorrectionToDb
                ' clears the other current flags, so this entry becomes the only current one.
                If thFactoryGraph IsNot Nothing Then thFactoryGraph.Abort()
                addCorrectionToDb(SelectedCorrection)

                ' Clearing these flags makes the next ReadNow read the range, the factory points
                ' and the active curve again.
                bolFactoryLoaded = False
                bolCurveLoaded = False
                bolFirstTime = True
            Else
                lblInfo.Text = textPart(arrLang("frmCalibPdif_015"), lblInfo.Font, 382)
            End If
        End If

        blockForm(False)

    End Sub

    ''' <summary>
    ''' Switches the sensor to its other range by rewriting the first byte of serial EE word 0, then
    ''' reloads everything for the new range.
    ''' </summary>
    Public Sub changeRange(ByVal sender As Object, ByVal e As EventArgs) Handles btnChangeRange.Click

        If QuestionBoxYN(Me.Text, arrLang("frmCalibIR_030")) <> Answer.YES Then Exit Sub

        blockForm(True)

        Dim Result() As Byte = pCom.Read4BFromSerEE(intModule, 0, True, Nothing)

        ' The first byte becomes 170 when the second range is active and 85 otherwise; bytes 6 to
        ' 8 of the read are written back unchanged. A Nothing read or a failed write falls through
        ' to the triple beep.
        If Result IsNot Nothing AndAlso pCom.Save4BToSerialEE(intModule, 0, CByte(IIf(IsSecondRng = 1, 170, 85)), Result(6), Result(7), Result(8), True, Nothing) Then

            ' Evaluated again, so the following reads use the other range's addresses and
            ' RangeIndex.
            checkSecondRng()

            pCom.Restart_Sens(intModule, False, Nothing)

            bolFirstTime = True
            bolRefGasSet = False
            bolCurveLoaded = False
            bolSensorZeroed = False
            bolFactoryLoaded = False
            sngGasCalibBase = 0
            txtRefGas.Text = "---"

            ' On this path bolFirstTime is True, so ReadNow starts the reader thread, which
            ' unblocks the form when it finishes. That is why the success path exits without
            ' calling blockForm(False).
            FormShow()

            ' The new base unit becomes the block's display unit, both in memory and in the
            ' settings table.
            pMeasureBlocks_tmp(blockNo_).displayUnit = uBaseUnit
            clsDataBase.mSaveRecord(clsDataBase.TableName.Settings, "SET_BLOCK" & CStr(blockNo_) & "_UNIT", uBaseUnit.PhotonCode.ToString, "SET_ID=1")

            pBuffers.resetBuffers()

            BeepLong()
            arrCRCToUpdate(intModule) = arrCRCToUpdate(intModule) Or FlashExclude.TOX0_CALIB
            Exit Sub

        End If

        BeepTriple()

        blockForm(False)

    End Sub

#End Region

    ''' <summary>
    ''' Sets the title and the first read before the modal loop starts.
    ''' </summary>
    Public Shadows Sub ShowDialog()

        StatusBar.Text = strGasName & " " & arrLang("frmCalibElchem_001")
        Me.Text = StatusBar.Text

        ' The curve reader started by FormShow calls back through Invoke, which needs the handle.
        CreateHandle()
        FormShow()

        Me.TopMost = True

        MyBase.ShowDialog()

    End Sub

    Private Sub SnapShotMe(ByVal sender As Object, ByVal e As EventArgs)
        SnapShot("device", Nothing)
    End Sub


    ''' <summary>
    ''' Shows the chosen correction's values, rebuilds bufNew for it, and enables Restore only for a
    ''' history or factory entry whose curve has no error.
    ''' </summary>
    Private Sub cbCorrectionsList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbCorrectionsList.SelectedIndexChanged

        SelectedCorrection = cbCorrectionsList.SelectedItem

        labZeroGas.Text = SelectedCorrection.ZeroGas & " " & uPPM.ToString()
        labZeroSignal.Text = SelectedCorrection.ZeroSignal_1 & " " & "uV"
        ' RefGas is held in ppm and shown here converted to the base unit.
        labRefGas.Text = (ChangeUnit_noDP(SelectedCorrection.RefGas, uPPM, uBaseUnit)) & " " & uBaseUnit.ToString()
        labRefSignal.Text = CStr(SelectedCorrection.RefSignal_1) & " uV"
        labCorrectionDate.Text = textPart(SelectedCorrection.DateTime, labCorrectionDate.Font, labCorrectionDate.Width - 5)
        labOperator.Text = SelectedCorrection.User

        ' newCalibCurve sets intCurveError, which the Restore test below reads.
        newCalibCurve()

        ' set button enable if other correction from selection will be used 
        If SelectedCorrection.Type = Correction_Type.Current Or _
           SelectedCorrection.Type = Correction_Type.NewCorrection Or _
            Not intCurveError = Curve_Errors.NoError Then
            btnRestore.Disabled = True
        Else
            btnRestore.Disabled = False
        End If

    End Sub

    ''' <summary>
    ''' Aborts the worker so it does not keep running after the form closes.
    ''' </summary>
    Private Sub frmCalibrationIR_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        If thFactoryGraph IsNot Nothing Then
            thFactoryGraph.Abort()
            thFactoryGraph = Nothing
        End If
    End Sub

    ''' <summary>
    ''' The delete filter names only the module's database ID, so records of both ranges are
    ''' removed. The list is then refilled.
    ''' </summary>
    Private Sub btnClearHistory_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClearHistory.Click

        Dim tmp2 As New mDecisionWindow(cDecisionWindow.YES_NO, _
                          cDecisionIco.QUESTION, _
                          "IR corr...", _
                          "Are you sure you want to clear entire IR correction's history?", _
                          False, _
                          clsLabel2.TextAlignType.MiddleCenter, _
                          Nothing, _
                          Nothing)

        tmp2.ShowDialog()
        tmp2.Dispose()

        If YesNoCancel = Answer.YES Then

            blockForm(True)
            clsDataBase.mDeleteRecords(clsDataBase.TableName.IRCorrections, "IRC_SID=" & CStr(GlobalVariables.Modules(intModule).IDinDB))
            FillCorrectionsList()
            BeepLong()
            blockForm(False)
        End If

    End Sub


    Private Sub frmMain_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.Snapshot
                SnapShot("pendrive", Nothing)
        End Select
    End Sub

#Region "Read method"

    ''' <summary>
    ''' The timer is turned off so no tick runs during this first read. ReadNow must run before
    ''' initLabels, which reads the uBaseUnit that the first read sets.
    ''' </summary>
    Private Sub FormShow()
        TimerRead.Enabled = False

        ReadNow()
        initLabels()

        TimerRead.Interval = 1550
        TimerRead.Enabled = True

    End Sub

    Private Sub initLabels()
        bgHistoryList.Text = " [" & uBaseUnit.Name & "]:"
        bgRefGas.Text = arrLang("frmCalibIR_003") & " " & "[" & uBaseUnit.Name & "]:"

    End Sub

    ''' <summary>
    ''' On the first call it loads range, divider, unit and zero signals, works out the graph scale
    ''' and starts the curve reader. Every call reads the live value and both channel signals, moves
    ''' the marker, and keeps a shown NewCorrection entry up to date.
    ''' </summary>
    Private Sub ReadNow()

        Dim byB(8) As Byte
        Dim tmpCorr As CorrectionInfo

        Try

            If bolFirstTime Then

                'set zero signals
                getZeroSignals()

                'sensor's range
                If IsSecondRng < 1 Then

                    byB = pCom.ReadMemory_EE(intModule, 14, CType(0, clsCom.Sensor_MemType), CType(3, clsCom.TRANSMISSION_ROUTE), True, Nothing)
                    ' Word 14 holds the low byte in byte 3 and the high byte in byte 4. A failed
                    ' read falls back to 4.
                    If byB IsNot Nothing Then intDeltaPPM = CInt(byB(4)) << 8 Or byB(3) Else intDeltaPPM = 4
                    byB = pCom.ReadMemory_EE(intModule, 15, CType(0, clsCom.Sensor_MemType), CType(3, clsCom.TRANSMISSION_ROUTE), True, Nothing)
                    If byB IsNot Nothing Then intDivider = CInt(byB(4)) << 8 Or byB(3) Else intDivider = 1

                Else
                    ' Second-range values come from serial EE words 2 and 4, using bytes 5 (low)
                    ' and 6 (high).
                    byB = pCom.Read4BFromSerEE(intModule, 2, True, Nothing)
                    If byB IsNot Nothing Then intDeltaPPM = CInt(byB(6)) << 8 Or byB(5) Else intDeltaPPM = 4
                    byB = pCom.Read4BFromSerEE(intModule, 4, True, Nothing)
                    If byB IsNot Nothing Then intDivider = CInt(byB(6)) << 8 Or byB(5) Else intDivider = 1
                End If


                ' In word 256, byte 5 is the unit code and byte 6 is the number of decimal places.
                byB = pCom.ReadMemory_EE(intModule, 256, 0, 3, True, Nothing)
                Dim uTmp As Unit
                If byB IsNot Nothing Then
                    uBaseUnit = getUnit(CInt(byB(5)), uTmp)
                    uBaseUnit.DP = byB(6)
                    ' For example, 2 decimal places give intDP = 100.
                    intDP = 10 ^ byB(6)
                Else
                    uBaseUnit = uPPM
                    uBaseUnit.DP = 0
                    intDP = 1
                End If

                ' Guards the division below against zero values read from memory.
                If intDP < 1 Then intDP = 1
                If intDivider < 1 Then intDivider = 1
                ' For example, intDeltaPPM 4, divider 1 and intDP 1 give 4*256/1/1 = 1024. With
                ' the graph's width of 512 that is 2 units per pixel.
                dSensorRange = CDbl(intDeltaPPM * 256) / CDbl(intDivider) / intDP
                dXValPerPx = dSensorRange / gArea.Width
                labRange.Text = SensorRange()
                ReadCalibPoints()

                bolFirstTime = False
            End If


            dCurrentVal = ChangeUnit(pBuffers.getLastAvrValue(blockNo_), uBaseUnit, uBaseUnit)

            byB = pCom.GetResult_uVDig(intModule, intCanal, True, Nothing)
            ' Three bytes form a 24-bit value, low byte first. Subtracting 8388608 gives a signed
            ' range from -8388608 to 8388607. A failed read keeps the last value.
            If byB IsNot Nothing Then intRefSignal_1 = (CInt(byB(5)) << 16 Or CInt(byB(4)) << 8 Or byB(3)) - 8388608

            byB = pCom.GetResult_uVDig(intModule, intCanal + 1, True, Nothing)
            If byB IsNot Nothing Then intRefSignal_2 = (CInt(byB(5)) << 16 Or CInt(byB(4)) << 8 Or byB(3)) - 8388608

            ' The marker pixel is the value divided by the units per pixel. For example, 300 at 2
            ' per pixel lands at pixel 150.
            gArea.MoveMarker(0, Int(dCurrentVal / dXValPerPx), dCurrentVal.ToString(uBaseUnit.Format))

            ' While the unsaved entry is shown, it follows the latest zero and reference signals.
            If bolNewAdded And cbCorrectionsList.SelectedIndex = 0 Then
                tmpCorr = cbCorrectionsList.Items.Item(0)
                tmpCorr.ZeroGas = CInt(sngGasZeroBase)
                tmpCorr.ZeroSignal_1 = intZeroSignal_1
                tmpCorr.ZeroSignal_2 = intZeroSignal_2
                tmpCorr.RefSignal_1 = intRefSignal_1
                tmpCorr.RefSignal_2 = intRefSignal_2
                cbCorrectionsList.Items.Item(0) = tmpCorr
                cbCorrectionsList.SelectedIndex = 0
            End If
        Catch ex As Exception
            ' Errors are only logged. If the first read failed, bolFirstTime stays True and the
            ' next tick tries again.
            Diagnostics.Debug.WriteLine("Exception: frmCalibrationIR.ReadNow()" & vbCrLf & ex.Message & vbCrLf & "---------------------------------------------" & vbCrLf)
        End Try
    End Sub
#End Region

#Region "ReadCalibPoints"

    ''' <summary>
    ''' Runs the reader on its own thread; it blocks the form through Invoke while it talks to the
    ''' sensor.
    ''' </summary>
    Private Sub ReadCalibPoints()

        thFactoryGraph = New Threading.Thread(AddressOf ReadCalibPoints_th)
        thFactoryGraph.Start()

    End Sub

    Private Sub setInfoText(ByVal txt As String)
        lblInfo.Text = textPart(txt, lblInfo.Font, 382)
    End Sub

    ''' <summary>
    ''' Blocks the form, clears the graph, reads the factory points if needed and fits bufFactory,
    ''' then reads 16 samples of the active curve and fits bufCurrent. Finally it scales the graph,
    ''' unblocks the form, compares the two curves and fills the correction list.
    ''' </summary>
    Private Sub ReadCalibPoints_th()
        Dim byB(8) As Byte
        Dim insertDelegate As New Dlg_StrArg(AddressOf setInfoText)
        Dim resetGraph As New Dlg_NoArgs(AddressOf gArea.Refresh)
        Dim blockCtrlDelegate As New Dlg_BolArg(AddressOf blockForm)
        Me.Invoke(blockCtrlDelegate, True)

        ' Reset so the scale reflects only the curves computed from here on.
        intGraphMax = 0
        intGraphMin = 8388608

        intFactoryCalibPtsNo = 0
        graphCalib.GraphPoints(0) = Nothing
        graphCalib.GraphPoints(1) = Nothing
        graphCalib.GraphPoints(2) = Nothing
        graphCalib.Refresh()
        gArea.Invoke(resetGraph)


        Dim I_ As Integer
        Dim byOffset As Byte


        ' First-range replies carry data from byte 3; serial replies carry it two bytes later.
        If IsSecondRng < 1 Then
            byOffset = 0
        Else
            byOffset = 2
        End If


        'get factory curve from sensor
        If Not bolFactoryLoaded Then

            ' Up to 11 sensor slots: words 100 to 110, or serial words 400 onward in steps of 4.
            For I_ = 0 To 10

                Me.Invoke(insertDelegate, arrLang("frmCalibIR_007") & I_.ToString & "/" & MAX_CALIB_PTS)

                If IsSecondRng < 1 Then
                    byB = pCom.ReadMemory_EE(intModule, 100 + I_, CType(0, clsCom.Sensor_MemType), CType(3, clsCom.TRANSMISSION_ROUTE), True, Nothing)
                Else
                    byB = pCom.Read4BFromSerEE(intModule, 400 + I_ * 4, True, Nothing)
                End If
                If byB IsNot Nothing Then
                    If byB(6 + byOffset) = 0 Then 'BOARD variable = 0 (sure, factory!!!)

                        ' get factory gas axis point
                        intValue = CInt(byB(5 + byOffset)) << 16 Or CInt(byB(4 + byOffset)) << 8 Or byB(3 + byOffset)
                        ' Stored values have 8388608 added; subtracting it gives the signed gas
                        ' value.
                        arrFactoryGasesPts(intFactoryCalibPtsNo) = intValue - 8388608

                        ' get factory signal_ch1 point
                        If IsSecondRng < 1 Then
                            byB = pCom.ReadMemory_EE(intModule, 120 + I_, CType(0, clsCom.Sensor_MemType), CType(3, clsCom.TRANSMISSION_ROUTE), True, Nothing)
                        Else
                            byB = pCom.Read4BFromSerEE(intModule, 500 + I_ * 4, True, Nothing)
                        End If

                        If byB IsNot Nothing Then
                            intValue = CInt(byB(5 + byOffset)) << 16 Or CInt(byB(4 + byOffset)) << 8 Or byB(3 + byOffset)
                            arrFactorySignalsPts_ch1(intFactoryCalibPtsNo) = intValue - 8388608
                        Else
                            ' A failed signal read decrements I_ so the same slot is retried from
                            ' its gas read. intFactoryCalibPtsNo has not advanced, so the same
                            ' array slot is reused.
                            I_ = I_ - 1
                            GoTo skipPt
                        End If

                        ' get factory signal_ch2 point
                        If IsSecondRng < 1 Then
                            byB = pCom.ReadMemory_EE(intModule, 140 + I_, CType(0, clsCom.Sensor_MemType), CType(3, clsCom.TRANSMISSION_ROUTE), True, Nothing)
                        Else
                            byB = pCom.Read4BFromSerEE(intModule, 600 + I_ * 4, True, Nothing)
                        End If

                        If byB IsNot Nothing Then
                            intValue = CInt(byB(5 + byOffset)) << 16 Or CInt(byB(4 + byOffset)) << 8 Or byB(3 + byOffset)
                            arrFactorySignalsPts_ch2(intFactoryCalibPtsNo) = intValue - 8388608
                        Else
                            I_ = I_ - 1
                            GoTo skipPt
                        End If

                        intFactoryCalibPtsNo += 1

                    End If
                Else
                    ' A failed gas read retries the same slot. A slot whose flag byte is non-zero
                    ' is skipped without counting.
                    I_ = I_ - 1
                End If

skipPt:

            Next

            ' Each stretch of the fitted curve is computed through three points, so fewer than
            ' three leaves no factory curve.
            If intFactoryCalibPtsNo >= 3 Then 'made a curve!!
                bolFactoryLoaded = True

                factoryCurveFromPts()
                Me.Invoke(insertDelegate, arrLang("frmCalibIR_007") & MAX_CALIB_PTS & "/" & MAX_CALIB_PTS)
                graphCalib.GraphPoints(0) = bufFactory
                graphCalib.Refresh()
                gArea.Invoke(resetGraph)

            Else

                Me.Invoke(insertDelegate, arrLang("frmCalibIR_004"))
            End If
        End If


        'get current curve from sensor
        If Not bolCurveLoaded Then
            For I_ = 0 To arrCurrentSignals.GetUpperBound(1)

                Me.Invoke(insertDelegate, arrLang("frmCalibIR_008") & I_.ToString & "/" & arrCurrentSignals.GetUpperBound(1).ToString)

                If IsSecondRng < 1 Then
                    byB = pCom.ReadMemory_EE(intModule, 768 + I_ * 16, CType(0, clsCom.Sensor_MemType), CType(3, clsCom.TRANSMISSION_ROUTE), True, Nothing)
                Else
                    byB = pCom.Read4BFromSerEE(intModule, 2048 + I_ * 4 * 16, True, Nothing)
                End If

                If byB IsNot Nothing Then
                    intValue = CInt(byB(5 + byOffset)) << 16 Or CInt(byB(4 + byOffset)) << 8 Or byB(3 + byOffset)

                    arrCurrentSignals(0, I_) = I_ * 16 * intDeltaPPM
                    arrCurrentSignals(1, I_) = intValue - 8388608

                Else
                    I_ = I_ - 1
                End If

            Next
            CurrentCurveFromPts()

            graphCalib.GraphPoints(1) = bufCurrent
            bolCurveLoaded = True

        End If

        ' All three series get the same scale so they overlay directly.
        graphCalib.setScale(0, intGraphMin, intGraphMax)
        graphCalib.setScale(1, intGraphMin, intGraphMax)
        graphCalib.setScale(2, intGraphMin, intGraphMax)
        graphCalib.GraphPoints(2) = Nothing
        graphCalib.Refresh()

        gArea.Invoke(resetGraph)

        gArea.Invoke(insertDelegate, "")

        Me.Invoke(blockCtrlDelegate, False)

        'seems that current curve is the same as factory
        If bufFactory(0) = bufCurrent(0) And _
            (bufCurrent(255) >= bufFactory(255) - 250 And _
            bufCurrent(255) <= bufFactory(255) + 250) Then
            bolEqualCurves = True
        Else
            bolEqualCurves = False

        End If

        'fill list of corrections
        Me.Invoke(New Dlg_NoArgs(AddressOf FillCorrectionsList))

    End Sub

#End Region

#Region "Factory"

    ''' <summary>
    ''' get factory diagram from calibration points
    ''' </summary>
    ''' <remarks>result stored in bufFactory(255) table</remarks>
    Private Sub factoryCurveFromPts()
        Dim I_ As Integer
        Dim intx0 As Integer
        Dim tmpTab(1, MAX_CALIB_PTS - 1) As Integer
        Dim d As Double
        Dim B As Double
        Dim A As Double
        Dim X1 As Double
        Dim X2 As Double
        Dim X3 As Double
        Dim Y1 As Double
        Dim Y2 As Double
        Dim Y3 As Double
        Dim intExponent As Double
        Dim intx As Integer
        Dim j As Integer

        ' Each factory ch1 signal is corrected by its ch2 signal relative to ch2 of the first
        ' point. getCorrect returns X1n unchanged when X2n equals X20, so point 0 keeps its raw
        ' signal.
        For I_ = 0 To intFactoryCalibPtsNo - 1
            tmpTab(0, I_) = arrFactoryGasesPts(I_)
            tmpTab(1, I_) = getCorrect(arrFactorySignalsPts_ch1(I_), arrFactorySignalsPts_ch2(I_), arrFactorySignalsPts_ch2(0))
        Next

        ' The curve exponent depends on the block number; unlisted blocks use 0.78.
        Select Case blockNo_
            Case 1
                intExponent = 0.631
            Case 2
                intExponent = 0.78
            Case 5
                intExponent = 0.78
            Case 6
                intExponent = 1.393
            Case 7
                intExponent = 2.1

            Case Else
                intExponent = 0.78
        End Select

        ' The curve y = d*x + B*x^e + A is fitted through three neighbouring points and evaluated
        ' at gas x0 = j*intDeltaPPM. The three points are the last run whose first gas is at or
        ' below x0, starting no later than index intFactoryCalibPtsNo-3. Below the first point,
        ' the first three points are used.
        For j = 0 To 255

            intx0 = intDeltaPPM * j

            X1 = tmpTab(0, 0)
            X2 = tmpTab(0, 1)
            X3 = tmpTab(0, 2)

            Y1 = tmpTab(1, 0)
            Y2 = tmpTab(1, 1)
            Y3 = tmpTab(1, 2)

            ' Example: points at gas 0, 250, 500 and 1000 with x0 = 300. Index 0 (0 <= 300) takes
            ' points 0 to 2, then index 1 (250 <= 300) takes points 1 to 3, and the loop ends at
            ' 1.
            For intx = 0 To intFactoryCalibPtsNo - 3
                If tmpTab(0, intx) <= intx0 Then
                    X1 = tmpTab(0, intx)
                    Y1 = tmpTab(1, intx)
                    X2 = tmpTab(0, intx + 1)
                    Y2 = tmpTab(1, intx + 1)
                    X3 = tmpTab(0, intx + 2)
                    Y3 = tmpTab(1, intx + 2)
                Else
                    Exit For
                End If
            Next

            ' Eliminating A and B gives d; B then follows from the first two points and A from the
            ' first point, so the curve passes exactly through all three.
            d = ((Y2 - Y1) * (X3 ^ intExponent - X1 ^ intExponent) - (X2 ^ intExponent - X1 ^ intExponent) * (Y3 - Y1)) / ((X2 - X1) * (X3 ^ intExponent - X1 ^ intExponent) - (X2 ^ intExponent - X1 ^ intExponent) * (X3 - X1))
            B = ((Y2 - Y1) - d * (X2 - X1)) / (X2 ^ intExponent - X1 ^ intExponent)
            A = Y1 - d * X1 - B * X1 ^ intExponent

            ' The result is rounded to Integer when stored; min and max then widen the graph
            ' scale.
            bufFactory(j) = d * intx0 + B * intx0 ^ intExponent + A

            If intGraphMin > bufFactory(j) Then intGraphMin = bufFactory(j)
            If intGraphMax < bufFactory(j) Then intGraphMax = bufFactory(j)

        Next
    End Sub

    ''' <summary>
    ''' get current diagram from calibration points
    ''' </summary>
    ''' <remarks>result stored in bufCurrent(255) table</remarks>
    Private Sub CurrentCurveFromPts()
        ' Uses the same three-point fit as factoryCurveFromPts, applied to the 16 samples of the
        ' active curve. The first point of a run starts no later than sample 12.
        Dim intx0 As Integer
        Dim tmpTab(1, MAX_CALIB_PTS - 1) As Integer
        Dim d As Double
        Dim B As Double
        Dim A As Double
        Dim X1 As Double
        Dim X2 As Double
        Dim X3 As Double
        Dim Y1 As Double
        Dim Y2 As Double
        Dim Y3 As Double
        Dim intExponent As Double
        Dim intx As Integer
        Dim j As Integer

        Select Case blockNo_
            Case 1
                intExponent = 0.631
            Case 2
                intExponent = 0.78
            Case 5
                intExponent = 0.78
            Case 6
                intExponent = 1.393
            Case 7
                intExponent = 2.1

            Case Else
                intExponent = 0.78
        End Select


        For j = 0 To 255

            intx0 = intDeltaPPM * j

            X1 = arrCurrentSignals(0, 0)
            X2 = arrCurrentSignals(0, 1)
            X3 = arrCurrentSignals(0, 2)
            Y1 = arrCurrentSignals(1, 0)
            Y2 = arrCurrentSignals(1, 1)
            Y3 = arrCurrentSignals(1, 2)

            For intx = 0 To arrCurrentSignals.GetUpperBound(1) - 3
                If arrCurrentSignals(0, intx) <= intx0 Then
                    X1 = arrCurrentSignals(0, intx)
                    Y1 = arrCurrentSignals(1, intx)
                    X2 = arrCurrentSignals(0, intx + 1)
                    Y2 = arrCurrentSignals(1, intx + 1)
                    X3 = arrCurrentSignals(0, intx + 2)
                    Y3 = arrCurrentSignals(1, intx + 2)
                Else
                    Exit For
                End If
            Next

            d = ((Y2 - Y1) * (X3 ^ intExponent - X1 ^ intExponent) - (X2 ^ intExponent - X1 ^ intExponent) * (Y3 - Y1)) / ((X2 - X1) * (X3 ^ intExponent - _
                              X1 ^ intExponent) - (X2 ^ intExponent - X1 ^ intExponent) * (X3 - X1))
            B = ((Y2 - Y1) - d * (X2 - X1)) / (X2 ^ intExponent - X1 ^ intExponent)
            A = Y1 - d * X1 - B * X1 ^ intExponent

            bufCurrent(j) = d * intx0 + B * intx0 ^ intExponent + A

            If intGraphMin > bufCurrent(j) Then intGraphMin = bufCurrent(j)
            If intGraphMax < bufCurrent(j) Then intGraphMax = bufCurrent(j)

        Next
    End Sub

    ''' <summary>
    ''' Corrects a ch1 signal using how far ch2 has moved from X20, with every value taken as its
    ''' difference from C_CONSTANT. When X2n equals X20 the result is X1n; when X2n equals
    ''' C_CONSTANT the division by zero yields an infinity or NaN.
    ''' </summary>
    Private Function getCorrect(ByVal X1n As Double, ByVal X2n As Double, ByVal X20 As Double) As Double

        Return C_CONSTANT - ((C_CONSTANT - X20) * (C_CONSTANT - X1n) / (C_CONSTANT - X2n))

    End Function

#End Region

#Region "CurveCalc"

    ''' <summary>
    ''' Builds bufNew as a linear map of bufFactory through the selected entry's zero and reference
    ''' points, and records in intCurveError the last check that failed. The error text and graph
    ''' are refreshed whatever the outcome.
    ''' </summary>
    Private Sub newCalibCurve()
        Dim I_ As Integer
        Dim byB(8) As Byte
        Dim A As Double
        Dim B As Double
        Dim Cu_ZEROTEMP As Double
        Dim Cu_CALIBTEMP As Double
        Dim Cu_BASEZERO As Double
        Dim Cu_BASECALIB As Double
        ' This local copy shadows the field and is read straight from the combo selection.
        Dim SelectedCorrection As CorrectionInfo = cbCorrectionsList.SelectedItem

        intCurveError = Curve_Errors.NoError

        Try
            'calculate coefficents
            Cu_BASEZERO = SelectedCorrection.ZeroSignal_1
            ' The reference ch1 signal, corrected by how far ch2 has moved from the zero ch2
            ' signal.
            Cu_ZEROTEMP = getCorrect(SelectedCorrection.RefSignal_1, SelectedCorrection.RefSignal_2, SelectedCorrection.ZeroSignal_2)
            ' Factory gases are looked up as they are; other entries' gases pass through GasUncomp
            ' first.
            If SelectedCorrection.Type = Correction_Type.Factory Then
                Cu_BASECALIB = FinduVFactory(SelectedCorrection.ZeroGas, bufFactory)
                Cu_CALIBTEMP = FinduVFactory(SelectedCorrection.RefGas, bufFactory)
            Else
                Cu_BASECALIB = FinduVFactory(CInt(GasUncomp(SelectedCorrection.ZeroGas)), bufFactory)
                Cu_CALIBTEMP = FinduVFactory(CInt(GasUncomp(SelectedCorrection.RefGas)), bufFactory)
            End If

            If SelectedCorrection.ZeroGas = SelectedCorrection.RefGas Then
                intCurveError = Curve_Errors.ZeroEqualRef
            End If

            ' B and A map Cu_BASECALIB to Cu_BASEZERO and Cu_CALIBTEMP to Cu_ZEROTEMP. For
            ' example, 100 and 1100 mapped to 150 and 1250 give B = 1.1 and A = 40, and indeed
            ' 1.1*100+40 = 150.
            B = (Cu_ZEROTEMP - Cu_BASEZERO) / (Cu_CALIBTEMP - Cu_BASECALIB)
            A = (Cu_BASEZERO * Cu_CALIBTEMP - Cu_ZEROTEMP * Cu_BASECALIB) / (Cu_CALIBTEMP - Cu_BASECALIB)

            ' Equal looked-up signals make the denominator zero, giving infinities or NaN that
            ' this check catches.
            If Single.IsInfinity(A) Or Single.IsInfinity(B) Or _
               Single.IsNaN(A) Or Single.IsNaN(B) Then
                intCurveError = Curve_Errors.IncorrectCoeff
            End If

            ' calculation of new calibration curve
            For I_ = 0 To bufFactory.Length - 1
                ' The new curve must rise strictly and stay at or below 5000000. Later checks
                ' overwrite earlier ones, so ZeroEqualRef can end up replaced.
                bufNew(I_) = B * bufFactory(I_) + A
                If I_ > 0 AndAlso bufNew(I_) <= bufNew(I_ - 1) Then
                    intCurveError = Curve_Errors.NotGrowing
                ElseIf bufNew(I_) > 5000000 Then
                    intCurveError = Curve_Errors.OverFlow
                End If

                ' The scale follows only the factory curve, not bufNew.
                If intGraphMin > bufFactory(I_) Then intGraphMin = bufFactory(I_)
                If intGraphMax < bufFactory(I_) Then intGraphMax = bufFactory(I_)

            Next
            If intCurveError = Curve_Errors.NoError Then
                graphCalib.setScale(0, intGraphMin, intGraphMax)
                graphCalib.setScale(1, intGraphMin, intGraphMax)
                graphCalib.setScale(2, intGraphMin, intGraphMax)

                graphCalib.GraphPoints(2) = bufNew
                ' Calibrate is enabled when a reference gas was entered or a NewCorrection entry
                ' is selected.
                btnCalibrate.Disabled = Not bolRefGasSet And Not SelectedCorrection.Type = Correction_Type.NewCorrection
            Else
                graphCalib.GraphPoints(2) = Nothing
                btnCalibrate.Disabled = True
            End If
        Catch exc As OverflowException
            ' Storing a Double that does not fit an Integer raises this exception. Finally still
            ' shows the error text after Exit Sub.
            graphCalib.GraphPoints(2) = Nothing
            intCurveError = Curve_Errors.OverFlow
            Exit Sub
        Finally
            lblInfo.Text = textPart(getCurveErrorTxt(intCurveError), lblInfo.Font, 382)
            graphCalib.Refresh()
            gArea.Refresh()
        End Try
    End Sub

    ''' <summary>
    ''' Interpolates linearly in a 256-entry curve. For example, gas 10 with intDeltaPPM 4 gives
    ''' index 2 with a remainder of 2, so the result is buf(2) + 2*(buf(3)-buf(2))/4.
    ''' </summary>
    Private Function FinduVFactory(ByVal gasValue As Integer, ByVal buf() As Integer) As Integer

        If Not bolFactoryLoaded Then Return Nothing

        Dim int1 As Integer
        Dim int2 As Integer
        Dim intV As Integer
        Dim intRest As Integer

        intV = Int(CDbl(gasValue) / CDbl(intDeltaPPM))
        intRest = gasValue Mod intDeltaPPM

        ' Clamped so intV+1 stays inside buf.
        If intV > buf.Length - 2 Then
            intV = buf.Length - 2
        End If

        int1 = buf(intV)
        int2 = buf(intV + 1)
        Return CInt(int1 + CDbl(intRest * (int2 - int1)) / CDbl(intDeltaPPM))

    End Function

#End Region

#Region "restoreCorrection(factory)"

    ''' <summary>
    ''' Writes 256 curve entries to the sensor's active curve area: copied from the factory area for
    ''' Factory, or taken from bufNew for NewCorrection and Other. It reports progress, and on
    ''' success flags the CRC update and sets flags for a full reload.
    ''' </summary>
    Private Sub restoreCorrection_th()
        Dim I_ As Integer
        Dim byB() As Byte
        Dim tmpAdrBuff(3) As Byte
        Dim errorInProgress As Boolean = False

        Dim insertDelegate As New Dlg_StrArg(AddressOf setInfoText)
        Dim blockCtrlDelegate As New Dlg_BolArg(AddressOf blockForm)
        Me.Invoke(blockCtrlDelegate, True)
        Dim writeSuccess As Boolean
        Try

            For I_ = 0 To 255

                ' read O2_ZEROING area from sensor'EE speed is optimized for selected sensor version
                Select Case SelectedCorrection.Type
                    ' Factory entries come from word 512+I (serial 1024+4*I) and are written back
                    ' to the active area unchanged.
                    Case Correction_Type.Factory
                        If IsSecondRng < 1 Then
                            byB = pCom.ReadMemory_EE(intModule, 512 + I_, CType(0, clsCom.Sensor_MemType), CType(3, clsCom.TRANSMISSION_ROUTE), True, Nothing)
                            If byB IsNot Nothing Then
                                tmpAdrBuff(0) = byB(3)
                                tmpAdrBuff(1) = byB(4)
                                tmpAdrBuff(2) = byB(5)
                                tmpAdrBuff(3) = byB(6)
                                errorInProgress = False
                            Else

                                I_ = I_ - 1
                                errorInProgress = True
                                GoTo loop_end
                            End If
                        Else
                            byB = pCom.Read4BFromSerEE(intModule, 1024 + I_ * 4, True, Nothing)
                            If byB IsNot Nothing Then
                                tmpAdrBuff(0) = byB(5)
                                tmpAdrBuff(1) = byB(6)
                                tmpAdrBuff(2) = byB(7)
                                tmpAdrBuff(3) = byB(8)
                                errorInProgress = False
                            Else
                                I_ = I_ - 1
                                errorInProgress = True
                                GoTo loop_end
                            End If

                        End If
                    Case Correction_Type.NewCorrection, Correction_Type.Other

                        ' Low byte first. Adding 128 to the third byte adds 8388608, the offset
                        ' that ReadCalibPoints_th subtracts when it reads the curve.
                        tmpAdrBuff(0) = bufNew(I_) Mod 256
                        tmpAdrBuff(1) = bufNew(I_) >> 8 And &HFF
                        tmpAdrBuff(2) = (bufNew(I_) >> 16 And &HFF) + 128
                        tmpAdrBuff(3) = 0

                    ' Only Factory, NewCorrection and Other (a history entry, whose curve was put in
                    ' bufNew when it was selected) have data to write. Any other type ends the loop
                    ' and reports failure.
                    Case Else
                        errorInProgress = True
                        Exit For
                End Select


                ' save to EE
                If IsSecondRng < 1 Then
                    ' The write targets word 768+I (serial 2048+4*I), the area whose every 16th
                    ' entry ReadCalibPoints_th samples.
                    writeSuccess = pCom.SavePageEE(intModule, 768 + I_, tmpAdrBuff(0), tmpAdrBuff(1), tmpAdrBuff(2), tmpAdrBuff(3), clsCom.TRANSMISSION_ROUTE.CS3_IR_CPU, True, Nothing)
                Else
                    writeSuccess = pCom.Save4BToSerialEE(intModule, 2048 + I_ * 4, tmpAdrBuff(0), tmpAdrBuff(1), tmpAdrBuff(2), tmpAdrBuff(3), True, Nothing)
                End If

                If Not writeSuccess Then

                    ' A failed write decrements I_ so the same entry is tried again.
                    I_ = I_ - 1
                    errorInProgress = True
                Else

                    errorInProgress = False
                    ' Progress is shown every fifth entry to limit Invoke calls.
                    If I_ Mod 5 = 0 Then

                        Me.Invoke(insertDelegate, arrLang("frmCalibIR_006") & I_.ToString & "/255")
                    End If
                End If
loop_end:

            Next

        Catch ex As Exception
            errorInProgress = True

        End Try

        ' Each index is retried until it succeeds, so this is True only after Exit For or an
        ' exception.
        If errorInProgress Then
            Me.Invoke(insertDelegate, arrLang("frmCalibPdif_018"))
        Else

            arrCRCToUpdate(intModule) = arrCRCToUpdate(intModule) Or FlashExclude.O2_ZEROING
            Me.Invoke(insertDelegate, arrLang("frmCalibPdif_019"))

            BeepLong()

            bolFactoryLoaded = False
            bolCurveLoaded = False
            bolFirstTime = True
        End If

        Me.Invoke(blockCtrlDelegate, False)

    End Sub

#End Region


    ''' <summary>
    ''' True disables the controls and stops the timer, so no ReadNow runs while blocked; False
    ''' re-enables them.
    ''' </summary>
    Private Sub blockForm(ByVal val As Boolean)
        TimerRead.Enabled = Not val
        txtRefGas.Enabled = Not val
        cbCorrectionsList.Enabled = Not val
        ' Once unblocked, Calibrate is available when a reference gas was entered.
        btnCalibrate.Disabled = val Or Not bolRefGasSet
        btnRestore.Disabled = val
        btnZeroing.Enabled = Not val
        btnClearHistory.Enabled = Not val
        If btnChangeRange IsNot Nothing Then btnChangeRange.Enabled = Not val
    End Sub

    ''' <summary>
    ''' Rebuilds the list: database corrections for this module and range in date order, or a
    ''' Current entry built from the sensor when there are none, then the factory entry. It selects
    ''' the current entry, or the factory entry if none is current.
    ''' </summary>
    Private Sub FillCorrectionsList()
        cbCorrectionsList.Items.Clear()
        bolNewAdded = False
        Dim tmpCorr As CorrectionInfo
        Dim tmpData() As Collection
        Dim index As Integer = -1
        Dim tmpDate As DateTime
        Dim tmpRec As Collection
        Dim byB() As Byte
        Dim tmpInt As Single
        Dim tmpArr() As Byte
        Dim tmpVal As Single
        ' Only modules 1 to 15 are looked up; otherwise only the factory entry can appear.
        If intModule > 0 And intModule < 16 Then
            tmpData = clsDataBase.mGetRecords(clsDataBase.TableName.IRCorrections, "*", "IRC_SID=" & _
                   CStr(GlobalVariables.Modules(intModule).IDinDB) & " AND IRC_RANGE=" & RangeIndex.ToString, "IRC_DATETIME")
            ' Only a Nothing result takes the fallback branch below; an empty array just adds
            ' nothing.
            If tmpData IsNot Nothing Then

                ' Start the loop.
                For Each tmpRec In tmpData
                    tmpCorr = New CorrectionInfo
                    tmpDate = New DateTime()
                    tmpDate = CDate(tmpRec("IRC_DATETIME"))

                    tmpCorr.ID = CInt(tmpRec("IRC_ID"))
                    tmpCorr.SID = CInt(tmpRec("IRC_SID"))
                    tmpCorr.ZeroGas = CInt(tmpRec("IRC_ZERO_GAS"))
                    tmpCorr.ZeroSignal_1 = CInt(tmpRec("IRC_ZERO_SIGNAL_1"))
                    tmpCorr.ZeroSignal_2 = CInt(tmpRec("IRC_ZERO_SIGNAL_2"))
                    tmpCorr.RefGas = CInt(tmpRec("IRC_REF_GAS"))
                    tmpCorr.RefSignal_1 = CInt(tmpRec("IRC_REF_SIGNAL_1"))
                    tmpCorr.RefSignal_2 = CInt(tmpRec("IRC_REF_SIGNAL_2"))
                    tmpCorr.DateTime = tmpDate.ToString("yyyy-MM-dd [HH:mm:ss]")
                    tmpCorr.User = clsDataBase.mGetField(clsDataBase.TableName.Person, "(P_FIRST_NAME +' '+P_LAST_NAME)", "P_ID=" & tmpRec("IRC_OPERATOR"), "")
                    ' The record flagged current gets the selection.
                    If tmpRec("IRC_CURRENT") Then
                        tmpCorr.Type = Correction_Type.Current
                        index = cbCorrectionsList.Items.Count
                    Else
                        tmpCorr.Type = Correction_Type.Other

                    End If

                    cbCorrectionsList.Items.Add(tmpCorr)

                Next
            Else ' no record in table,add from current sensors recalibrated and not saved yet info
                If Not bolEqualCurves Then
                    tmpCorr = New CorrectionInfo
                    tmpCorr.Type = Correction_Type.Current
                    tmpCorr.SID = GlobalVariables.Modules(intModule).IDinDB

                    byB = pCom.ReadMemory_EE(intModule, 268, 0, 3, True, Nothing)
                    If byB IsNot Nothing Then
                        ' A day count in two bytes, read from word 268 where btnCalibrate_Click
                        ' stores the date for channel 0.
                        tmpVal = CInt(byB(6)) << 8 Or byB(5)
                        tmpCorr.DateTime = DateTime.FromOADate(tmpVal).ToString("yyyy-MM-dd [HH:mm:ss]")

                    End If

                    tmpCorr.ZeroGas = intGasZero
                    tmpCorr.ZeroSignal_1 = intZeroSignal_1
                    ' Sample 8 of the active curve, at gas 128*intDeltaPPM, the middle of the
                    ' 256-step grid.
                    tmpCorr.RefGas = arrCurrentSignals(0, 8)
                    tmpCorr.RefSignal_1 = arrCurrentSignals(1, 8)
                    tmpCorr.User = clsDataBase.mGetField(clsDataBase.TableName.Person, "(P_FIRST_NAME +' '+P_LAST_NAME)", "P_ID=" & CStr(ActiveUserID), "")
                    ' Saved straight away, so this entry becomes the module's current record.
                    addCorrectionToDb(tmpCorr)
                    index = cbCorrectionsList.Items.Count
                    cbCorrectionsList.Items.Add(tmpCorr)

                End If
            End If
        End If

        ' Handle loaded factory correction
        If bolFactoryLoaded And intFactoryCalibPtsNo > 0 Then
            ' Always added last. Its zero is the first factory point and its reference is the
            ' last; ID -1 keeps it out of changeActiveCorr.
            tmpCorr = New CorrectionInfo
            tmpCorr.ID = -1
            tmpCorr.SID = GlobalVariables.Modules(intModule).IDinDB
            tmpCorr.Type = Correction_Type.Factory
            tmpCorr.ZeroGas = arrFactoryGasesPts(0)
            tmpCorr.ZeroSignal_1 = arrFactorySignalsPts_ch1(0)
            tmpCorr.ZeroSignal_2 = arrFactorySignalsPts_ch2(0)
            tmpCorr.RefGas = arrFactoryGasesPts(intFactoryCalibPtsNo - 1)
            tmpCorr.RefSignal_1 = arrFactorySignalsPts_ch1(intFactoryCalibPtsNo - 1)
            tmpCorr.RefSignal_2 = arrFactorySignalsPts_ch2(intFactoryCalibPtsNo - 1)

            ' The factory date comes from word 1, bytes 3 and 4, and is shown without a time.
            tmpArr = pCom.ReadMemory_EE(intModule, 1, CType(0, clsCom.Sensor_MemType), CType(3, clsCom.TRANSMISSION_ROUTE), True, Nothing)
            If tmpArr IsNot Nothing Then
                tmpInt = CInt(tmpArr(4)) << 8 Or tmpArr(3)
                tmpCorr.DateTime = DateTime.FromOADate(tmpInt).ToString("yyyy-MM-dd")
            End If

            'end get factory calib time
            If index = -1 Then index = cbCorrectionsList.Items.Count
            cbCorrectionsList.Items.Add(tmpCorr)
        End If
        ' Setting the index raises SelectedIndexChanged, which rebuilds bufNew; with no index the
        ' list stays unselected.
        If index > -1 Then cbCorrectionsList.SelectedIndex = index
    End Sub

    ''' <summary>
    ''' First clears the current flag for this module and range, then inserts the entry as current,
    ''' so at most one record stays current. The new record ID is written back through ByRef.
    ''' </summary>
    Private Sub addCorrectionToDb(ByRef ciInfo As CorrectionInfo)
        If intModule > 0 And intModule < 16 Then
            changeActiveCorr()

            Dim values As String
            values = "'" & CStr(ciInfo.SID) & "',"
            values = values & "'" & ciInfo.ZeroGas & "',"
            values = values & "'" & ciInfo.ZeroSignal_1 & "',"
            values = values & "'" & ciInfo.ZeroSignal_2 & "',"
            values = values & "'" & ciInfo.RefGas & "',"
            values = values & "'" & ciInfo.RefSignal_1 & "',"
            values = values & "'" & ciInfo.RefSignal_2 & "',"
            values = values & "'" & ActiveUserID & "',"
            ' IRC_CURRENT is set to 1.
            values = values & "'" & "1" & "',"
            values = values & "'" & RangeIndex & "'"

            ciInfo.ID = clsDataBase.mAddRecord(clsDataBase.TableName.IRCorrections, "IRC_SID, IRC_ZERO_GAS, IRC_ZERO_SIGNAL_1, IRC_ZERO_SIGNAL_2," & _
                      " IRC_REF_GAS, IRC_REF_SIGNAL_1, IRC_REF_SIGNAL_2, IRC_OPERATOR, IRC_CURRENT, IRC_RANGE", values)
        End If
    End Sub

    ''' <summary>
    ''' Clears IRC_CURRENT on this module's current records for the active range, then, if an ID is
    ''' given, sets it on that record.
    ''' </summary>
    Private Sub changeActiveCorr(Optional ByVal newActiveID As Integer = -1)

        clsDataBase.mSaveRecord(clsDataBase.TableName.IRCorrections, "IRC_CURRENT", "0", "IRC_SID=" & CStr(GlobalVariables.Modules(intModule).IDinDB) & " AND IRC_CURRENT=1 AND IRC_RANGE=" & RangeIndex.ToString)

        If newActiveID > -1 Then

            clsDataBase.mSaveRecord(clsDataBase.TableName.IRCorrections, "IRC_CURRENT", "1", "IRC_SID=" & _
                        CStr(GlobalVariables.Modules(intModule).IDinDB) & " AND IRC_ID=" & CStr(newActiveID))
        End If
    End Sub

#Region "Barometric funcs"

    ''' <summary>
    ''' 1 + alfa equals CalibPress/GasPress, so the result is gas*GasPress/CalibPress. For example,
    ''' 100 with 1013 and 1000 gives about 98.72.
    ''' </summary>
    Private Function GasUncomp(ByVal intGas As Single) As Single
        Dim alfa As Single

        alfa = ((pMeasureBlocks(BlockNo).CalibPress - GasPress) / GasPress)

        Return intGas / (1 + alfa * 1)
    End Function

    ''' <summary>
    ''' The inverse of GasUncomp: multiplies by 1 + alfa.
    ''' </summary>
    Private Function GasComp(ByVal intGas As Single) As Single
        Dim alfa As Single

        alfa = ((pMeasureBlocks(BlockNo).CalibPress - GasPress) / GasPress)

        Return intGas + intGas * alfa * 1
    End Function

#End Region

#Region "ZeroSignals"

    ''' <summary>
    ''' Reads the zero gas from word 264 (or serial word 12) and both channels' zero signals. A
    ''' failed read keeps the previous value.
    ''' </summary>
    Private Sub getZeroSignals()
        Dim byB() As Byte
        If IsSecondRng < 1 Then
            byB = pCom.ReadMemory_EE(intModule, 264, 0, 3, True, Nothing)
            If byB IsNot Nothing Then
                sngGasZeroBase = CInt(byB(4)) << 8 Or byB(3)
                intGasZero = CInt(sngGasZeroBase)
            End If

        Else

            byB = pCom.Read4BFromSerEE(intModule, 12, True, Nothing)
            If byB IsNot Nothing Then
                sngGasZeroBase = CInt(byB(6)) << 8 Or byB(5)
                intGasZero = CInt(sngGasZeroBase)
            End If

        End If

        ' Memory type 3, addresses 65366 and 65370, decoded as signed 24-bit values like the live
        ' signals.
        byB = pCom.ReadMemory_EE(intModule, 65366, 3, 3, True, Nothing)
        If byB IsNot Nothing Then
            intZeroSignal_1 = (CInt(byB(5)) << 16 Or CInt(byB(4)) << 8 Or byB(3)) - 8388608
        End If
        byB = pCom.ReadMemory_EE(intModule, 65370, 3, 3, True, Nothing)
        If byB IsNot Nothing Then
            intZeroSignal_2 = (CInt(byB(5)) << 16 Or CInt(byB(4)) << 8 Or byB(3)) - 8388608
        End If

    End Sub

#End Region


    ''' <summary>
    ''' Returns an empty string for NoError or an unknown code, so lblInfo is cleared.
    ''' </summary>
    Private Function getCurveErrorTxt(ByVal err As Curve_Errors) As String
        Select Case err
            Case Curve_Errors.NoError : Return ""
            Case Curve_Errors.ZeroEqualRef : Return "E01: " & arrLang("frmCalibIR_025")
            Case Curve_Errors.NotGrowing : Return "E02: " & arrLang("frmCalibIR_026")
            Case Curve_Errors.IncorrectCoeff : Return "E03: " & arrLang("frmCalibIR_027")
            Case Curve_Errors.OverFlow : Return "E04: " & arrLang("frmCalibIR_029")
            Case Else : Return ""
        End Select
    End Function

#Region "Sensor's info"

    ''' <summary>
    ''' Each label equals intDeltaPPM * 250 ppm, shown as a percentage from 25000 ppm (2.5%) upward;
    ''' unlisted steps show "???".
    ''' </summary>
    Private Function SensorRange() As String
        Select Case intDeltaPPM
            Case 1 : Return "250ppm"
            Case 2 : Return "500ppm"
            Case 4 : Return "1000ppm"
            Case 8 : Return "2000ppm"
            Case 10 : Return "2500ppm"
            Case 20 : Return "5000ppm"
            Case 40 : Return "10000ppm"
            Case 80 : Return "20000ppm"
            Case 100 : Return "2.5%"
            Case 200 : Return "5%"
            Case 400 : Return "10%"
            Case 800 : Return "20%"
            Case 1000 : Return "25%"
            Case 2000 : Return "50%"
            Case 4000 : Return "100%"
            Case Else : Return "???"
        End Select
    End Function

#End Region

    ''' <summary>
    ''' RangeIndex 0 pairs with IsSecondRng below 1, and 1 with any other value.
    ''' </summary>
    Private Sub checkSecondRng()
        IsSecondRng = checkSerialEE(intModule)
        RangeIndex = IIf(IsSecondRng < 1, 0, 1)

    End Sub

End Class
