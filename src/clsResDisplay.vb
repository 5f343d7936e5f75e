' A user control that shows one measurement block's value, minimum, maximum and trend arrow, with
' its layout set by DisplayType and its colours by setPhaseColors. Setting BlockNumber picks an
' entry of pMeasureBlocks_tmp, chooses the display unit and the over-range text, and raises
' NameChanged. Each updateValue call reads an average from pBuffers (or pBuffers_tmp in an archive
' session), converts it from the block's base unit, and routes missing, erroneous or over-range
' data to displayError. Value and MinValue/MaxValue share strFormat_ and read Unit, so a unit must
' be set before values are pushed. A long press opens frmDispConfig to pick another block and
' saves the choice; a short click asks frmMain to show the block's info.
Imports System.Threading

Public Class clsResDisplay

    ''' <summary>
    ''' Foreground/background pairs, one per Colors_Scheme, passed to ColorFromRgb in
    ''' setPhaseColors; every pair except the archive one shares the same background value.
    ''' </summary>
    Friend Const FORE_COLOR As Integer = 15593974
    Friend Const BACK_COLOR As Integer = 5924205
    Friend Const FC_USELESS As Integer = 8026747
    Friend Const BC_USELESS As Integer = 5924205
    Friend Const FC_UNSAFE As Integer = 15710909
    Friend Const BC_UNSAFE As Integer = 5924205
    Friend Const FC_ERROR As Integer = 16711680
    Friend Const BC_ERROR As Integer = 5924205
    Friend Const FC_ARCHIVE As Integer = 0
    Friend Const BC_ARCHIVE As Integer = 6585445

    ''' <summary>
    ''' Drawn at (460, 2) by OnPaint, and only when the layout is Big_With_Graph.
    ''' </summary>
    Public GraphBmp As Bitmap
    ''' <summary>
    ''' Fill colour of the small bevelled swatch that OnPaint draws to the left of the name in the
    ''' Big layout.
    ''' </summary>
    Public ColorOnGraph As Color
    ''' <summary>
    ''' Carries the block name, block number, DisplayNumber and the current unit's DP; raised by the
    ''' BlockNumber and Unit setters.
    ''' </summary>
    Public Event NameChanged(name As String, blockNo As Integer, displayNo As Integer, dp As Integer)
    Friend BlockName As String
    ''' <summary>
    ''' Selects the settings column written after a long press: values below 20 give "SET_R1_D"
    ''' &amp; (n - 11), others "SET_R2_D" &amp; (n - 21), so 13 saves to SET_R1_D2 and 24 to
    ''' SET_R2_D3.
    ''' </summary>
    Friend DisplayNumber As Integer
    Enum DispType As Byte
        Big = 1
        Big_With_Graph = 2
        Medium = 3
        Small = 4
    End Enum


    Private _type As DispType
    ''' <summary>
    ''' -1 means no block is shown; updateValue, MinValue and MaxValue test for it before indexing
    ''' pMeasureBlocks_tmp.
    ''' </summary>
    Private _blockNo As Integer = -1
    Private _min As Single
    Private _max As Single
    Private _value As Single
    ''' <summary>
    ''' Numeric format shared by Value, MinValue and MaxValue; the Value setter rebuilds it from the
    ''' unit, so min/max use the format left by the last value shown.
    ''' </summary>
    Private strFormat_ As String
    ''' <summary>
    ''' Text shown in place of the value for error 10, built once per block selection in the
    ''' BlockNumber setter.
    ''' </summary>
    Private strOverRange As String
    Private _unit As Unit

    ''' <summary>
    ''' Set by the MouseUp handler and polled by the long-press wait loop in clsResDisplay_Click.
    ''' </summary>
    Private up As Boolean
    Private Shared _trendUp, _trendDown As Bitmap

    Private _backColor As Color = ColorFromRgb(BACK_COLOR)
    Private _foreColor As Color = ColorFromRgb(FORE_COLOR)

    Public Property BlockNumber() As Int32
        Get
            Return _blockNo
        End Get
        Set(ByVal Value As Int32)
            ' Assigning the current number again does nothing, so no NameChanged is raised.
            If Value = _blockNo Then Exit Property

            ' An in-range index whose entry is Nothing only takes the name and raises the event;
            ' unit, format and over-range text keep their previous values.
            If (Value > -1 And Value < pMeasureBlocks_tmp.Length) Then
                If pMeasureBlocks_tmp(Value) Is Nothing Then
                    BlockName = getBlockName(Value)
                    labName.Text = BlockName
                    _blockNo = Value
                    RaiseEvent NameChanged(BlockName, _blockNo, DisplayNumber, Unit.DP)
                    Exit Property
                End If
            Else
                ' Any out-of-range index, negative or too large, is handled as "no block".
                Value = -1
            End If

            ' Stored before the Unit setter runs below, because that setter looks up the name
            ' through _blockNo.
            _blockNo = Value
            If Value = -1 Then
                BlockName = "---"
                labName.Text = BlockName
                RaiseEvent NameChanged(BlockName, _blockNo, DisplayNumber, Unit.DP)
            Else
                BlockName = getBlockName(Value)

                ' Blocks 14 and 15, and any block whose base unit has PhotonCode 2, get a unit
                ' derived from a fixed unit code; every other block uses its own displayUnit.
                If _blockNo = 14 Then
                    Unit = getUnit(UnitPressDiff, pMeasureBlocks_tmp(Value).baseUnit)
                ElseIf _blockNo = 15 Then
                    Unit = getUnit(UnitPressAtm, pMeasureBlocks_tmp(Value).baseUnit)
                ElseIf pMeasureBlocks_tmp(Value).baseUnit.PhotonCode = 2 Then
                    Unit = getUnit(UnitTemp, pMeasureBlocks_tmp(Value).baseUnit)
                Else
                    Unit = pMeasureBlocks_tmp(Value).displayUnit
                End If

                strFormat_ = "######0.0"
                ' MeasureRange is held in base units, so it is converted to the chosen unit and
                ' formatted with that unit's format before ">" is prefixed.
                strOverRange = ">" & ChangeUnit(pMeasureBlocks_tmp(Value).MeasureRange, pMeasureBlocks_tmp(Value).baseUnit, Unit).ToString(_unit.Format)
                RaiseEvent NameChanged(BlockName, _blockNo, DisplayNumber, Unit.DP)
            End If
        End Set
    End Property

    Public Property Value() As Single
        Get
            Return _value
        End Get
        Set(Value As Single)
            _value = Value
            ' Reads Unit, so a unit must already be assigned; spaces in the unit's format are
            ' dropped before formatting.
            strFormat_ = Unit.Format.Replace(" ", "")
            labValue.Text = _value.ToString(strFormat_)
        End Set
    End Property

    ''' <summary>
    ''' The default is a sentinel meaning "no value supplied": the value is then read from pBuffers
    ''' according to ResultsDisplayMode.
    ''' </summary>
    Public Sub updateValue(Optional ByVal newValue As Integer = -2147483647)

        ' In an archive session any passed value is replaced by the session average from
        ' pBuffers_tmp.
        If bolArchiveSession Then      'reading archive
            picTrend.Visible = False
            newValue = pBuffers_tmp.getSessionAVR(_blockNo)
        Else
            picTrend.Visible = True
        End If

        ' With no block or an empty entry only "---" is shown.
        If _blockNo = -1 OrElse pMeasureBlocks_tmp(_blockNo) Is Nothing Then
            displayError(-1)
            Exit Sub
        End If

        With pMeasureBlocks_tmp(_blockNo)

            ' Forces the same unit rules as BlockNumber and writes the result back into the
            ' block's displayUnit; otherwise, when the block's displayUnit has been changed
            ' elsewhere (compared by name), this display adopts it.
            If _blockNo = 14 And _unit.PhotonCode <> UnitPressDiff Then
                Unit = getUnit(UnitPressDiff, .baseUnit)
                .displayUnit = _unit
            ElseIf _blockNo = 15 And _unit.PhotonCode <> UnitPressAtm Then
                Unit = getUnit(UnitPressAtm, .baseUnit)
                .displayUnit = _unit
            ElseIf .baseUnit.PhotonCode = 2 And _unit.PhotonCode <> UnitTemp Then
                Unit = getUnit(UnitTemp, .baseUnit)
                .displayUnit = _unit
            ElseIf .displayUnit.Name <> _unit.Name Then
                Unit = .displayUnit
            End If

            ' Error counts of 5 and above stop the update: 5 and 6 show "---", 10 shows the
            ' over-range text, and other counts leave the value label as it is but still blank
            ' min, max and the trend.
            If .errors > 4 Then
                displayError(.errors)
                Exit Sub
            End If

            Dim avr1, avr2 As Integer
            If newValue = -2147483647 Then
                If ResultsDisplayMode = Constans.DisplayMode.AVRTime Then
                    newValue = pBuffers.getLastAvrValue(_blockNo)
                    ' Block 33 shows the sum of the averages of blocks 33 and 34, overwriting the
                    ' value just read.
                    If _blockNo = 33 Then       'PM 2,5 + PM 10
                        avr1 = pBuffers.getLastAvrValue(33)
                        avr2 = pBuffers.getLastAvrValue(34)
                        ' Short.MinValue marks a missing average; one missing half counts as 0
                        ' (120 plus missing gives 120), and both missing keeps the result missing.
                        If avr1 = Short.MinValue And avr2 <> Short.MinValue Then avr1 = 0
                        If avr2 = Short.MinValue And avr1 <> Short.MinValue Then avr2 = 0
                        newValue = avr1 + avr2
                        If avr1 = Short.MinValue And avr2 = Short.MinValue Then newValue = Short.MinValue
                    End If
                Else
                    newValue = pBuffers.getSessionAVR(_blockNo)
                    If _blockNo = 33 Then       'PM 2,5 + PM 10
                        avr1 = pBuffers.getSessionAVR(33)
                        avr2 = pBuffers.getSessionAVR(34)
                        If avr1 = Short.MinValue And avr2 <> Short.MinValue Then avr1 = 0
                        If avr2 = Short.MinValue And avr1 <> Short.MinValue Then avr2 = 0
                        newValue = avr1 + avr2
                        If avr1 = Short.MinValue And avr2 = Short.MinValue Then newValue = Short.MinValue
                    End If
                End If
            End If

            ' A missing average after the reads shows "---".
            If newValue = Short.MinValue Then
                displayError(-1)
                Exit Sub
            End If

            ' Compared in base units, before conversion, against the block's MeasureRange.
            If newValue > .MeasureRange Then
                displayError(10)
                Exit Sub
            End If

            ' Assigns the Value property, not the local, so the label is reformatted.
            Value = ChangeUnit(newValue, .baseUnit, Unit)

            Try
                ' The trend compares the new value, still in base units, with the mean of the
                ' returned buffer: for {10, 12, 14} the mean is 12, so 13 shows the up arrow and
                ' 12 hides the arrow.
                Dim buffer As Integer() = pBuffers.getLastAvrBuff(_blockNo, 5)
                If buffer Is Nothing Then Return

                Dim avr As Single
                For i As Integer = 0 To buffer.Length - 1
                    avr += buffer(i)
                Next
                ' An empty buffer gives 0 / 0 as Single, which is NaN; both comparisons below are
                ' then false and the arrow is hidden.
                avr = avr / buffer.Length

                If newValue > avr Then
                    picTrend.Image = _trendUp
                    picTrend.Visible = True
                ElseIf newValue < avr Then
                    picTrend.Image = _trendDown
                    picTrend.Visible = True
                Else
                    picTrend.Visible = False
                End If

            Catch ex As Exception

            End Try

        End With
    End Sub

    Friend Property Unit() As Unit
        Get
            Return _unit
        End Get
        Set(Value As Unit)
            _unit = Value
            ' The name is looked up again on each unit change, and NameChanged is raised only when
            ' it differs.
            Dim newName As String = getBlockName(_blockNo)
            If Not BlockName.Equals(newName) Then
                BlockName = newName
                RaiseEvent NameChanged(BlockName, _blockNo, DisplayNumber, Unit.DP)
            End If

            ' Small shows name and unit on one line; every other layout puts the unit on a second
            ' line.
            If _type = DispType.Small Then
                labName.Text = BlockName & " [" & _unit.Name & "]"
            Else
                labName.Text = BlockName & vbCrLf & "[" & _unit.Name & "]"
            End If

        End Set
    End Property

    Public Property DisplayType() As DispType
        Get
            Return _type
        End Get
        Set(Value As DispType)
            ' Each case places the labels and sizes the control between SuspendLayout and
            ' ResumeLayout(False); Medium does not move the min/max labels, and Small hides them
            ' while no other case sets their Visible.
            _type = Value
            Select Case Value
                Case DispType.Big
                    SuspendLayout()
                    labName.Font = FontFromLogFont(Font_18px_bold)
                    labName.Location = New Point(24, 0)
                    labName.Size = New Size(90, 52)
                    labValue.Font = FontFromLogFont(FontCN_40px_normal)
                    labValue.Location = New Point(120, 2)
                    labValue.Size = New Size(162, 52)
                    labMaxValue.Font = FontFromLogFont(FontCN_18px_normal)
                    labMaxValue.Location = New Point(282, 0)
                    labMaxValue.Size = New Size(100, 22)
                    labMinValue.Font = FontFromLogFont(FontCN_18px_normal)
                    labMinValue.Location = New Point(282, 32)
                    labMinValue.Size = New Size(100, 22)
                    picTrend.Location = New Point(382, 2)

                    Me.Size = New Size(398, 53)
                    ResumeLayout(False)

                Case DispType.Big_With_Graph
                    SuspendLayout()
                    labName.Font = FontFromLogFont(Font_18px_bold)
                    labName.Location = New Point(2, 0)
                    labName.Size = New Size(90, 52)
                    labValue.Font = FontFromLogFont(FontCN_40px_normal)
                    labValue.Location = New Point(92, 0)
                    labValue.Size = New Size(173, 52)
                    labMaxValue.Font = FontFromLogFont(FontCN_18px_normal)
                    labMaxValue.Location = New Point(285, 0)
                    labMaxValue.Size = New Size(100, 22)
                    labMinValue.Font = FontFromLogFont(FontCN_18px_normal)
                    labMinValue.Location = New Point(285, 32)
                    labMinValue.Size = New Size(100, 22)
                    picTrend.Location = New Point(385, 2)

                    Me.Size = New Size(398, 52)
                    ResumeLayout(False)

                Case DispType.Medium
                    SuspendLayout()
                    labName.Font = FontFromLogFont(Font_18px_bold)
                    labName.Location = New Point(2, 0)
                    labName.Size = New Size(80, 52)
                    labValue.TextAlign = clsLabel2.TextAlignType.MiddleRight
                    labValue.Font = FontFromLogFont(FontCN_24px_bold)
                    labValue.Location = New Point(82, 0)
                    labValue.Size = New Size(125, 52)
                    picTrend.Location = New Point(207, 2)

                    Me.Size = New Size(223, 53)
                    ResumeLayout(False)

                Case DispType.Small
                    SuspendLayout()
                    labName.Font = FontFromLogFont(Font_14px_bold)
                    labName.Location = New Point(2, 0)
                    labName.Size = New Size(120, 20)
                    labValue.Font = FontFromLogFont(FontCN_24px_bold)
                    labValue.Location = New Point(10, 22)
                    labValue.Size = New Size(130, 40)
                    labValue.TextAlign = clsLabel2.TextAlignType.MiddleRight
                    labMaxValue.Visible = False
                    labMinValue.Visible = False
                    picTrend.Location = New Point(137, 0)

                    Me.Size = New Size(150, 62)
                    ResumeLayout(False)
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Child label mouse events are routed to the control's own handlers so that pressing or
    ''' clicking anywhere on the display behaves the same.
    ''' </summary>
    Public Sub New()
        MyBase.new()
        InitializeComponent()
        labName.TextAlign = clsLabel2.TextAlignType.MiddleLeft
        labValue.TextAlign = clsLabel2.TextAlignType.MiddleRight
        labMaxValue.TextAlign = clsLabel2.TextAlignType.TopRight
        labMinValue.TextAlign = clsLabel2.TextAlignType.BottomRight
        ' Gives the control the Big layout until a caller sets another.
        Me.DisplayType = DispType.Big
        AddHandler labName.MouseDown, AddressOf Me.clsResDisplay_Click
        AddHandler labName.MouseUp, AddressOf Me.clsResDisplay_UP
        AddHandler labName.Click, AddressOf Me.blockInfo
        AddHandler labValue.MouseDown, AddressOf Me.clsResDisplay_Click
        AddHandler labValue.MouseUp, AddressOf Me.clsResDisplay_UP
        AddHandler labValue.Click, AddressOf Me.blockInfo
        AddHandler labMaxValue.MouseDown, AddressOf Me.clsResDisplay_Click
        AddHandler labMaxValue.MouseUp, AddressOf Me.clsResDisplay_UP
        AddHandler labMaxValue.Click, AddressOf Me.blockInfo
        AddHandler labMinValue.MouseDown, AddressOf Me.clsResDisplay_Click
        AddHandler labMinValue.MouseUp, AddressOf Me.clsResDisplay_UP
        AddHandler labMinValue.Click, AddressOf Me.blockInfo
    End Sub

    ''' <summary>
    ''' The getter returns the last converted minimum rounded to Integer, in display units, not the
    ''' base-unit value that was set.
    ''' </summary>
    Public Property MinValue() As Int32
        Get
            Return CInt(_min)
        End Get
        Set(Value As Int32)
            ' No block, an empty entry or an error count above 4 leaves the label untouched.
            If _blockNo = -1 Then Exit Property
            If pMeasureBlocks_tmp(_blockNo) Is Nothing Then Exit Property
            If pMeasureBlocks_tmp(_blockNo).errors > 4 Then Exit Property

            ' Short.MinValue or an archive session shows "---"; otherwise the value is converted
            ' to the current unit, and a NaN result leaves the previous text.
            If Value = Short.MinValue Or bolArchiveSession Then
                labMinValue.Text = "---"
            Else
                _min = CType(ChangeUnit(Value, pMeasureBlocks_tmp(_blockNo).baseUnit, _unit), Single)
                If Not Single.IsNaN(_min) Then labMinValue.Text = _min.ToString(strFormat_)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same rules as MinValue, applied to the maximum label.
    ''' </summary>
    Public Property MaxValue() As Int32
        Get
            Return CInt(_max)
        End Get
        Set(Value As Int32)
            If _blockNo = -1 Then Exit Property
            If pMeasureBlocks_tmp(_blockNo) Is Nothing Then Exit Property
            If pMeasureBlocks_tmp(_blockNo).errors > 4 Then Exit Property

            If Value = Short.MinValue Or bolArchiveSession Then
                labMaxValue.Text = "---"
            Else
                _max = CType(ChangeUnit(Value, pMeasureBlocks_tmp(_blockNo).baseUnit, _unit), Single)
                If Not Single.IsNaN(_max) Then labMaxValue.Text = _max.ToString(strFormat_)
            End If
        End Set
    End Property

    ''' <summary>
    ''' A scheme matched by no case keeps the previous colours but still reapplies them; the name
    ''' label's foreground is never changed here.
    ''' </summary>
    Friend Sub setPhaseColors(ByVal scheme As Colors_Scheme)

        Select Case scheme
            Case Colors_Scheme.RESULTS_DEFAULT
                _foreColor = ColorFromRgb(FORE_COLOR)
                _backColor = ColorFromRgb(BACK_COLOR)
            Case Colors_Scheme.RESULTS_USELESS
                _foreColor = ColorFromRgb(FC_USELESS)
                _backColor = ColorFromRgb(BC_USELESS)
            Case Colors_Scheme.RESULTS_UNSAFE
                _foreColor = ColorFromRgb(FC_UNSAFE)
                _backColor = ColorFromRgb(BC_UNSAFE)
            Case Colors_Scheme.RESULTS_ERROR
                _foreColor = ColorFromRgb(FC_ERROR)
                _backColor = ColorFromRgb(BC_ERROR)

            Case Colors_Scheme.RESULTS_ARCHIVE
                _foreColor = ColorFromRgb(FC_ARCHIVE)
                _backColor = ColorFromRgb(BC_ARCHIVE)

        End Select

        Me.BackColor = _backColor
        Me.ForeColor = _foreColor

        labName.BackColor = _backColor

        labValue.ForeColor = _foreColor
        labValue.BackColor = _backColor

        labMaxValue.BackColor = _backColor
        labMinValue.BackColor = _backColor

        ' Min and max follow the scheme's foreground only in archive sessions; otherwise they stay
        ' in the default foreground.
        If bolArchiveSession Then
            labMaxValue.ForeColor = _foreColor

            labMinValue.ForeColor = _foreColor
        Else
            labMaxValue.ForeColor = ColorFromRgb(FORE_COLOR)

            labMinValue.ForeColor = ColorFromRgb(FORE_COLOR)
        End If

    End Sub

    ''' <summary>
    ''' Only -1, 5, 6 and 10 change the value text; every call hides the trend and blanks min and
    ''' max.
    ''' </summary>
    Public Sub displayError(ByVal errNumber As Int32)
        Select Case errNumber
            Case -1
                labValue.Text = "---"            'non dovrebbe accadere mai
            Case 5
                labValue.Text = "---"
            Case 6
                labValue.Text = "---"
            Case 10
                labValue.Text = strOverRange
        End Select

        picTrend.Visible = False
        labMaxValue.Text = "---"
        labMinValue.Text = "---"
    End Sub

    Private Sub clsResDisplay_Click(sender As Object, _
                                    e As System.Windows.Forms.MouseEventArgs) _
                                    Handles Me.MouseDown

        ' The right button never opens the configuration dialog.
        If e.Button = Windows.Forms.MouseButtons.Right Then
            Exit Sub
        End If

        up = False
        ' Waits 101 rounds of DoEvents plus a 5 ms sleep, about half a second or more; a mouse-up
        ' in that time ends the wait so the press counts as a click.
        For i As Integer = 0 To 5 * 20
            DoEvents()
            Thread.Sleep(5)
            If up Then Exit Sub
        Next

        Dim frmChangeInfo As New frmDispConfig
        frmChangeInfo.VariableID = BlockNumber
        frmChangeInfo.BringToFront()        'NECESSARIO (per qualche motivo)
        frmChangeInfo.TopMost = True

        BeepShort()
        StatusBar.HideQuickMenuIco()
        frmChangeInfo.ShowDialog()
        StatusBar.ShowQuickMenuIco()

        ' Applies the dialog's choice through BlockNumber, which updates name, unit and over-range
        ' text.
        BlockNumber = frmChangeInfo.NewVariableID
        frmChangeInfo.Dispose()
        ' The choice is saved to the Settings row with SET_ID=1 only when a block, not -1, was
        ' chosen.
        If _blockNo > -1 Then
            Dim qry As String = "SET_R"

            If DisplayNumber < 20 Then
                qry &= "1_D" & CType(DisplayNumber - 11, String)
            Else
                qry &= "2_D" & CType(DisplayNumber - 21, String)
            End If

            clsDataBase.mSaveRecord(clsDataBase.TableName.Settings, qry, CStr(_blockNo), "SET_ID=1")
        End If

    End Sub

    Private Sub clsResDisplay_UP(sender As Object, _
                                 e As System.Windows.Forms.MouseEventArgs) _
                                 Handles Me.MouseUp
        up = True
    End Sub

    ''' <summary>
    ''' Hands this block to frmMain's info navigation: sets DispVariable, resets PramInfoCnt, sets
    ''' bolDispVariableInfo and calls ServeNaviInfo.
    ''' </summary>
    Private Sub blockInfo(sender As Object, e As EventArgs) Handles Me.Click
        DispVariable = BlockNumber
        bolDispVariableInfo = False
        frmMain.PramInfoCnt = 0
        bolDispVariableInfo = True
        frmMain.ServeNaviInfo()
    End Sub

    Public Sub updateGraph()
        ' Marks the area where GraphBmp is drawn; Refresh then repaints at once instead of waiting
        ' for the message loop.
        Me.Invalidate(New Rectangle(460, 2, 155, 55))
        Me.Refresh()
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)
        Select Case _type
            Case DispType.Big
                ' The swatch is a 15 x 32 fill with lighter top and left edges and darker right
                ' and bottom edges, giving a raised look.
                Using graphBrush As New SolidBrush(ColorOnGraph)
                    e.Graphics.FillRectangle(graphBrush, 5, 10, 15, 32)
                End Using

                Dim brighterColor As Color = clsGraphData.brighter(ColorOnGraph, 0.55F)
                Dim darkerColor As Color = clsGraphData.darker(ColorOnGraph, 0.65F)
                Using brighterPen As New Pen(brighterColor), darkerPen As New Pen(darkerColor)
                    e.Graphics.DrawLine(brighterPen, 4, 10, 20, 10)
                    e.Graphics.DrawLine(brighterPen, 4, 10, 4, 42)

                    e.Graphics.DrawLine(darkerPen, 20, 11, 20, 42)
                    e.Graphics.DrawLine(darkerPen, 4, 42, 20, 42)
                End Using

            ' Medium and Small draw nothing beyond the base painting.
            Case DispType.Big_With_Graph
                If Not GraphBmp Is Nothing Then
                    e.Graphics.DrawImage(GraphBmp, 460, 2)
                End If

        End Select

    End Sub
End Class
