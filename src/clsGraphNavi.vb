' Provides a time-navigation strip for a graph: each hour of buffered values is split into four
' windows, and a segmented bar shows how far the data reaches and which window is active.
' refreshDataLen is fed the buffer count and sizes the bar, while the left and right button
' handlers move the active window. setSegments then recomputes the public DataShift, DataLength
' and MinTime values along with the axis labels, and the graph is refreshed. In archive sessions,
' scrolling past either end of the loaded cycle instead calls clsGraph.loadSession for the
' neighbouring cycle and restarts at the first window.
Imports System.Drawing.Point
Public Class clsGraphNavi
    Inherits clsLabel2

    Private WithEvents btnScrlLeft As clsButton
    Private WithEvents btnScrlRight As clsButton
    ''' <summary>
    ''' DataShift, DataLength and MinTime are written only by setSegments and describe the window
    ''' currently selected.
    ''' </summary>
    Public DataShift As Integer
    Public DataLength As Integer
    Public MinTime As Integer
    Private graph_ As clsGraphData
    ''' <summary>
    ''' Default equals the bar's own default Maximum of 3600, so the bar scale and this value agree
    ''' until MaxTimeSpan is set.
    ''' </summary>
    Private maxTimeSpam_ As Integer = 3600
    ''' <summary>
    ''' Window width in seconds: setSegments divides it by 60 for minutes, so 900 gives 15-minute
    ''' windows and four of them make one hour.
    ''' </summary>
    Private graphTimeSpan_ As Integer = 900
    Private segmentsNo_ As Integer = 4
    ''' <summary>
    ''' Both buttons must be assigned before any scroll or setSegments call, since those methods
    ''' dereference both fields.
    ''' </summary>
    Public WriteOnly Property RightButton() As clsButton
        Set(ByVal Value As clsButton)
            btnScrlRight = Value
            AddHandler btnScrlRight.Click, AddressOf scrollRight
        End Set
    End Property
    Public WriteOnly Property LeftButton() As clsButton
        Set(ByVal Value As clsButton)
            btnScrlLeft = Value
            AddHandler btnScrlLeft.Click, AddressOf scrollLeft
        End Set
    End Property
    Public WriteOnly Property Graph() As mPhoton_S.clsGraphData
        Set(ByVal Value As mPhoton_S.clsGraphData)
            graph_ = Value
        End Set
    End Property
    Public Property GraphTimeSpan() As Integer
        Get
            Return graphTimeSpan_
        End Get
        Set(ByVal Value As Integer)
            graphTimeSpan_ = Value
        End Set
    End Property
    Public Property MaxTimeSpan() As Integer
        Get
            Return maxTimeSpam_
        End Get
        Set(ByVal Value As Integer)
            maxTimeSpam_ = Value
            ' Keeps the bar's scale in step so Length converts values against the new span.
            progressBar.Maximum = maxTimeSpam_
        End Set
    End Property

    ''' <summary>
    ''' intHours_ is the highest hour index that holds data; intActiveHour_ is the hour being
    ''' viewed.
    ''' </summary>
    Private intHours_ As Integer = 0
    Private intActiveHour_ As Integer = 0

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub refreshDataLen(ByVal valsInBuffers As Integer)

        ' 1800 values fill one hour (4 windows of 450), so counting from the last value keeps exactly 1800
        ' values in hour 0, and 1801 values start hour 1.
        Dim hours_ As Integer = (valsInBuffers - 1) \ 1800

        ' A smaller hour count means the buffer shrank, so the view jumps back to the first window
        ' of hour 0 rather than pointing past the data.
        If hours_ < intHours_ Then
            progressBar.ActiveSegment = 1
            intActiveHour_ = 0
            setSegments()
        End If

        intHours_ = hours_

        ' Only values inside the active hour count, and doubling maps a full hour of 1800 values
        ' onto the bar Maximum of 3600; for example 1000 values in hour 0 give Length 2000, which
        ' the bar clamps to its width.
        progressBar.Length = (valsInBuffers - (intActiveHour_ * 1800)) * 2

    End Sub

    Public Sub scrollLeft(ByVal sender As Object, ByVal e As EventArgs)
        btnScrlRight.Disabled = False 'activate Right button
        '-----------
        'Cheack to see if we are loading new archive session
        '---------
        If progressBar.ActiveSegment = progressBar.MaxActiveSegment And GlobalVariables.bolArchiveSession = True Then
            If clsGraph.intSessCycle2 < (clsGraph.arrCycles.Length - 1) And intActiveHour_ = intHours_ Then
                clsGraph.bolCycleLoading = True
                ' Returns before the graph refresh below; the view restarts at window 1 of hour 0
                ' of the newly loaded cycle.
                clsGraph.loadSession(clsGraph.intSessionID, clsGraph.intSessCycle2 + 1) 'Load previous session
                progressBar.ActiveSegment = 1
                intActiveHour_ = 0
                setSegments()
                Exit Sub
            End If
        End If
        '------------------------------------------
        If progressBar.ActiveSegment = segmentsNo_ Then 'If last visible segment active, new hour need to be disp
            progressBar.ActiveSegment = 1
            intActiveHour_ += 1
        Else
            progressBar.ActiveSegment += 1
        End If

        setSegments()
        graph_.Refresh()
    End Sub
    Public Sub scrollRight(ByVal sender As Object, ByVal e As EventArgs)
        btnScrlLeft.Disabled = False 'activate left button

        '-------Check to see if we need to load new cycle -----------
        If progressBar.ActiveSegment = 1 And GlobalVariables.bolArchiveSession = True Then
            ' Only from the very first window of the cycle; intActiveHour_ is already 0 here, so
            ' it is left unchanged.
            If clsGraph.intSessCycle2 > 0 And intActiveHour_ = 0 Then
                clsGraph.bolCycleLoading = True
                clsGraph.loadSession(clsGraph.intSessionID, clsGraph.intSessCycle2 - 1) 'Load previos session
                progressBar.ActiveSegment = 1
                setSegments()
                Exit Sub
            End If
        End If
        '-----------------------
        If progressBar.ActiveSegment = 1 Then
            ' Wraps to the last window of the previous hour.
            progressBar.ActiveSegment = 4
            intActiveHour_ -= 1
        Else
            progressBar.ActiveSegment -= 1
        End If

        setSegments()
        graph_.Refresh()
    End Sub
    Private Sub setSegments()

        ' Counts windows from the start: segment 3 of hour 1 gives 2 + 4 = 6.
        DataShift = progressBar.ActiveSegment - 1 + (4 * intActiveHour_)
        ' With 900 seconds this is 450 values per window, four windows per 1800-value hour.
        DataLength = graphTimeSpan_ / 2 'half sec datapair
        ' Start of the window in minutes: segment 3 of hour 1 gives (2 * 900) / 60 + 60 = 90, so
        ' the labels read 90, 95, 100 and 105.
        MinTime = (((progressBar.ActiveSegment - 1) * graphTimeSpan_) / 60) + (intActiveHour_ * 60)

        labAxe_0.Text = MinTime.ToString
        labAxe_1.Text = (MinTime + 5).ToString
        labAxe_2.Text = (MinTime + 10).ToString
        labAxe_3.Text = (MinTime + 15).ToString
        labRangeMin.Text = intActiveHour_.ToString & "h"
        labRangeMax.Text = (intActiveHour_ + 1).ToString & "h"

        'Disable scroll buttons if no more data
        If progressBar.ActiveSegment = 1 And intActiveHour_ = 0 And clsGraph.intSessCycle2 = 0 Then
            btnScrlRight.Disabled = True
        End If

        If GlobalVariables.bolArchiveSession = True Then
            ' In archive mode the left end is reached only at the last window of the last hour of
            ' the last cycle.
            If progressBar.ActiveSegment = segmentsNo_ And intActiveHour_ = intHours_ And clsGraph.intSessCycle2 = clsGraph.arrCycles.Length - 1 Then
                btnScrlLeft.Disabled = True
            End If
        Else
            If progressBar.ActiveSegment = segmentsNo_ And intActiveHour_ = intHours_ Then
                btnScrlLeft.Disabled = True
            End If
        End If
    End Sub
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaintBackground(e)
        '**BACKGROUND SCALE BAR
        Dim g As Graphics = e.Graphics

        ' Fills the strip above the bar, then draws a baseline and four ticks 150 pixels apart
        ' ending at x = 448.
        Using brush_ As New SolidBrush(progressBar.ActiveColor), pen_ As New Pen(progressBar.BarColor2, 4)
            g.FillRectangle(brush_, 0, 0, Width, progressBar.Top)

            'Markers
            g.DrawLine(pen_, 0, 2, Width, 2)
            g.DrawLine(pen_, 2, 0, 2, 10)
            g.DrawLine(pen_, 148, 0, 148, 10)
            g.DrawLine(pen_, 298, 0, 298, 10)
            g.DrawLine(pen_, 448, 0, 448, 10)
        End Using
    End Sub
    Private Class NaviBar
        Inherits Control

        ''' <summary>
        ''' The top rows of the control are reserved for the active-segment marker; barHeight_ is
        ''' Height minus this.
        ''' </summary>
        Private Const ACTIVE_HEIGHT As Integer = 5
        'Colors
        Public BarColor1 As Color = ColorFromRgb(4825329)
        Public BarColor2 As Color = ColorFromRgb(13556719)
        Public ActiveColor As Color = ColorFromRgb(9745094)
        'Values
        Public Minimum As Integer
        Public Maximum As Integer
        Public MaxActiveSegment As Integer
        Private activeSegment_ As Integer
        Private segments_ As Integer
        Private segmentLen_ As Integer
        Private barLen_ As Integer
        Private barHeight_ As Integer

        'Set/get Properties
        Public Property ActiveSegment() As Integer
            Get
                Return activeSegment_
            End Get
            Set(ByVal Value As Integer)
                activeSegment_ = Value
                ' Repaints at once so the marker moves with every change.
                Me.Refresh()
            End Set
        End Property
        Public WriteOnly Property Length() As Integer
            Set(ByVal Value As Integer)
                ' Pixels per unit of scale: 450 / 3600 = 0.125, so a Length of 2000 gives a
                ' 250-pixel fill.
                Dim perc_ As Single = Width / (Maximum - Minimum)
                barLen_ = perc_ * Value
                If barLen_ > Width Then
                    barLen_ = Width
                End If
                ' Counts segments the fill touches: ceil(250 / 112) = 3.
                MaxActiveSegment = Math.Ceiling(barLen_ / segmentLen_)
                Me.Refresh()
            End Set
        End Property
        Public Property Segments() As Integer
            Get
                Return segments_
            End Get
            Set(ByVal Value As Integer)
                If Value > 0 Then
                    segments_ = Value
                    ' Width is rounded down to a whole multiple of the segment count: 450 / 4
                    ' gives 112, so the control becomes 448 wide.
                    segmentLen_ = (Width / Value)
                Else
                    segments_ = 1
                    segmentLen_ = Width
                End If

                MyBase.Width = segmentLen_ * segments_
            End Set
        End Property

        Public Overloads Property Width() As Object
            Get
                Return MyBase.Width
            End Get
            Set(ByVal Value As Object)
                ' When no segment count has been set yet, falls back to one segment spanning the
                ' whole width.
                If segments_ > 0 Then
                    segmentLen_ = Value / segments_
                Else
                    segments_ = 1
                    segmentLen_ = Value
                End If

                MyBase.Width = segmentLen_ * segments_
            End Set
        End Property
        Public Overloads Property Height() As Object
            Get
                Return MyBase.Height
            End Get
            Set(ByVal Value As Object)
                MyBase.Height = Value
                barHeight_ = Value - ACTIVE_HEIGHT
            End Set
        End Property

        Public Overloads Property Size() As Size
            Get
                Return MyBase.Size
            End Get
            Set(ByVal Value As Size)
                MyBase.Size = Value

                ' Re-applies width and height through the overloads so segmentLen_ and barHeight_
                ' follow the new size.
                Width = Value.Width
                Height = Value.Height
            End Set
        End Property
        'End of set/get prop

        Public Sub New()
            MyBase.BackColor = ColorFromRgb(5924205)
            Maximum = 3600
            Minimum = 0
            ActiveSegment = 1
            ' Width is set while segments_ is still 0, so it takes the one-segment branch;
            ' Segments = 4 then splits it into 112-pixel segments.
            Width = 450
            Segments = 4
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
            Dim g As Graphics = e.Graphics
            ' The filled part is anchored to the right edge and grows leftward as data
            ' accumulates.
            Dim intUnchrgX As Integer = Width - barLen_

            Using brush2_ As New SolidBrush(BarColor2), brush1_ As New SolidBrush(BarColor1), activeBrush_ As New SolidBrush(ActiveColor), pen_ As New Pen(MyBase.BackColor)
                'Bar
                g.FillRectangle(brush2_, 0, 5, CInt(Width), barHeight_ - 1)
                g.FillRectangle(brush1_, intUnchrgX, 7, barLen_ - 1, barHeight_ - 4)

                For i As Integer = 1 To segments_
                    ' Segments are laid out right to left with a one-pixel gap: at width 448 they
                    ' start at x = 335, 222, 109 and -4.
                    intUnchrgX = Width - (i * (segmentLen_ + 1))

                    If i = activeSegment_ Then
                        g.DrawRectangle(pen_, intUnchrgX, 5, segmentLen_, barHeight_ - 1)
                        g.FillRectangle(activeBrush_, intUnchrgX + 1, 0, segmentLen_ - 2, 6)
                    Else
                        g.DrawRectangle(pen_, intUnchrgX, 5, segmentLen_, barHeight_ - 1)
                    End If
                Next
            End Using
        End Sub

    End Class
End Class
