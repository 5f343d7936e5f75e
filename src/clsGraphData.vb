Imports System.Threading

Public Class clsGraphData
    ''' <summary>
    ''' The arrays below take their bounds from this initial value before the constructor body runs,
    ''' so they hold indices 0 to 3 unless the constructor enlarges them for a larger varsNo. Loops
    ''' use it as the highest index, not a count.
    ''' </summary>
    Public VARIABLES_NUMBER As Integer = 3
    Private Const MROY As Int32 = 10

    ' Different type of variables
    Public Thread_genGraph As Thread

    'Container for common data
    Public BgColor As Color   'Graph's backgroung color
    Public Suspend As Boolean  'When true genGraph method is suspend
    Public AreaWidth As Integer 'Available area width
    Public Stretch As Boolean    'When true is to stretch the graph  
    ''stretch mode
    Dim sngStretchFactor As Single
    Private spans_() As Integer = {1, 2, 5}
    Private intLastAvrTime As Integer

    ''' <summary>
    ''' associated graph navigator
    ''' </summary>
    ''' <remarks></remarks>
    Dim navigator_ As clsGraphNavi
    Private width_ As Integer
    Private height_ As Integer
    Private graphHeight_ As Integer
    Public DrawAvrLine As Boolean
    ''' <summary>
    ''' number of buffered data recorded before the resoluton's change 
    ''' </summary>
    ''' <remarks></remarks>
    Private avrFaktor_ As Integer
    Private minTimeSpan_ As Integer
    Private visibleTimeSpan_ As Integer   ' 'time span available is half the graph navigator' time span 
    Public ActiveVariable As Integer
    Public Visibility(VARIABLES_NUMBER) As Boolean    'When false the varible must not be displayed.
    Private autoScale_(VARIABLES_NUMBER) As Boolean
    Private dp_(VARIABLES_NUMBER) As Integer   'Decimal places of the values to display
    Private min_(VARIABLES_NUMBER) As Integer  'Minimum values recorded, ffor each variables
    Private max_(VARIABLES_NUMBER) As Integer  'Max values
    Private sngMin_(VARIABLES_NUMBER) As Single 'in case of decimal places
    Private sngMax_(VARIABLES_NUMBER) As Single 'in case of decimal places
    Private avr_(VARIABLES_NUMBER) As Integer 'Computed avaregae value in the graph autoscale mode
    Private range_(VARIABLES_NUMBER) As Single  'max-min+10
    Private scale_(VARIABLES_NUMBER) As Single    '(max-min)/10
    Private scaleMin_(VARIABLES_NUMBER) As Integer   'The minimum value displayed on the Y axis
    Private scaleMax_(VARIABLES_NUMBER) As Integer 'The maximum value displayed
    Private sngScaleMin_(VARIABLES_NUMBER) As Single
    Private sngScaleMax_(VARIABLES_NUMBER) As Single
    Private spanOY_(VARIABLES_NUMBER) As Single    'Gap between Yaxis' labels in autoscale mode: 1, 2 or 5 multiplied by a power of 10 ( spans_ array)
    Private minSpan_(VARIABLES_NUMBER) As Single   'Minimal graph's variation respecting the decimal places
    Private valperpx_(VARIABLES_NUMBER) As Single   'value/pixel ratio
    Private lastValues_(VARIABLES_NUMBER) As Integer   'last values displayed in the view
    Private lastValHeight_(VARIABLES_NUMBER) As Integer   'the last value's heigth
    Public lastAvrHeight_(VARIABLES_NUMBER) As Integer   'the height of the most recent average value
    Private variables_(VARIABLES_NUMBER) As Integer 'Variables ID
    Private linesThickness_(VARIABLES_NUMBER) As Integer  'wideness of the line
    Private bufsize_ As Integer  'to be removed after vaiables' generalization
    Private bolRefresh As Boolean 'Sleep viat is interrrupted when it is true.
    Private colors_(VARIABLES_NUMBER) As Color 'variables' colors
    Private refreshMethod_ As GlobalVariables.Dlg_NoArgs
    Public MarkerPos As Integer 'position de la marque
    Public MarkerValue(VARIABLES_NUMBER) As Integer 'Marks' values at each variables

    Public GraphPoints() As Array 'variables' graphical points
    Public LinesPoints(VARIABLES_NUMBER) As Array  'variables' graphical points during the lines
    Public pens(VARIABLES_NUMBER) As Pen      'variables' colors

    Public Property Variable_1() As Integer
        Get
            Return variables_(0)
        End Get
        Set(ByVal Value As Integer)
            variables_(0) = Value
        End Set
    End Property
    Public Property Variable_2() As Integer
        Get
            Return variables_(1)
        End Get
        Set(ByVal Value As Integer)
            variables_(1) = Value
        End Set
    End Property
    Public Property Variable_3() As Integer
        Get
            Return variables_(2)
        End Get
        Set(ByVal Value As Integer)
            variables_(2) = Value
        End Set
    End Property
    Public Property Variable_4() As Integer
        Get
            Return variables_(3)
        End Get
        Set(ByVal Value As Integer)
            variables_(3) = Value
        End Set
    End Property

    Public ReadOnly Property LastValue_1() As Integer
        Get
            Return lastValues_(0)
        End Get
    End Property
    Public ReadOnly Property LastValue_2() As Integer
        Get
            Return lastValues_(1)
        End Get
    End Property
    Public ReadOnly Property LastValue_3() As Integer
        Get
            Return lastValues_(2)
        End Get
    End Property
    Public ReadOnly Property LastValue_4() As Integer
        Get
            Return lastValues_(3)
        End Get
    End Property
    Public ReadOnly Property BufSize() As Object
        Get
            Return bufsize_
        End Get
    End Property

    ''' <summary>
    ''' Assiociated graph navigator
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Navigator() As clsGraphNavi
        Get
            Return navigator_
        End Get
        Set(ByVal Value As clsGraphNavi)
            navigator_ = Value
            navigator_.Graph = Me
            ' The navigator gets the full span, twice the visible one. Value must not be Nothing
            ' because it is dereferenced at once.
            navigator_.GraphTimeSpan = visibleTimeSpan_ * 2
            navigator_.MaxTimeSpan = 3600
        End Set
    End Property

    ''' <summary>
    ''' The width of the graph area.
    ''' <p>In case of stretched view, only a portion of the complete drawing is displayed</p>
    ''' </summary>
    Public Property Width() As Integer
        Get
            Return width_
        End Get
        Set(ByVal Value As Integer)
            width_ = Value
        End Set
    End Property
    Public Property Height() As Integer
        Get
            Return height_
        End Get
        Set(ByVal Value As Integer)
            height_ = Value
            graphHeight_ = Value - 2 ' 1 for each top and bottom square.
        End Set
    End Property
    Public Property TimeSpan() As Integer
        Get
            Return visibleTimeSpan_ * 2
        End Get
        Set(ByVal Value As Integer)
            ' Integer assignment rounds half to even: 601 gives 300 here and reads back as 600. A
            ' visible span of 900 over a minimum of 600 makes avrFaktor_ 2.
            visibleTimeSpan_ = Value / 2 ' displayed in two parts
            avrFaktor_ = visibleTimeSpan_ / minTimeSpan_
            If navigator_ Is Nothing = False Then
                navigator_.GraphTimeSpan = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Build graph data of a zone
    ''' </summary>
    ''' <param name="width">Zone's width in pixels</param>
    ''' <param name="height">Zone's height</param>
    ''' <param name="bgcolor_">Background color</param>
    ''' <param name="varsNo">Number of variables</param>
    ''' <param name="dataFromOutBuffer">True if data come from an external buffer</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal width As Integer, ByVal height As Integer, Optional ByVal bgColor_ As Integer = 16777215, Optional ByVal varsNo As Integer = 3, Optional ByVal dataFromOutBuffer As Boolean = False)
        Dim i As Integer
        BgColor = ColorFromRgb(bgColor_)
        width_ = width
        height_ = height
        ' Must match the two-pixel margin in the Height setter.
        graphHeight_ = height - 2
        VARIABLES_NUMBER = varsNo
        If varsNo > UBound(Visibility) Then ReDim Preserve Visibility(varsNo), autoScale_(varsNo), dp_(varsNo), min_(varsNo), max_(varsNo), sngMin_(varsNo), sngMax_(varsNo), avr_(varsNo), range_(varsNo), scale_(varsNo), scaleMin_(varsNo), scaleMax_(varsNo), sngScaleMin_(varsNo), sngScaleMax_(varsNo), spanOY_(varsNo), minSpan_(varsNo), valperpx_(varsNo), lastValues_(varsNo), lastValHeight_(varsNo), lastAvrHeight_(varsNo), variables_(varsNo), linesThickness_(varsNo), colors_(varsNo), MarkerValue(varsNo), LinesPoints(varsNo), pens(varsNo)
        ' Otherwise GraphPoints stays Nothing.
        If dataFromOutBuffer Then ReDim GraphPoints(varsNo)
        avrFaktor_ = 1
        ActiveVariable = -1
        ' The minimum and visible spans both start at the width, so avrFaktor_ starts at 1.
        minTimeSpan_ = width_ '600px    
        visibleTimeSpan_ = width_
        intLastAvrTime = AVRtime
        For i = 0 To VARIABLES_NUMBER
            autoScale_(i) = True

            '' default scale's values
            min_(i) = &HFFFF8000
            max_(i) = &HFFFF8000
            scaleMax_(i) = &HFFFF8000
            scaleMin_(i) = &HFFFF8000
            dp_(i) = 0
            range_(i) = 1
            valperpx_(i) = 1
            lastValues_(i) = 0
            Visibility(i) = True
            lastAvrHeight_(i) = 0
            lastValHeight_(i) = 0
            linesThickness_(i) = 1
        Next
        '' default variables and colors
        If VARIABLES_NUMBER = 0 Then
            colors_(0) = ColorFromRgb(15593974)
        Else
            colors_(0) = ColorFromRgb(46335)
        End If
        colors_(1) = ColorFromRgb(15830345)
        colors_(2) = ColorFromRgb(16644619)
        colors_(3) = ColorFromRgb(6749952)
        Suspend = True    'variables are not transfert to the graphic buffer yet. 
        ' The shared event holds this instance until Dispose removes the handler.
        AddHandler clsBuffers.ResetGraph, AddressOf Reset
    End Sub

    Public Shared Function brighter(ByVal baseColor As Color, ByVal factor As Single) As Color
        Dim r As Object = baseColor.R
        Dim g As Object = baseColor.G
        Dim b As Object = baseColor.B
        ' r is late-bound, so the sum is a Single: R 200 with factor 0.5 gives 300, clamped to
        ' 255.
        r = r + r * factor
        If r > 255 Then r = 255
        g = g + g * factor
        If g > 255 Then g = 255
        b = b + b * factor
        If b > 255 Then b = 255
        Return Color.FromArgb(r, g, b)
    End Function
    Public Shared Function darker(ByVal baseColor As Color, ByVal factor As Single) As Color
        Dim r As Object = baseColor.R
        Dim g As Object = baseColor.G
        Dim b As Object = baseColor.B
        ' R 200 with factor 0.25 gives 150. A factor above 1 goes negative and is clamped to 0.
        r = r - r * factor
        If r < 0 Then r = 0
        g = g - g * factor
        If g < 0 Then g = 0
        b = b - b * factor
        If b < 0 Then b = 0
        Return Color.FromArgb(r, g, b)
    End Function
    Public Function getColor(ByVal variableNo As Integer) As Color
        ' Out-of-range channels get the same colour as a single-channel graph's first line.
        If variableNo < 0 Or variableNo > VARIABLES_NUMBER Then Return ColorFromRgb(15593974)
        getColor = colors_(variableNo)
    End Function
    Public Sub setColor(ByVal variableNo As Integer, ByVal intColor As Integer)
        colors_(variableNo) = ColorFromRgb(intColor)
    End Sub
    Public Function getMinValue(Optional ByVal variableNo As Integer = -1) As Integer
        ' Nothing becomes 0 in an Integer function, so callers cannot tell "no channel" from a
        ' stored 0.
        If variableNo = -1 Then Return Nothing
        Return min_(variableNo)
    End Function
    Public Function getMaxValue(Optional ByVal variableNo As Integer = -1) As Integer
        If variableNo = -1 Then Return Nothing
        Return max_(variableNo)
    End Function
    Public Function getScaleMin(Optional ByVal variableNo As Integer = -1) As Integer
        If variableNo < 0 Or variableNo > VARIABLES_NUMBER Then Return Nothing
        Return scaleMin_(variableNo)
    End Function
    Public Function getScaleMax(Optional ByVal variableNo As Integer = -1) As Integer
        If variableNo < 0 Or variableNo > VARIABLES_NUMBER Then Return Nothing
        Return scaleMax_(variableNo)
    End Function
    Public Function getAvrValue(Optional ByVal variableNo As Integer = -1) As Integer
        If variableNo = -1 Then Return Nothing
        Return avr_(variableNo)
    End Function
    Public Function getLastValue(Optional ByVal variableNo As Integer = -1) As Integer
        If variableNo = -1 Then Return Nothing
        Return lastValues_(variableNo)
    End Function
    Public Function getLastValueHeight(Optional ByVal variableNo As Integer = -1) As Integer
        If variableNo = -1 Then Return Nothing
        Return lastValHeight_(variableNo)
    End Function
    Public Function getLastAvrHeight(Optional ByVal variableNo As Integer = -1) As Integer
        If variableNo = -1 Then Return Nothing
        Return lastAvrHeight_(variableNo)
    End Function
    Public Function getVarVisibility(ByVal variableNo As Integer) As Boolean
        If variableNo < 0 Or variableNo > VARIABLES_NUMBER Then Return Nothing
        Return Visibility(variableNo)
    End Function
    Public Function getBlockNumber(ByVal variableNo As Integer) As Integer
        ' Out-of-range channels fall back to channel 0.
        If variableNo < 0 Or variableNo > variables_.Length - 1 Then variableNo = 0
        Return variables_(variableNo)
    End Function
    Public Sub setAutoScale(ByVal variableNo As Integer, ByVal value As Boolean)
        Try
            ' Setting the same value again keeps the current scale. A change runs resetVariable
            ' whether autoscale is turned on or off. Errors such as a bad index are swallowed.
            If autoScale_(variableNo) = value Then Exit Sub
            autoScale_(variableNo) = value
            resetVariable(variableNo)   'scale values  reseted if autoscale is true; else old values are kept                
        Catch ex As Exception

        End Try
    End Sub
    Public Sub setBlockNumber(ByVal variableNo As Integer, ByVal blockNo As Integer)
        variables_(variableNo) = blockNo
    End Sub
    Public Sub setVariable(ByVal variableNo As Integer, ByVal blockNo As Integer, ByVal dp As Integer, ByVal autoScale As Boolean, Optional ByVal lineThickness As Integer = 1)
        Try
            variables_(variableNo) = blockNo
            autoScale_(variableNo) = autoScale
            linesThickness_(variableNo) = lineThickness
            dp_(variableNo) = dp
            ' dp 2 gives 100, while dp 0 and 1 both give 10.
            If dp > 0 Then
                minSpan_(variableNo) = 10 ^ dp
            Else
                minSpan_(variableNo) = 10
            End If
            resetVariable(variableNo)   'scale values  reseted if autoscale is true; else old values are kept                
        Catch ex As Exception

        End Try
    End Sub
    Public Sub setScale(ByVal variableNo As Integer, ByVal minValue As Integer, ByVal maxValue As Integer)
        Dim multi As Integer = 1, j As Integer = 0, _KO As Boolean = True
        ' Try to compute a human readable scale on Y axis
        ' Start with the 1,2,5 then 10,20,50 then 100,200,500...
        min_(variableNo) = minValue
        max_(variableNo) = maxValue
        range_(variableNo) = max_(variableNo) - min_(variableNo)
        Do
            ' Candidate spans rise 1, 2, 5, 10, 20, 50... times minSpan_, which only setVariable
            ' sets. Example with minSpan_ 10, min 23 and max 57: the range of 34 first fits 50, so
            ' scale is 5, scaleMin is Int(4.6)*5 = 20 and scaleMax is 70.
            Dim s As Single = spans_(j) * multi * minSpan_(variableNo)
            If range_(variableNo) <= s Then
                spanOY_(variableNo) = s
                _KO = False
            End If
            j += 1
            If j > 2 Then
                j = 0
                multi *= MROY
            End If
            If _KO = False Then
                scale_(variableNo) = spanOY_(variableNo) / 10
                If scale_(variableNo) > 0 And scale_(variableNo) > 0 Then
                    ' Int floors toward minus infinity, so negative minimums round down too: min
                    ' -7 with scale 2 gives -8.
                    scaleMin_(variableNo) = Int(min_(variableNo) / scale_(variableNo)) * scale_(variableNo)
                Else
                    scaleMin_(variableNo) = 0
                End If
                scaleMax_(variableNo) = scaleMin_(variableNo) + spanOY_(variableNo)
                ' A span can hold the range yet miss the max after flooring. With min 3 and max 23
                ' the span 20 fits, but scaleMin is 2 and scaleMax 22 < 23, so the search goes on
                ' to 50 with scaleMin 0.
                If scaleMax_(variableNo) < max_(variableNo) Then  'check that max value is visible
                    _KO = True  ' continue to find a best scale
                End If
                If _KO = False Then Exit Do
            End If
        Loop
        ' Pixels per value unit despite the name: a graphHeight_ of 100 over a span of 50 gives 2.
        valperpx_(variableNo) = graphHeight_ / spanOY_(variableNo)
    End Sub
    ''' <summary>
    ''' Reset all scales datas 
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub resetVariable(ByVal variableNo As Integer)
        min_(variableNo) = &HFFFF8000 ' tres petit valeur negative
        max_(variableNo) = &HFFFF8000
        scaleMax_(variableNo) = &HFFFF8000
        scaleMin_(variableNo) = &HFFFF8000
        range_(variableNo) = 10
        valperpx_(variableNo) = 1
    End Sub

    Friend Sub makeThreade(ByVal method As GlobalVariables.Dlg_NoArgs)
        Try
            refreshMethod_ = method
            ' Created but not started, so startThreade must follow. It is a background thread so
            ' it does not keep the process alive, and its below-normal priority makes it yield to
            ' the UI thread.
            Thread_genGraph = New Thread(AddressOf genGraph)
            Thread_genGraph.IsBackground = True          'I want a thread to end at the end of the application
            Thread_genGraph.Priority = ThreadPriority.BelowNormal
        Catch ex As Exception

        End Try
    End Sub
    Public Sub startThreade()
        Thread_genGraph.Start()
    End Sub
    Public Sub stopThreade()
        ' Does nothing without a thread from makeThreade. Clearing Thread_genGraph also ends the
        ' genGraph loop condition.
        If Thread_genGraph Is Nothing Then Exit Sub
        Call Thread_genGraph.Abort()
        Call Thread_genGraph.Join()
        Thread_genGraph = Nothing
    End Sub
    Public Sub Dispose()
        stopThreade()
        RemoveHandler clsBuffers.ResetGraph, AddressOf Reset
    End Sub
    Public Function heightForValue(ByVal variableNo As Integer, Optional ByVal value As Single = 0) As Integer
        Try
            ' A value of 0 means "use the last value", so an actual zero cannot be plotted through
            ' this argument.
            If value = 0 Then value = lastValues_(variableNo)
            ' Y is counted from the top. With graphHeight_ 100, scaleMin 20, valperpx 2 and value
            ' 45 the result is 100 - 50 = 50. On any exception the result is 0.
            Return graphHeight_ - (value - scaleMin_(variableNo)) * valperpx_(variableNo)
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    Public Sub Refresh()
        If Thread_genGraph Is Nothing = False Then
            bolRefresh = True
        Else
            ' With no thread, genGraph runs on the caller. The loop condition is false, so it does
            ' one pass and returns.
            genGraph()
        End If
    End Sub
    ''' <summary>
    ''' Reset Variables' scales' values. Graphic buffer is empty
    ''' </summary>
    Public Sub Reset()
        For i As Integer = 0 To VARIABLES_NUMBER
            min_(i) = &HFFFF8000
            max_(i) = &HFFFF8000
            scaleMax_(i) = &HFFFF8000
            scaleMin_(i) = &HFFFF8000
            range_(i) = 10
            valperpx_(i) = 1
        Next
        intLastAvrTime = AVRtime
    End Sub
    ''' <summary>
    ''' Infinite loop method; Compute graph's points from samples stored in the buffer
    ''' </summary>
    ''' <remarks>this method is excecuted in a thread</remarks>
    Private Sub genGraph()
        Dim j As Integer, intCount As Integer
        Dim tmpPoints() As Point
        Dim i As Integer

        For i = 0 To VARIABLES_NUMBER
            ' Pens are built once and recoloured once per genGraph call from colors_, so setColor
            ' after the thread starts does not reach them. Only the width is reapplied on each pass.
            If pens(i) Is Nothing Then
                pens(i) = New Pen(colors_(i))
            Else
                pens(i).Color = colors_(i)
            End If
            pens(i).Width = linesThickness_(i)
        Next

        intCount = -1
        Do
            If intCount > -1 Then
                ' Waits up to 100 x 20 ms, about two seconds, or less once Refresh sets
                ' bolRefresh. The first pass skips the wait because intCount starts at -1.
                Do
                    Call Thread.Sleep(20)
                    intCount = intCount + 1
                Loop While (intCount < 100) And bolRefresh = False
            End If
            intCount = 0
            ' Continue Do goes to the loop condition, so a suspended graph still waits the full
            ' interval between checks.
            If Suspend = True Then Continue Do

            ' Any exception skips the rest of the pass silently, and the loop retries after the
            ' next wait.
            Try
                ' Cleared before computing so that a Refresh arriving mid-pass triggers another
                ' pass instead of being lost.
                bolRefresh = False  'reset refresh request. Have to be refreshed after the transfert 
                ' Reset data after computing an average( each AVRtime samples)
                If intLastAvrTime <> AVRtime Then Reset()
                For j = 0 To VARIABLES_NUMBER
                    If j <> ActiveVariable Then
                        If Visibility(j) = True Then
                            pens(j).Width = linesThickness_(j)
                            tmpPoints = computePoints(variables_(j), j)
                            LinesPoints(j) = tmpPoints
                        Else
                            LinesPoints(j) = Nothing ' as System.Array
                        End If
                    End If
                Next
                ' The active channel is computed after the others with a pen one pixel wider. It
                ' is computed even when hidden and then dropped.
                If ActiveVariable > -1 Then
                    pens(ActiveVariable).Width = linesThickness_(ActiveVariable) + 1
                    tmpPoints = computePoints(variables_(ActiveVariable), ActiveVariable)
                    LinesPoints(ActiveVariable) = tmpPoints
                    If Visibility(ActiveVariable) = False Then LinesPoints(ActiveVariable) = Nothing ' as System.Array
                End If
                ' Runs on the worker thread, so a Windows Forms handler must marshal to the UI
                ' thread itself.
                If refreshMethod_ IsNot Nothing Then refreshMethod_.Invoke()
            Catch ex As Exception

            End Try

        Loop While Thread_genGraph Is Nothing = False And bolShuttingDownConfirmed = False


    End Sub
    ''' <summary>
    ''' The points of variable j, which shows block blockNo: its averaged values from the buffers (the
    ''' archived session's while one is shown), in the window the navigator is at or else the newest
    ''' ones, one value per 1/avrFaktor_ pixel back from the right edge; or the caller's values in
    ''' GraphPoints(j), spread over the width in stretch mode. Values of -32768 (no reading) get no
    ''' point. It keeps what the displays show: the last value, the minimum, maximum and average of the
    ''' values with the heights of the last and the average, and with autoscale the scale (the callers
    ''' of GraphPoints set their own).
    ''' </summary>
    Private Function computePoints(ByVal blockNo As Integer, ByVal j As Integer) As Point()
        Dim values() As Integer = Nothing
        If GraphPoints IsNot Nothing Then
            values = CType(GraphPoints(j), Integer())
        ElseIf blockNo > -1 Then
            Dim buf As clsBuffers = pBuffers
            If bolArchiveSession Then buf = pBuffers_tmp
            If navigator_ Is Nothing Then
                values = CType(buf.getAvrValues(blockNo, 0, width_ * avrFaktor_), Integer())
            Else
                values = CType(buf.getAvrValues(blockNo, navigator_.DataShift, navigator_.DataLength), Integer())
            End If
            bufsize_ = buf.getSize_AvrValueBuf(blockNo)
        End If
        If values Is Nothing OrElse values.Length = 0 Then Return Nothing

        Dim intMin As Integer = Integer.MaxValue
        Dim intMax As Integer = Integer.MinValue
        Dim dblSum As Double
        Dim intCount As Integer
        For Each v As Integer In values
            If v = -32768 Then Continue For
            intMin = Math.Min(intMin, v)
            intMax = Math.Max(intMax, v)
            dblSum += v
            intCount += 1
        Next
        lastValues_(j) = values(values.Length - 1)
        If intCount = 0 Then Return Nothing
        avr_(j) = CInt(dblSum / intCount)
        If autoScale_(j) AndAlso GraphPoints Is Nothing AndAlso minSpan_(j) > 0 Then
            setScale(j, intMin, intMax)
        Else
            min_(j) = intMin
            max_(j) = intMax
        End If
        lastValHeight_(j) = heightForValue(j)
        lastAvrHeight_(j) = heightForValue(j, avr_(j))

        Dim sngStep As Single = 1.0F / avrFaktor_
        If Stretch Then sngStep = CSng(width_) / values.Length
        Dim points As New List(Of Point)
        For i As Integer = 0 To values.Length - 1
            If values(i) = -32768 Then Continue For
            Dim x As Integer = CInt(i * sngStep)
            If Not Stretch Then x = width_ - 1 - CInt((values.Length - 1 - i) * sngStep)
            points.Add(New Point(x, CInt(graphHeight_ - (values(i) - scaleMin_(j)) * valperpx_(j))))
        Next
        ' A line needs two points (Mono's DrawLines throws on fewer).
        If points.Count < 2 Then Return Nothing
        Return points.ToArray()
    End Function
End Class
